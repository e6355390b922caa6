using System;
using System.Data.Entity;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Threading.Tasks;
using System.Xml.Linq;

using Autofac;

using log4net;

using braraVio.Common.ComponentModel;
using braraVio.Common.Configuration;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Messages;
using braraVio.Metadata.Contracts;

namespace braraVio.Data.Common
{
  /// <summary>
  /// Base class for a Data (database) context
  /// </summary>
  public abstract class ContextBase : IContextBase, IContextReference
  {
    /// <summary>
    /// Data provider name
    /// </summary>
    private string _provider = "System.Data.SqlClient";

    /// <summary>
    /// Name of the module using this
    /// </summary>
    private string _moduleName;

    /// <summary>
    /// Default culture info
    /// </summary>
    protected CultureInfo _fallbackCulture;

    /// <summary>
    /// Gets or sets the instance id
    /// </summary>
    protected Guid _instanceId;

    /// <summary>
    /// marker indicating whether this instance is disposed or not
    /// </summary>
    protected bool _isDisposed;

    /// <summary>
    /// <see cref="ILifetimeScope"/>
    /// </summary>
    protected ILifetimeScope _scope;

    #region Instance members

    /// <summary>
    /// Gets/sets the context tag, this value is used only once, to identify the first time by which
    /// the context is added to the component model.
    /// </summary>
    protected abstract string ContextTagValue { get; set; }

    /// <summary>
    /// Gets/sets the instance id
    /// </summary>
    protected abstract string InstanceIdTagValue { get; set; }

    /// <summary>
    /// Gets/sets properties configured at the time of creation.
    /// </summary>
    protected abstract string PropertiesTagValue { get; set; }

    /// <summary>
    /// Gets the unique identifier for this context
    /// </summary>
    public abstract Guid InstanceId { get; }

    /// <summary>
    /// <see cref="ILog"/> instance. Use the Logger property to set from custom id.
    /// </summary>
    protected abstract ILog Logger { get; }

    #endregion Instance members

    /// <summary>
    /// Clears the caches
    /// </summary>
    public abstract void ClearCaches();

    /// <summary>
    /// Rebuilds the underlying data store for this context.
    /// </summary>
    public abstract void RecreateDatastore();

    #region Events

    /// <summary>
    /// <see cref="EventHandler{ScopeEventArgs}" />
    /// </summary>
    private event EventHandler<ScopeEventArgs> _scopeChanged;

    /// <summary>
    /// <see cref="EventHandler{ScopeEventArgs}" />
    /// </summary>
    private event EventHandler<ScopeEventArgs> _scopeChanging;

    /// <summary>
    /// <see cref="EventHandler{ScopeEventArgs}"/>
    /// </summary>
    public event EventHandler<ScopeEventArgs> ScopeChanged
    {
      add => _scopeChanged += value;
      remove => _scopeChanged -= value;
    }

    /// <summary>
    /// <see cref="EventHandler{ScopeEventArgs}"/>
    /// </summary>
    public event EventHandler<ScopeEventArgs> ScopeChanging
    {
      add => _scopeChanging += value;
      remove => _scopeChanging -= value;
    }

    /// <summary>
    /// Raised after a scope is created or assigned; handlers receive the new scope, which may be
    /// null.
    /// </summary>
    protected void OnScopeChanged(ILifetimeScope newScope)
    {
      _scopeChanged?.Invoke(this, new ScopeEventArgs(newScope));
    }

    /// <summary>
    /// Raised before the current scope is replaced; handlers receive the old scope while it is
    /// still undisposed.
    /// </summary>
    protected void OnScopeChanging()
    {
      _scopeChanging?.Invoke(this, new ScopeEventArgs(_scope));
    }

    #endregion Events

    public string ConnectionString { get; set; }

    /// <summary>
    /// The module using this context
    /// </summary>
    public string ModuleName
    {
      // Falls back to the concrete type name until a name is set.
      get => _moduleName ?? GetType().Name;
      set => _moduleName = value;
    }

    public string Title { get; set; }

