/*
 * Implements a licensing context that passes license queries, license assignment and
 * security-context registration on to an ILicensingDataFacade resolved from an Autofac lifetime
 * scope. The scope is begun lazily from ComponentFactory.CurrentScope unless one is assigned. The
 * main facade is resolved lazily with the connection string and the current user id. A second
 * facade, resolved with the connection string alone, serves license checks. Registration by
 * reference and ValidateUserHasAnyLicense resolve a short-lived facade per call and dispose it at
 * once. Disposal releases the main facade only when this context resolved it itself, and then
 * releases the scope.
 */
using Autofac;
using log4net;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Messages;
using braraVio.Licensing.Contracts;
using braraVio.Security.Contracts;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using System.Xml.Linq;
using TB.ComponentModel;

namespace braraVio.Licensing.Shared
{
	public class LicensingContextBase : ILicensingContextBase
	{
		#region Constants

		// configuration tags
		public const string ContextTag = "licensingContext";

		/// <summary>
		/// Name of the data property that GetInstanceIdAsync reads to obtain the instance id.
		/// </summary>
		public const string InstanceIdTag = "Licensing.Settings.InstanceId";
		public const string PropertiesTag = "Licensing.Settings";

		#endregion

		#region Fields

		private static readonly ILog _logger = LoggerExtensions.Logger( typeof( LicensingContextBase ) );

		// trivial internal field
		private Guid _instanceId;

		/// <summary>
		/// Set at the end of Dispose(bool), so calls made after the first return early.
		/// </summary>
		private bool _isDisposed;

		// declare internal fields when internal property might be called before variable is initialized (related to 'Required' checks)
		private ILicensingDataFacade _licensingDataFacade;

		private string _moduleName;
		private ILicensingDataFacade _readonlyDataFacade;

		// nested scope
		public ILifetimeScope _scope;

		private string _title;
		private ISecurityContext _securityContext;

		#endregion
		#region Properties

		public IEnumerable<ILicense> AllLicenses
		{
			get
			{
				// Differs from MyLicenses only in passing null instead of CurrentUserObjectid as
				// the user argument.
				return LicensingDataFacade.GetAllLicenses( null );
			}
		}

		public IEnumerable<ILicense> MyLicenses
		{
			get
			{
				return LicensingDataFacade.GetAllLicenses( CurrentUserObjectid );
			}
		}

		public IEnumerable<ISession> Sessions
		{
			get
			{
				return null;
			}
		}

		public string ConnectionString { get; set; }

		public Guid CurrentUserObjectid { get; set; }

		public Guid InstanceId
		{
			get
			{
				// if already populated, return it
				if ( _instanceId != Guid.Empty )
					return _instanceId;

				// else, get it from facade, store it, return stored value
				_instanceId = GetInstanceIdAsync().GetAwaiter().GetResult();
				return _instanceId;
			}
		}

		public ILicensingDataFacade LicensingDataFacade
		{
			get
			{
				// Resolved once, on first use, with ConnectionString and CurrentUserObjectid as
				// typed parameters. Both should therefore be set before first access, because
				// later changes do not reach a facade that is already resolved.
				return _licensingDataFacade ??= Scope.Resolve<ILicensingDataFacade>( new TypedParameter( typeof( string ), ConnectionString ), new TypedParameter( typeof( Guid ), CurrentUserObjectid ) );
			}
			set
			{
				_licensingDataFacade = value;
				// A facade supplied from outside is marked as not owned, so Dispose and
				// DisposeAsync leave it for its supplier to release.
				OwnedFacade = false;
			}
		}

		/// <summary>
		/// Defaults to true because the lazily resolved facade is created by this context.
		/// </summary>
		private bool OwnedFacade { get; set; } = true;

		public string ModuleName
		{
			get
			{
				// Falls back to the runtime type name, so a subclass reports its own name when no
				// module name was set.
				return _moduleName ?? GetType().Name; // backup
			}
			set
			{
				_moduleName = value;
			}
		}

		public string Title
		{
			get
			{
				// Reading Title with no value set reads InstanceId, which may run a data store
				// query on first use.
				return _title ?? InstanceId.ToStringWithoutBraces(); // backup
			}
			set
			{
				_title = value;
			}
		}

		public string Provider
		{
			get
			{
				return GetType().Name;
			}
		}

		public ILifetimeScope Scope
		{
			get
			{
				// Begins a child scope on first access. A scope assigned through the setter is
				// disposed by this context in the same way.
				return _scope ??= ComponentFactory.CurrentScope.BeginLifetimeScope();
			}
			set
			{
				_scope = value;
			}
		}

		public ISecurityContext SecurityInstance
		{
			get
			{
				// A value set explicitly wins. Otherwise the service is looked up in
				// ComponentFactory on every read and is not cached.
				return _securityContext ?? ComponentFactory.GetService<ISecurityContext>();
			}
			set
			{
				_securityContext = value;
			}
		}

		#endregion
		public async Task<InvalidLicenseReason> CheckLicenseAsync( Guid licenseObjectId, LicenseModel licenseModel )
		{
			// Uses the read-only facade, resolved without a user id, rather than
			// LicensingDataFacade.
			return await ReadonlyDataFacade.CheckLicenseAsync( licenseObjectId, licenseModel );
		}

