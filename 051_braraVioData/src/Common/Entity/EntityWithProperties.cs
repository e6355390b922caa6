/*
 * Gives entities a property collection that loads on first use. Properties resolves a
 * DataProperties<TContext> for the entity's ObjectId from the Autofac scope, refreshes it, and
 * subscribes to its change events, so IsModified also reports edits to the properties. Save marks
 * the entity as added or modified in the supplied context and then saves the loaded collection
 * into that same context. A collection that was never read stays null and is not saved.
 */
using System;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data.Entity;
using System.Linq;

using Autofac;
using Autofac.Core;

using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Messages;

namespace braraVio.Data.Common.Entity
{
  public abstract class EntityWithProperties<TContext> : DataEntityWithModificationInfo
   where TContext : DbContext
  {
    protected DataProperties<TContext> InternalDataProperties;

    public override bool IsModified
    {
      get => base.IsModified || _isDirtyProperties;
      set {
        base.IsModified = value;
        // Setting true changes only the base flag; setting false also clears the properties-dirty
        // flag.
        if ( !value ) { _isDirtyProperties = false; }
      }
    }

    [NotMapped]
    public virtual IDataProperties Properties
    {
      get {
        if ( InternalDataProperties == null ) {
          InternalDataProperties
           = (DataProperties<TContext>) Scope.Resolve<IDataProperties>
            (new TypedParameter(typeof(Guid), ObjectId));

          InternalDataProperties.Refresh(false);

          InternalDataProperties.PropertyChanged +=
           (sender, args) => { _isDirtyProperties = true; };

          InternalDataProperties.CollectionChanged +=
           (sender, args) => { _isDirtyProperties = true; };

          // A UniqueId of 0 marks a collection that has not been stored yet, so it receives a
          // generated name.
          if ( InternalDataProperties.UniqueId == 0 ) {
            InternalDataProperties.Name
             = DataProperties<TContext>.CreateNameFor(GetType(), ObjectId, "Properties");
          }
        }

        return InternalDataProperties;
      }
    }

    public override void Save<T0>(T0 context) {
      Guard.ArgumentNotNull(context, "DataContext");

      if ( !CanUpdate ) { throw new UnauthorizedAccessException(Resources.Error_PermissionCantUpdate); }

      // A UniqueId of 0 is treated as never stored, so the entity is added rather than updated.
      if ( UniqueId == 0 ) {
        Logger.Debug($"Adding entity {ObjectId} to the data store");


        // Adding (detached) entity to context!

        context.Entry(this).State = EntityState.Added;
      }
      else {
        if ( IsModified ) {
          Logger.Debug($"Modifying entity {ObjectId}");


          // Updating (attached) queried entity with values from entity!

          var local = context.Set(GetType()).Local.Cast<IDataEntityBase>().FirstOrDefault(p => p.ObjectId == ObjectId);
          // Any other tracked instance with the same ObjectId is detached first, because the
          // context cannot track two instances with one key.
          if ( local != null ) { context.Entry(local).State = EntityState.Detached; }
          context.Entry(this).State  = EntityState.Modified;
        }
      }

      // Runs even when the entity itself is unchanged, so edits to properties are still saved.
      InternalDataProperties?.Save(context);
    }

    private bool _isDirtyProperties;

    #region Constructors

    protected EntityWithProperties() { }

    protected EntityWithProperties(Guid objectId) : base(objectId) { }

    #endregion

    /// <summary>
    /// The finalizer disposes the collection only if Properties ever loaded it.
    /// </summary>
    ~EntityWithProperties() { InternalDataProperties?.Dispose(); }
  }
}
