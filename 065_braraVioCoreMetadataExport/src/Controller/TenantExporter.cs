using System;
using System.Linq;
using System.Threading.Tasks;
using Autofac;
using braraVio.Common.ComponentModel;
using braraVio.Common.Contracts.Messaging;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Core.Interop.Extensions;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Interop.DbServer;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Shared;
using braraVio.Security.Contracts;
using log4net;
using ITenant = braraVio.Data.Contracts.Entity.ITenant;
using ITenants = braraVio.Metadata.Public.Model.ITenants;
using Permission = braraVio.Interop.DbServer.Permission;
using Properties = braraVio.Interop.DbServer.Properties;
using Property = braraVio.Interop.DbServer.Property;
using Tenant = braraVio.Interop.DbServer.Tenant;

namespace braraVio.Core.MetadataExport.Controller {
	public class TenantExporter : ExporterBase2 {

		/// <summary>
		/// This is the name of the legacy String Property which added to the Tenant
		/// </summary>
		public const string TargetObjectIdTag = "TargetObjectId";

		private ISharedMetadataFacade _metadataFacade;
		private ISecurityDataFacade _securityFacade;

		public Guid DefaultTenantObjectId { get; set; }

		public bool HasValidDefaultTenant { get; set; }

		public string DefaultTenantName { get; set; } = Metadata.Shared.Tenant.DefaultTenantName;
		
		public string MasterTenantProperty { get; set; }

		#region Overrides of ExporterBase2

		/// <inheritdoc />
		public override int Execute() {
			throw new NotSupportedException("Removed - use ExecuteAsync() instead");
		}

		/// <inheritdoc />
		public async Task ExecuteAsync(bool isVerbose) {
			_logger.Debug("Executing export");

			// With no legacy tenants, a default master tenant is still ensured so later steps
			// always find one.
			if (OrgDatabase.Tenants == null || OrgDatabase.Tenants.Count == 0) {
				await ExecuteNoSourceTenantAsync();
				return;
			}

			OnNotifyEntityExecuting(typeof (ITenants), null, OrgDatabase.Tenants.Count);
			var total = OrgDatabase.Tenants?.Count ?? 0;
			var count = 0;
			OnNotifyProgress(count, total);

			// Entries in Tenants that are not of type Tenant are skipped by OfType but still
			// counted in total, so the final progress may stay below total.
			foreach (Tenant ksTenant in OrgDatabase.Tenants.OfType<Tenant>()) {
				var ngTenant = await ExportTenantAsync(ksTenant);

				// saving the template default tenant as the Master
				if (ngTenant.Name.Equals(DefaultTenantName, StringComparison.InvariantCultureIgnoreCase)) {
					// Only the first tenant matching DefaultTenantName becomes master. An already
					// stored master setting is never overwritten, so rerunning the export keeps
					// the existing master.
					var masterTenantId = await MetadataFacade.GetPropertyValueAsync(MetadataFacade.InstanceId, "Database.Settings.MasterTenant");
					if (masterTenantId == null) {
						await SaveAsMasterTenantAsync(ngTenant);
					}
				}

				count++;
				OnNotifyProgress(count, total);
			}

			OnNotifyEntityExecuted(typeof (ITenants), null, count);
		}

		/// <inheritdoc />
		public async Task<int> ExecuteNoSourceTenantAsync() {
			ITenant master = await MetadataFacade.GetTenantAsync(DefaultTenantName);
			// An existing default tenant is kept as is. The master setting is only written when
			// the tenant is created here.
			if (master == null) {
				master = new Metadata.Shared.Tenant(Guid.NewGuid(), DefaultTenantName, true);
				await MetadataFacade.SaveAsync(master);
				await SaveAsMasterTenantAsync(master);
			}

			OnNotifyEntityExecuted(typeof (ITenants), null, 1);
			return 1;
		}

		/// <inheritdoc />
		public override void Initialize() {
			throw new NotSupportedException();
		}

		#endregion

		/// <summary>
		/// Creates the new Export Controller using the specified <paramref name="targetConnectionString"/> to create the new Company Database 
		/// on. This operation also provides the source <paramref name="database"/> which provides all operation necessary to retrieve and 
		/// create data eg.: braraVio Entities, properties, tags, etc.
		/// </summary>
		/// <param name="targetConnectionString">The connection string to be used to connect to the target data server</param>
		/// <param name="database">The source database used for the export operation</param>
		public TenantExporter(string targetConnectionString, Database database)
			: base(targetConnectionString, database) {

		}

