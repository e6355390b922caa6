using System;
using System.Linq;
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
	}
}
