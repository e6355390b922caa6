using System;
using Autofac;
using braraVio.Common.ComponentModel;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.SqlProvider;
using Xunit;

namespace braraVio.Metadata.SqlProvider.Tests
{
	/// <summary>
	/// The module, listed in app.config, registers the facade and its data context in 078's
	/// container; both take the connection string handed in. No SQL runs.
	/// </summary>
	public class IoCModuleTests
	{
		private const string ConnectionString = "Data Source=localhost;Initial Catalog=Metadata;Integrated Security=True";

		[Fact]
		public void ModuleRegistersFacadeAndDataContext()
		{
			using ILifetimeScope scope = ComponentFactory.CurrentScope.BeginLifetimeScope();
			Guid user = Guid.NewGuid();

			ISharedMetadataFacade facade = scope.Resolve<ISharedMetadataFacade>(new TypedParameter(typeof(string), ConnectionString), new TypedParameter(typeof(Guid), user));
			Assert.Equal(ConnectionString, Assert.IsType<SharedMetadataFacade>(facade).ConnectionString);

			using MetadataDataContext context = scope.Resolve<MetadataDataContext>(new TypedParameter(typeof(string), ConnectionString), new TypedParameter(typeof(Guid), user));
			Assert.Equal(ConnectionString, context.ConnectionString);
			Assert.Equal(user, context.CurrentUserObjectId);
		}
	}
}