		public void ClearCaches()
		{
			throw new NotImplementedException();
		}

		public virtual XElement CreateContextElement()
		{
			XElement root = new( ContextTag );
			root.Add( new XAttribute( "provider", Provider ) );
			// XElement.Add ignores null content, so the connectionString attribute is simply left
			// out when no connection string is set.
			root.Add( ConnectionString == null ? null : new XAttribute( "connectionString", ConnectionString ) );
			return root;
		}

		/// <summary>
		/// Register connection & details for Security, for assignment and listing of Users and Groups, and User lookup for Licensing.
		/// </summary>
		public async Task RegisterSecurityContextAsync( IContextBase context, bool throwOnDuplicate = true )
		{
			try
			{
				// Wraps the given context in a SecurityReference, which records the context's
				// runtime type, as an assembly-qualified name, as its module name.
				await LicensingDataFacade.RegisterSecurityContextAsync( new SecurityReference( context ) );
			}
			catch ( Exception ex )
			{
				// Errors are logged and rethrown with a bare throw, so callers still get the
				// original exception and stack trace.
				_logger.Error( ex );
				throw;
			}
		}

		public void RegisterSecurityContextByReference( IContextReference reference, bool throwOnDuplicate = true )
		{
			try
			{
				using ILicensingDataFacade licensingDataFacade = Scope.Resolve<ILicensingDataFacade>( new TypedParameter( typeof( string ), ConnectionString ), new TypedParameter( typeof( Guid ), CurrentUserObjectid ) );
				// A fresh facade is resolved for this call, apart from the cached
				// LicensingDataFacade, and the using declaration disposes it when the method
				// exits. The asynchronous registration is awaited by blocking.
				licensingDataFacade.RegisterSecurityContextAsync( reference ).GetAwaiter().GetResult();
			}
			catch ( Exception ex )
			{
				_logger.Error( ex );
				throw;
			}
		}

		public async Task RegisterSecurityContextByReferenceAsync( IContextReference reference, bool throwOnDuplicate = true )
		{
			try
			{
				// await using disposes the per-call facade asynchronously, whether the
				// registration succeeds or throws.
				await using ILicensingDataFacade licensingDataFacade = Scope.Resolve<ILicensingDataFacade>( new TypedParameter( typeof( string ), ConnectionString ), new TypedParameter( typeof( Guid ), CurrentUserObjectid ) );
				await licensingDataFacade.RegisterSecurityContextAsync( reference );
			}
			catch ( Exception ex )
			{
				_logger.Error( ex );
				throw;
			}
		}

		public void UnregisterSecurityContext( IContextReference context )
		{
			throw new NotImplementedException();
		}

		public InvalidLicenseReason ValidateLicense( ILicense license, Guid userObjectId, LicenseModel licenseModel = LicenseModel.Any )
		{
			throw new NotImplementedException();
		}

		public InvalidLicenseReason ValidateLicense( string licenseName, Guid userObjectId, LicenseModel licenseModel = LicenseModel.Any )
		{
			throw new NotImplementedException();
		}

		public bool ValidateUserHasAnyLicense( Guid userObjectId, LicenseModel licenseModel )
		{
			using ILicensingDataFacade licensingDataFacade = Scope.Resolve<ILicensingDataFacade>( new TypedParameter( typeof( string ), ConnectionString ), new TypedParameter( typeof( Guid ), CurrentUserObjectid ) );
			// The per-call facade is built with CurrentUserObjectid, while userObjectId is the
			// user whose licenses are checked.
			return licensingDataFacade.ValidateUserHasAnyLicense( userObjectId, licenseModel );
		}

		#region IDisposable implementation

		public void Dispose()
		{
			Dispose( true );
			GC.SuppressFinalize( this );
		}

		/// <summary>
		/// Only the disposing path releases the owned facade and the scope. The flag is set on both
		/// paths.
		/// </summary>
		private void Dispose( bool disposing )
		{
			if ( _isDisposed )
				return;

			if ( disposing )
			{
				// free managed objects here
				if ( OwnedFacade )
				{
					_licensingDataFacade?.Dispose();
					_licensingDataFacade = null;
				}

				_scope?.Dispose();
				_scope = null;
			}

			_isDisposed = true;
		}

		#endregion
		#region IAsyncDisposable implementation

		/// <summary>
		/// Asynchronous destruction.
		/// </summary>
		public async ValueTask DisposeAsync()
		{
			await DisposeAsyncCore();

			// By now DisposeAsyncCore has released the facade and the scope and nulled their
			// fields. Dispose(false) therefore only marks the context as disposed and frees
			// nothing twice.
			Dispose( false );

			// suppress finalization...
			GC.SuppressFinalize( this );
		}

		private async Task DisposeAsyncCore()
		{
			// Mirrors the synchronous path: a facade assigned from outside is left alone.
			if ( _licensingDataFacade != null && OwnedFacade )
			{
				await _licensingDataFacade.DisposeAsync();
				_licensingDataFacade = null;
			}

			if ( _scope != null )
			{
				await _scope.DisposeAsync();
				_scope = null;
			}
		}

