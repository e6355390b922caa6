using System;
using System.Data;
using System.Data.Common;
using System.Data.Entity;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using Autofac;
using Autofac.Core;
using braraVio.Common.ComponentModel;
using braraVio.Desktop.Design.Contracts;
using braraVio.Desktop.Design.Data;
using braraVio.Desktop.Design.Data.Model;
using Xunit;

namespace braraVio.Desktop.Design.Data.Tests
{
	public class DesignDataTests
	{
		/// <summary>
		/// The module, listed in app.config, registers the context, the provider and the model in
		/// 078's container. The context is not created: its model asks the server on creation.
		/// </summary>
		[Fact]
		public void ModuleRegistersContextProviderAndModel()
		{
			using ILifetimeScope scope = ComponentFactory.CurrentScope.BeginLifetimeScope();

			Assert.True(scope.ComponentRegistry.TryGetRegistration(new TypedService(typeof(IDesignDataContext)), out IComponentRegistration context));
			Assert.Equal(typeof(DesignDataContext), context.Activator.LimitType);
			Assert.IsType<DesignDataProvider>(scope.Resolve<IDesignDataProvider>());
			Assert.IsType<braraVio.Design.Data.Model.WorkspaceGroup>(scope.Resolve<IWorkspaceGroup>());
			Assert.IsType<SymbolGroup>(scope.Resolve<ISymbolGroup>());
		}

		/// <summary>
		/// A symbol group kept apart from the store: symbols are added at positions, found and
		/// taken out again.
		/// </summary>
		[Fact]
		public void SymbolGroupKeepsItsSymbolsInOrder()
		{
			var group = new SymbolGroup(Guid.NewGuid());
			group.IgnoreBackstore(true);
			Symbol a = new Symbol(), b = new Symbol(), c = new Symbol();

			group.Add(a);
			group.Add(b);
			group.Add(c, 0);

			Assert.Equal(new ISymbol[] { c, a, b }, group.Symbols.ToArray());
			Assert.True(group.Contains(a.ObjectId));
			Assert.Throws<braraVio.Data.Contracts.Diagnostics.DuplicateEntryException>(() => group.Add(a));

			Assert.True(group.Remove(c.ObjectId));
			Assert.False(group.Contains(c.ObjectId));
			Assert.False(group.Remove(c.ObjectId));
			Assert.Equal(new ISymbol[] { a, b }, group.Symbols.ToArray());
		}

		/// <summary>
		/// The command that saves a lookup list which is bound to no field and has no font, text,
		/// lookup values or string length: every unset value goes to the procedure as a database
		/// null, for the element's, the bound element's and the list's own parameters. The command
		/// is only built; there is no server here.
		/// </summary>
		[Fact]
		public void SavingAnElementWithUnsetValuesSendsThemAsDatabaseNulls()
		{
			var list = new LookupList();
			typeof(braraVio.Data.Common.Entity.EntityBase).GetField("_currentUser", BindingFlags.NonPublic | BindingFlags.Instance)
				.SetValue(list, new UserProxy().GetTransparentProxy());
			MethodInfo createCommand = typeof(LookupList).GetMethod("CreateCommand", BindingFlags.NonPublic | BindingFlags.Instance)
				.MakeGenericMethod(typeof(DbContext));

			using var context = new DbContext("Data Source=127.0.0.1;Initial Catalog=design;Integrated Security=true");
			using var command = (DbCommand)createCommand.Invoke(list, new object[] { context });

			DbParameter[] inputs = command.Parameters.Cast<DbParameter>().Where(p => p.Direction == ParameterDirection.Input).ToArray();
			Assert.Empty(inputs.Where(p => p.Value == null).Select(p => p.ParameterName));
			foreach (var name in new[] { "@expression", "@staticText", "@fontObjectId", "@fieldObjectId", "@lookupValuesObjectId", "@stringLength" })
				Assert.Equal(DBNull.Value, command.Parameters[name].Value);
		}

		/// <summary>The signed-in user whose id the save command carries.</summary>
		private class UserProxy : RealProxy
		{
			public UserProxy() : base(typeof(braraVio.Data.Contracts.Entity.IUser)) { }

			public override IMessage Invoke(IMessage msg)
			{
				var call = (IMethodCallMessage)msg;
				Type type = ((MethodInfo)call.MethodBase).ReturnType;
				return new ReturnMessage(type.IsValueType && type != typeof(void) ? Activator.CreateInstance(type) : null, null, 0, call.LogicalCallContext, call);
			}
		}
	}
}
