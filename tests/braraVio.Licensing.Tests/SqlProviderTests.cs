/*
 * Resolves the licensing context, facade, data context and licence user from the shared container
 * with typed and positional parameters, and checks the values they pass along. The other tests
 * check that the Undefined and Any models, and a seat assignment through a bare security
 * reference, are rejected with exceptions.
 */
using System;
using System.Threading.Tasks;
using Autofac;
using braraVio.Common.ComponentModel;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Licensing.Contracts;
using braraVio.Licensing.Shared;
using braraVio.Licensing.SqlProvider;
using Xunit;

namespace braraVio.Licensing.Tests
{
	/// <summary>
	/// The licensing store as the program joins it through 078's container (app.config lists the
	/// modules), and its seat rules that are decided before any SQL runs.
	/// </summary>
	public class SqlProviderTests
	{
		/// <summary>
		/// Passed into each constructor and compared with what each resolved object reports.
		/// </summary>
		private const string ConnectionString = "Data Source=localhost;Initial Catalog=Licensing;Integrated Security=True";

		[Fact]
		public async Task ModulesWireContextFacadeAndDataContext()
		{
			using ILifetimeScope scope = ComponentFactory.CurrentScope.BeginLifetimeScope();
			Guid user = Guid.NewGuid();

			// The string and Guid typed parameters become the connection string and user id, as
			// the following asserts confirm.
			ILicensingContextBase context = scope.Resolve<ILicensingContextBase>(new TypedParameter(typeof(string), ConnectionString), new TypedParameter(typeof(Guid), user));
			Assert.IsType<LicensingContextBase>(context);
			Assert.Equal(ConnectionString, context.ConnectionString);

			// the context resolves the facade of 113 with its connection string and user
			LicensingDataFacade facade = Assert.IsType<LicensingDataFacade>(context.LicensingDataFacade);
			Assert.Equal(ConnectionString, facade.ConnectionString);
			Assert.Equal(user, facade.UserObjectId);

			using LicensingDataContext dataContext = scope.Resolve<LicensingDataContext>(new TypedParameter(typeof(string), ConnectionString), new TypedParameter(typeof(Guid), user));
			Assert.Equal(ConnectionString, dataContext.ConnectionString);
			Assert.Equal(user, dataContext.CurrentUserObjectId);

			// Positional parameters fill the LicenseUser constructor in order: two Guids, then the
			// licence model.
			Assert.IsType<LicenseUser>(scope.Resolve<ILicenseUser>(new PositionalParameter(0, Guid.NewGuid()), new PositionalParameter(1, user), new PositionalParameter(2, LicenseModel.Concurrent)));
			// The context is disposed asynchronously here, since it is not in a using declaration.
			await context.DisposeAsync();
		}

		[Fact]
		public async Task SeatsAreCountedOnlyForNamedAndConcurrentModels()
		{
			using var context = new LicensingDataContext(ConnectionString, Guid.NewGuid());

			// Undefined and Any are not seat-bearing models, so counting or assigning with them
			// throws ArgumentException, both synchronously and asynchronously.
			Assert.Throws<ArgumentException>(() => context.GetCountUsersForLicense(Guid.NewGuid(), LicenseModel.Undefined));
			await Assert.ThrowsAsync<ArgumentException>(() => context.GetCountUsersForLicenseAsync(Guid.NewGuid(), LicenseModel.Any));
			await Assert.ThrowsAsync<ArgumentException>(() => context.SetLicenseModelForUserAsync(Guid.NewGuid(), Guid.NewGuid(), Guid.NewGuid(), LicenseModel.Any));
		}

		[Fact]
		public async Task SeatIsAssignedOnlyThroughASecurityContext()
		{
			await using var facade = new LicensingDataFacade(ConnectionString, Guid.NewGuid());
			var reference = new SecurityReference(Guid.NewGuid(), "Security", "SecurityContext", ConnectionString);

			// A bare SecurityReference is not a security context, so AssignLicenseAsync must
			// refuse it with InvalidOperationException.
			await Assert.ThrowsAsync<InvalidOperationException>(() => facade.AssignLicenseAsync(Guid.NewGuid(), Guid.NewGuid(), reference, LicenseModel.Named));
		}
	}
}
