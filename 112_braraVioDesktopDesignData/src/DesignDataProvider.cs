using System;
using System.Threading.Tasks;
using Autofac;
using braraVio.Common.ComponentModel;
using braraVio.Desktop.Design.Contracts;
using braraVio.Design.Contracts;
using braraVio.Common.Diagnostics;
using log4net;
using braraVio.Desktop.Design.Data.Model;
using braraVio.Metadata.Contracts;
using braraVio.Security.Contracts;

namespace braraVio.Desktop.Design.Data
   {
   /// <summary>
   /// Each call opens and disposes its own DesignDataContext, so no database connection outlives a
   /// call; only the lazily created lifetime scope is held and released by Dispose.
   /// </summary>
   public class DesignDataProvider : IDesignDataProvider, IDisposable
      {
      #region Private fields

      private static readonly ILog _logger = typeof(DesignDataProvider).Logger();
      private string? _designConnectionString;
      private bool _isDisposed;
      private ILifetimeScope? _scope;

      #endregion

      #region Properties

      private string DesignConnectionString
         {
         // Read from the metadata context on first use and cached for the life of the provider, so
         // a later change to that connection string is not seen here.
         get { return _designConnectionString ??= ComponentFactory.GetService<IMetadataContext>().ConnectionString; }
         }

      private ILifetimeScope Scope
         {
         // The child scope is begun on first access from whatever ComponentFactory.CurrentScope is
         // at that moment; interface resolutions in this provider come from it until disposal.
         get { return _scope ??= ComponentFactory.CurrentScope.BeginLifetimeScope(); }
         }

      #endregion

      #region Workspace Database Operations

      /// <summary>
      /// Retrieves the layout version of a given object in the Design Database.
      /// </summary>
      /// <typeparam name="T">Requested entity type (besides interface)</typeparam>
      /// <param name="objectId">The key of the requested object.</param>
      /// <returns>The layout version. If object does not exist, -1 is returned.</returns>
      public int GetLayoutVersion<T>(Guid objectId) where T : IVersionedLayout
         {
         // When T is an interface, a model instance is resolved only to learn the registered
         // concrete type, because the context's set must be keyed by the entity class, not the
         // interface. This resolve sits outside the try, so a missing registration throws instead
         // of returning -1.
         var entityType = typeof(T).IsInterface ? Scope.Resolve<T>().GetType() : typeof(T);

         try
            {
            using (var context = new DesignDataContext(DesignConnectionString))
               {
               IVersionedLayout? layout = context.Set(entityType).Find(objectId) as IVersionedLayout;
               // A missing row and a row whose entity is not IVersionedLayout both give -1, the
               // same value as a failed query.
               return (layout != null ? layout.LayoutVersion : -1);
               }
            }
         catch (Exception ex)
            {
            _logger.Error(ex, "FAILED retrieving the layout version");
            // Errors are logged and folded into -1, so callers cannot tell a database failure from
            // an absent object.
            return -1;
            }
         }


      /// <summary>
      /// Asynchronously retrieves the layout version of a given object in the Design Database.
      /// </summary>
      /// <typeparam name="T">Requested entity type (besides interface)</typeparam>
      /// <param name="objectId">The key of the requested object.</param>
      /// <returns>The layout version. If object does not exist, -1 is returned.</returns>
      public async Task<int> GetLayoutVersionAsync<T>(Guid objectId) where T : IVersionedLayout
         {
         // Same interface-to-entity mapping as the synchronous overload, also outside the try.
         var entityType = typeof(T).IsInterface ? Scope.Resolve<T>().GetType() : typeof(T);

         try
            {
            using (var context = new DesignDataContext(DesignConnectionString))
               {
               IVersionedLayout? layout = await context.Set(entityType).FindAsync(objectId) as IVersionedLayout;
               return (layout != null ? layout.LayoutVersion : -1);
               }
            }
         catch (Exception ex)
            {
            _logger.Error(ex, "FAILED retrieving the layout version");
            return -1;
            }
         }

      /// <summary>
      /// Retrieves a workspace based on its object identifier.
      /// </summary>
      /// <param name="workspaceObjectId">The object identifier of the workspace.</param>
      /// <param name="userObjectId">The object identifier of the user.</param>
      /// <returns>The requested workspace.</returns>
      /// <exception cref="System.Exception">if design database query fails.</exception>
      public IWorkspace GetWorkspace(Guid workspaceObjectId, Guid? userObjectId = null)
         {
         try
            {
            // Without an explicit user the current security context's user is used, so this needs
            // a signed-in user.
            if (!userObjectId.HasValue)
               userObjectId = ComponentFactory.GetService<ISecurityContext>().CurrentUser.ObjectId;

            using (var context = new DesignDataContext(DesignConnectionString))
               {
               return context.GetWorkspaceForUser(workspaceObjectId, userObjectId.Value);
               }
            }
         catch (Exception ex)
            {
            _logger.Error(ex, $"FAILED retrieving workspace '{workspaceObjectId}'");
            // Unlike the layout version lookups, a failure here is rethrown after logging.
            throw;
            }
         }

      #endregion

      #region IDisposable Members

      public void Dispose()
         {
         Dispose(true);
         GC.SuppressFinalize(this);
         }

      /// <summary>
      /// Called on disposing
      /// </summary>
      protected void Dispose(bool disposing)
         {
         // Repeated Dispose calls are ignored; a scope that was never created is not created just
         // to dispose it.
         if (_isDisposed)
            return;

         _scope?.Dispose();
         _isDisposed = true;
         }

      #endregion
      }
   }
