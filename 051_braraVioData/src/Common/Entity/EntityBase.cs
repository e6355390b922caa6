/*
 * Base for entity classes that lazily fetch the current user, a local cache, and metadata and
 * security contexts, keeping each in a field after first use until ResetLocalCache clears them.
 * CreateSafeDataContext builds data contexts: it reuses the ObjectContext the entity is attached
 * to by resolving the context type from the lifetime scope, and otherwise falls back to the
 * subclass's CreateDataContext. Disposal releases only the _scope field.
 */
using log4net;
using log4net.Core;
using braraVio.Common;
using braraVio.Common.Cache;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Extensions;
using braraVio.Data.Contracts.Entity;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Contracts.ComponentModel;
using braraVio.Security.Contracts;
using System;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data.Entity.Core.Objects;
using Autofac;
using Autofac.Core;
using braraVio.Metadata.Contracts.Enums;

namespace braraVio.Data.Common.Entity
{
  /// <summary>
  /// Provides safe usage of shared instances and local instance disposition 
  /// </summary>
  public abstract class EntityBase : IDisposable
  {
    private static readonly ILog _logger = LoggerExtensions.Logger(typeof(EntityBase));

    protected bool IsDisposed = false;

    private IUser _currentUser;

    private IBraraVioCache _localCache;

    private IMetadataContext _metadataContext;

    private ISecurityContext _securityContext;

    protected ILifetimeScope _scope;

    [NotMapped]
    protected abstract ILifetimeScope Scope { get; }

    protected abstract TContext CreateDataContext<TContext>();

    [NotMapped]
    protected virtual IUser CurrentUser
    {
      get
      {
        // A null user is not stored, so each access asks SecurityInstance again until it returns a
        // user.
        return _currentUser ?? (_currentUser = SecurityInstance.CurrentUser);
      }
    }

    [NotMapped]
    protected virtual bool HasCurrentUser
    {
      get
      {
        return CurrentUser != null;
      }
    }

    [NotMapped]
    protected IBraraVioCache LocalCache
    {
      get
      {
        return _localCache ?? (_localCache = Scope.Resolve<IBraraVioCache>());
      }
    }

    [NotMapped]
    public static PolicyRestrictionLevel PolicyRestrictionLevel
    {
      get
      {
        // The property is static, so it reads the factory's metadata context on every call and
        // never uses an instance's MetadataInstance.
        return ComponentFactory.GetService<IMetadataContext>().DefaultPolicyRestriction;
      }
    }

    public virtual ISecurityContext SecurityInstance
    {
      get
      {
        return _securityContext ?? (_securityContext = ComponentFactory.GetService<ISecurityContext>());
      }

      set
      {
        _securityContext = value;
      }
    }

    protected virtual TContext CreateSafeDataContext<TContext>()
    {
      var entityContext = DbContextExtensions.GetObjectContextFromEntity(this);
      try
      {
        // An entity attached to an ObjectContext gets a context resolved from Scope, with that
        // ObjectContext and this entity passed as typed constructor parameters.
        return entityContext == null
          ? CreateDataContext<TContext>()
          : Scope.Resolve<TContext>(new TypedParameter(typeof(ObjectContext), entityContext), new TypedParameter(typeof(EntityBase), this));
      }
      catch (ObjectDisposedException)
      {
        // If resolving throws ObjectDisposedException, a fresh context from CreateDataContext is
        // returned instead.
        return CreateDataContext<TContext>();
      }
    }

    public void Dispose()
    {
      Dispose(true);
      GC.SuppressFinalize(this);
    }

    protected virtual void Dispose(bool disposing)
    {
      // Repeated calls do nothing.
      if (IsDisposed)
      {
        return;
      }

      if (disposing)
      {
        // Only the _scope field is released; the cached services stay referenced and are not
        // disposed.
        _scope?.Dispose();

        _scope = null;
      }

      IsDisposed = true;
    }

    public virtual IMetadataContext MetadataInstance
    {
      get
      {
        return _metadataContext ?? (_metadataContext = ComponentFactory.GetService<IMetadataContext>());
      }

      set
      {
        _metadataContext = value;
      }
    }

    public void ResetLocalCache()
    {
      // After these fields are cleared, each lazy property fetches its value again on next access,
      // and values assigned through the SecurityInstance or MetadataInstance setters are
      // discarded.
      _currentUser = null;
      _localCache = null;
      _metadataContext = null;
      _securityContext = null;
    }
  }
}