    /// <summary>
    /// Gets/sets a provider from this context, default is SQL Server
    /// </summary>
    public virtual string Provider
    {
      get
      {
        // Setting null or empty makes the getter store and return the concrete context's
        // assembly-qualified type name.
        if (string.IsNullOrEmpty(_provider))
        {
          _provider = GetType().AssemblyQualifiedName;
        }
        return _provider;
      }
      set => _provider = value;
    }

    /// <summary>
    /// Autofac container
    /// </summary>
    public ILifetimeScope Scope
    {
      get
      {
        if (_scope != null)
        {
          return _scope;
        }

        // Created lazily as a child of the ambient scope and tagged with ContextTagValue, so
        // registrations scoped to that tag resolve inside it. This context owns the scope and
        // disposes it.
        _scope = ComponentFactory.CurrentScope.BeginLifetimeScope(ContextTagValue);
        OnScopeChanged(_scope);

        return _scope;
      }
      set
      {
        // The old scope is disposed even when the same instance is assigned again, which leaves a
        // disposed scope in place. The assigned scope becomes owned and is disposed later.
        OnScopeChanging();

        if (_scope != null)
        {
          _scope.Dispose();
          _scope = null;
        }

        _scope = value;
        OnScopeChanged(_scope);
      }
    }

    /// <summary>
    /// Key provided to app domain callContext 
    /// to assign a tag to resolve the current
    /// data ContextBase
    /// </summary>
    public string ScopeTag { get; protected set; }

    /// <summary>
    /// Default ctor
    /// </summary>
    protected ContextBase()
    {
      ScopeTag = GetType().Name;
    }

    /// <summary>
    /// Creates the context element.
    /// </summary>
    /// <returns>the xml representative for this context instance</returns>
    public virtual XElement CreateContextElement()
    {
      var context = new XElement(ContextTagValue);
      context.Add(new XAttribute("provider", Provider));
      // A null ConnectionString leaves this attribute out, because XElement skips null content.
      context.Add(ConnectionString == null ? null : new XAttribute("connectionString", ConnectionString));

      return context;
    }

    protected void SaveEntity(IDataEntityBase entity, DbContext context)
    {
      // Only DataEntity knows how to stage itself on the DbContext; other IDataEntityBase types
      // are logged and rejected. A null entity throws a NullReferenceException from GetType.
      if (!(entity is DataEntity dataEntity))
      {
        Logger.Error($"FAILED casting type '{entity.GetType()}' to DataEntity");
        throw new InvalidOperationException(string.Format(Resources.Error_InvalidBaseType, typeof(DataEntity).FullName));
      }

      // The entity stages its changes first, so SaveChanges commits them together with anything
      // else pending on the context.
      dataEntity.Save(context);
      context.SaveChanges();
    }

    protected async Task<int> SaveEntityAsync(IDataEntityBase entity, DbContext context)
    {
      if (!(entity is DataEntity dataEntity))
      {
        Logger.Error($"FAILED casting type '{entity.GetType()}' to DataEntity");
        throw new InvalidOperationException(string.Format(Resources.Error_InvalidBaseType, typeof(DataEntity).FullName));
      }

      await dataEntity.SaveAsync(context);
      // Returns the number of state entries written by the context.
      return await context.SaveChangesAsync();
    }

    #region IDisposable

    /// <summary>
    /// Implements IDisposable
    /// </summary>
    public virtual void Dispose()
    {
      if (_isDisposed)
      {
        return;
      }

      Dispose(true);
      GC.SuppressFinalize(this);
    }

    protected virtual void Dispose(bool disposing)
    {
      // Only the managed scope is released; the flag is set on both paths so repeated Dispose
      // calls are no-ops.
      if (disposing)
      {
        _scope?.Dispose();
        _scope = null;
      }

      _isDisposed = true;
    }

    /// <summary>
    /// Implements IAsyncDisposable: releases the scope as <see cref="Dispose()"/> does.
    /// </summary>
    public virtual async ValueTask DisposeAsync()
    {
      if (_isDisposed)
      {
        return;
      }

      if (_scope != null)
      {
        await _scope.DisposeAsync();
        _scope = null;
      }

      _isDisposed = true;
      GC.SuppressFinalize(this);
    }

    #endregion IDisposable
  }
}