		private async Task<ITenant> ExportTenantAsync(Tenant ksTenant) {
			OnNotifyEntryExecuting(typeof(ITenant), ksTenant[OrgDbDisplayNameEnum.dsplnmEntity] ?? ksTenant.Name);

			// A Guid.Empty identifier gets a fresh Guid on every run, so rerunning creates another
			// tenant instead of updating the one created before.
			var objectId = ksTenant.ObjectId();

			// backward compatibility if a tenant doesn't have an object identifier...
			// create a new one
			if (objectId == Guid.Empty) {
				objectId = Guid.NewGuid();
			}

			// get the tenant entity (if any)
			var existing = await MetadataFacade.GetTenantAsync( objectId );

			// create a new if no one is found
			var export = existing as Metadata.Shared.Tenant ?? new Metadata.Shared.Tenant(objectId, ksTenant.Name);

			// some additional information from the legacy tenant
			export.DisplayName = ksTenant[OrgDbDisplayNameEnum.dsplnmEntity];
			export.SqlCookie = ksTenant.SqlCookie;

			export.TitleExpression = ksTenant.TitleExpression();

			if (!string.IsNullOrEmpty(ksTenant.StaticTitle)) {
				export.StaticTitle = ksTenant.StaticTitle;
			}

			#region Permission

			var ksPermission = ksTenant.Permission;
			if (ksPermission != null) {
			    
			    var objid = ksPermission.ObjectId();
			    // A permission that cannot be found aborts this tenant's export with
			    // EntryNotFoundException before anything is saved for it.
			    export.Permission = await SecurityDataFacade.GetPermissionAsync(objid, true) ?? throw new EntryNotFoundException
			        {
			            EntityObjectId = Guid.Parse("D17EE3F4-B9BF-4F49-B0D6-1E49AE0ADC72"), EntryObjectId = objid
			        };
			}

			#endregion

			#region Properties

			var ksProperties = ksTenant.Properties;
			if (ksProperties != null && ksProperties.Count > 0) {
				OnNotifyEntityExecuting(typeof (IDataProperties), export.Name, ksProperties.Count);
				var count = ParseProperties(export, ksProperties.OfType<Property>());
				OnNotifyEntityExecuted(typeof (IDataProperties), export.Name, count);
			}

			#endregion
			
			// Saving must come first so the ObjectId written back into the legacy record refers to
			// a stored tenant.
			await MetadataFacade.SaveAsync(export);

            #region compatibility setting

            // we need to store the generated ObjectId back to store it as 
            // Tag in the legacy Tenant
           SetLegacyProperty(ksTenant, TargetObjectIdTag, export.ObjectId.ToStringWithoutBraces());

           #endregion

           OnNotifyEntryExecuted(typeof (ITenant), export.DisplayName ?? export.Name);
		    return export;
		}

		/// <summary>
		/// Failures are published as a critical message and logged instead of thrown, so the export
		/// continues without a master setting.
		/// </summary>
		private async Task SaveAsMasterTenantAsync(ITenant tenant) {
			try {
				await MetadataFacade.SavePropertyAsync(MetadataFacade.InstanceId, "Database.Settings.MasterTenant", tenant.AsPropertyValue);
			}
			catch (Exception ex) {
				ComponentFactory.CurrentScope.Resolve<IMessageDispatcher>().Publish("Failed saving the Master Tenant", MessagePrecedence.Critical, true);
				_logger.Error(ex);
			}
		}

		/// <summary>
		/// Sets a legacy Property to the Kscript Object.
		/// </summary>
		/// <param name="ksTenant">The destination</param>
		/// <param name="propertyName">The name of the property to set</param>
		/// <param name="value">the value to be set</param>
		private static void SetLegacyProperty(Tenant ksTenant, string propertyName, string value) {
			// Unlike the properties check above, this assumes ksTenant.Properties is not null.
			if (ksTenant.Properties.IsItem(propertyName)) {
				// overwrite
				ksTenant.Properties[propertyName].Value = value;
				return;
			}
			// create
			ksTenant.Properties.Create(propertyName, value);
		}

		/// <summary>
		/// Gets the cached Metadata facade
		/// </summary>
		private ISharedMetadataFacade MetadataFacade => _metadataFacade ?? (_metadataFacade = Scope.Resolve<ISharedMetadataFacade>(new TypedParameter(typeof(string),ConnectionString),new TypedParameter(typeof(Guid), UserObjectId)));

		/// <summary>
		/// Prefers the shared context and falls back to the plain IMetadataContext, returning null
		/// when neither is registered.
		/// </summary>
		private ISharedMetadataContext MetadataContext {
			get {
				// return the shared (or smart) context instance
				return ComponentFactory.HasService<ISharedMetadataContext>()
					? ComponentFactory.GetService<ISharedMetadataContext>()
					// we'll return the non-shared instance
					: ComponentFactory.HasService<IMetadataContext>() ? ComponentFactory.GetService<IMetadataContext>() : null;
			}
		}

		/// <summary>
		/// gets the related Securitty Data facade (if any)
		/// </summary>
		private ISecurityDataFacade SecurityDataFacade {
			// The result is cached only when a facade was created. A null result is retried on the
			// next access.
			get {
				// check cache first!
				if (_securityFacade != null) {
					return _securityFacade;
				}

				// check for security context
				var ctx = MetadataContext?.SecurityInstance;
				
				// create when available
				if (ctx != null) {
					_securityFacade = Scope.Resolve<ISecurityDataFacade>(
						new PositionalParameter(0, ctx.ConnectionString), // The connection string to connect to
						new PositionalParameter(1, ctx.AuthenticationConnectionString), // The connection string to connect to the authentication
						new PositionalParameter(2, ctx.CurrentUser?.ObjectId ?? Guid.Empty) // the UserId to assign as creator of data entities
					);
				}

				return _securityFacade;
			}
		}

		/// <summary>
		/// The core logger to be used by default
		/// </summary>
		private static readonly ILog _logger = typeof (TenantExporter).Logger();
	}
}
