using System;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data.Entity;
using System.Linq;
using Autofac;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Entity;
using braraVio.Data.Messages;
using braraVio.Data.Shared;
using braraVio.Metadata.Public;
using braraVio.Metadata.Public.Model;
using braraVio.Metadata.Contracts;

namespace braraVio.Metadata.Entity {
  [Table("TenantObjectMap")]
  public class TenantReference : DataEntityWithModificationInfo, ITenantReference {

    private static readonly ILog _logger = typeof(TenantReference).Logger();

    private Guid _referenceObjectId;
    private bool _flag;
    private Guid _tenantObjectId;



    /// <summary>
    /// Gets or sets an optional filter flag on the reference.
    /// </summary>
    /// <remarks>The flag is currently only used for table storage references to define if the referenced table is the source of any sum calculatios.</remarks>
    public bool Flag {
      get { return _flag; }
      set { SetPropertyValue(ref _flag, value, "Flag"); }
    }



    /// <summary>
    /// Returns the <see cref="ILog"/> instance.
    /// </summary>
    protected override ILog Logger {
      get { return _logger; }
    }



    /// <summary>
    /// This is a mock implementation, as the name is always solely based on the <see cref="ReferenceObjectId"/>.
    /// Setting or getting this property will not have any effect!
    /// </summary>
    [NotMapped]
    public override string Name { get; set; }



    /// <summary>
    /// Gets or sets unique identifier for the object referenced by this metadata instance.
    /// </summary>
    /// <remarks>
    /// Metadata instances never exist individually or independently from an actual container or object.
    /// For that reason, this pool stores references between associated metadata instances and their "owner" objects
    /// to ensure they are always available when needed.
    /// The reference is the unique identifier of the tenant plus the unique identifier of the reference object, while the owner
    /// represents the actual project metadata instance.
    /// </remarks>
    public Guid ReferenceObjectId {
      get { return _referenceObjectId; }
      set { SetPropertyValue(ref _referenceObjectId, value, "ReferenceObjectId"); }
    }



    /// <summary>
    /// Returns the <see cref="ILifetimeScope"/> reference of the current <see cref="IMetadataContext"/>.
    /// </summary>
    protected override ILifetimeScope Scope {
      get { return MetadataInstance.Scope; }
    }



    /// <summary>
    /// Gets the related tenant instance this metadata contract is owned by.
    /// </summary>
    /// <remarks>
    /// Metadata instances always have an object owner like a table or a property definition.
    /// Besides that, the metadata itself manages a tenant instance, which tells how values or calculations are handled.
    /// For example: Storage, Property and Sum metadata instances will initialize sommewhat depending on the build rules, and
    /// additional metadata instances will be stored in case a tenant other than the "default" (empty Guid) has been used to when
    /// first retrieving it.
    /// For more information, please have a look at the <see cref="IProject"/> and <see cref="ITenantMetadataStack"/> classes.
    /// </remarks>
    [NotMapped]
    public braraVio.Data.Contracts.Entity.ITenant Tenant => TenantEntity;

    [ForeignKey("TenantObjectId")]
    public Tenant TenantEntity { get; set; } = null;



    /// <summary>
    /// Gets related tenant's unique identifier.
    /// </summary>
    public Guid TenantObjectId {
      get { return _tenantObjectId; }
      set { SetPropertyValue(ref _tenantObjectId, value, "TenantObjectId"); }
    }



    /// <summary>
    /// Unique identifier of the metadata instance.
    /// </summary>
    [DatabaseGenerated(DatabaseGeneratedOption.Identity)]
    public long UniqueId { get; set; } = 0;

    

    /// <summary>
    /// Creates an instance of the requested data context type.
    /// This method calls the static create method of the data context implementation, passing the connection string to it.
    /// </summary>
    /// <typeparam name="TContext"></typeparam>
    /// <returns>Returns a instance of <typeparamref name="TContext"/>.</returns>
    protected override TContext CreateDataContext<TContext>() {
      return Scope.Resolve<TContext>(new TypedParameter(typeof(string), MetadataInstance.ConnectionString));
    }



    public override string ToString() {
      // For example, "TenantReference: ref=<reference guid>|tenant=<tenant guid>".
      return string.Format("TenantReference: ref={0}|tenant={1}", ReferenceObjectId, TenantObjectId);
    }



    /// <summary>
    /// Saves the entity to it's default database location.
    /// </summary>
    /// <param name="context"></param>
    public override void Save<TContext>(TContext context) {
      _logger.Debug(string.Format("Saving {0}|{1} to data context", TenantObjectId, ReferenceObjectId));

      // The permission check comes before any entity state is changed, so an unauthorized call
      // leaves the context unchanged.
      if (!CanUpdate) {
        throw new UnauthorizedAccessException(Resources.Error_PermissionCantUpdate);
      }

      // already saved and not modified
      if (UniqueId != 0 && !IsModified) {
        return;
      }

      try {
        // defines the BaseType as added
        if (UniqueId == 0) {
          context.Entry(this).State = EntityState.Added;

        // defines the BaseType as modified
        } else if (IsModified) {
          context.Entry(this).State = EntityState.Modified;
        }

        // prevents properties from being inserted on already existing contract relationships
        if (TenantEntity != null) {
          // Marking the tenant Unchanged stops Entity Framework from inserting the related tenant
          // row again when this reference is added.
          context.Entry(TenantEntity).State = EntityState.Unchanged;
        }

        // This method only sets entity states on the context. Rows are written later when the
        // context saves, yet the modified flag is already cleared here.
        IsModified = false;
      } 
      catch (Exception ex) {
        _logger.Error(ex, Resources.Error_FailedSavingEntity);
        throw;
      }
    }




    internal TenantReference() : base() {
    }

    public TenantReference(Guid tenantObjectId, Guid referenceObjectId) : base() {
      ReferenceObjectId = referenceObjectId;
      TenantObjectId = tenantObjectId;
    }

    /// <summary>
    /// Only this constructor sets MetadataInstance, which Scope and CreateDataContext read. The
    /// other constructors leave it unset.
    /// </summary>
    internal TenantReference(Guid tenantObjectId, Guid referenceObjectId, IMetadataContext context) : base() {
      MetadataInstance = context;
      ReferenceObjectId = referenceObjectId;
      TenantObjectId = tenantObjectId;
    }
  }
}