		#endregion

		/// <summary>
		/// Only stores the connection string. The scope and both facades are created later, on
		/// first use.
		/// </summary>
		public LicensingContextBase( string connectionString )
		{
			ConnectionString = connectionString;
		}

		public LicensingContextBase( string connectionString, Guid currentUserObjectId )
			: this( connectionString )
		{
			CurrentUserObjectid = currentUserObjectId;
		}

		#region Private methods

		/// <summary>
		/// Reads license's instance identifier from data store.
		/// Executed asynchronously because it relies on facade's asynchronous methods.
		/// </summary>
		/// <returns>Instance identifier of license.</returns>
		private async Task<Guid> GetInstanceIdAsync()
		{
			IDataProperty property = await LicensingDataFacade.GetPropertyByNameAsync( InstanceIdTag );
			// Returns Guid.Empty when the property is missing; otherwise the stored value is
			// converted to a Guid.
			return property is null ? Guid.Empty : property.Value.ConvertTo<Guid>();
		}

		#endregion
		private ILicensingDataFacade ReadonlyDataFacade
		{
			get
			{
				// Resolved lazily and used only by CheckLicenseAsync. No user id is passed, unlike
				// LicensingDataFacade.
				return _readonlyDataFacade ??= Scope.Resolve<ILicensingDataFacade>( new TypedParameter( typeof( string ), ConnectionString ) );
			}
		}

		public IPropertyGroup Properties
		{
			get
			{
				throw new NotImplementedException();
			}
		}

		public async Task<InvalidLicenseReason> AssignLicenseAsync( Guid licenseObjectId, Guid userObjectId, IContextReference securityContext, LicenseModel licenseModel, bool noCheck = false )
		{
			// if check is to be made, do
			if ( noCheck == false )
			{
				// check, return if fail
				InvalidLicenseReason result = await CheckLicenseAsync( licenseObjectId, licenseModel );
				// A result of zero counts as a pass. Any other reason is returned without
				// assigning anything. With noCheck set to true, the assignment goes straight to
				// the facade.
				if ( result != 0 )
					return result;
			}

			// execute, return
			return await LicensingDataFacade.AssignLicenseAsync( licenseObjectId, userObjectId, securityContext, licenseModel );
		}

		public InvalidLicenseReason ChangeLicenseModel( Guid licenseObjectId, IUser user, IContextReference securityContext, LicenseModel newModel, bool noCheck = false )
		{
			throw new NotImplementedException();
		}

		public InvalidLicenseReason ChangeLicenseModel( Guid licenseObjectId, Guid userObjectId, IContextReference securityContext, LicenseModel newModel, bool noCheck = false )
		{
			throw new NotImplementedException();
		}

		public InvalidLicenseReason CheckLicense( ILicense license, IUser user, LicenseModel licenseModel )
		{
			throw new NotImplementedException();
		}

		public InvalidLicenseReason CheckLicense( ILicense license, Guid userObjectId, LicenseModel licenseModel )
		{
			throw new NotImplementedException();
		}

		public void CloseSession( Guid sessionObjectId )
		{
			throw new NotImplementedException();
		}

		public IEnumerable<ILicense> GetLicensesFor( IDataEntityBase entity, LicenseModel licenseModel = LicenseModel.Any )
		{
			throw new NotImplementedException();
		}

		public string GetFeatureCodes( ILicense license )
		{
			throw new NotImplementedException();
		}

		public bool HasFeatureCode( ILicense license, String feature )
		{
			throw new NotImplementedException();
		}

		public ILicenseUser GetMasterLicenseFor( IUser user )
		{
			throw new NotImplementedException();
		}

		public IEnumerable<IUser> GetUsersForLicense( Guid licenseObjectId, LicenseModel licenseModel )
		{
			// The facade returns only user object ids, and the users themselves come from the
			// security context, so without a security context no lookup can be made.
			if ( SecurityInstance is null )
				throw new InvalidOperationException( "No Security Context found" );

			IEnumerable<Guid> objectIds = LicensingDataFacade.GetUsersForLicense( licenseObjectId, licenseModel );
			return SecurityInstance.GetUsersById( objectIds );
		}

		public async Task<IEnumerable<IUser>> GetUsersForLicenseAsync( Guid licenseObjectId, LicenseModel licenseModel )
		{
			await LicensingDataFacade.GetUsersForLicenseAsync( licenseObjectId, licenseModel );
			throw new NotImplementedException();
		}

		public void Initialize( XElement configuration )
		{
			throw new NotImplementedException();
		}

		public ISessionInfo Login( ISessionInfo sessionInfo, ILoginOptions options = null )
		{
			throw new NotImplementedException();
		}

		public void Logoff( ISessionInfo info )
		{
			throw new NotImplementedException();
		}

		public void RevokeLicense( ILicense license, IUser user )
		{
			throw new NotImplementedException();
		}

		public void RevokeLicense( ILicense license, Guid userObjectId )
		{
			throw new NotImplementedException();
		}
	}
}
