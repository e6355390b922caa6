/*
 * Builds a design element for an object id and fills it from the datastore. It resolves a new T
 * from the current Autofac scope, passing the id as the first constructor argument. It then calls
 * a "Load" (or "LoadAsync") instance method, public or not, with the id and the recursive flag,
 * and returns that method's result. If no such method exists, it falls back to a public "Refresh"
 * called with true. A missing loader is rethrown as InvalidOperationException without logging; any
 * other failure is logged and rethrown.
 */
using System;
using System.Reflection;

using Autofac;
using log4net;
using System.Threading.Tasks;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;

namespace braraVio.Desktop.Design.Data
    {
    public class DesignElementFactory
        {
        private static readonly ILog _logger = typeof(DesignElementFactory).Logger();

        public static T LoadFromDatastore<T>(Guid objectId, bool recursive = false)
            {
            try
                {
                // Create appropriate LOADER
                T entity = ComponentFactory.CurrentScope.Resolve<T>(new PositionalParameter(0, objectId));

                // Try loading entity
                MethodInfo? loadMethod = entity.GetType().GetMethod("Load", BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance);
                // When Load exists, its return value is the result rather than the resolved
                // instance, and a null return becomes default(T).
                if (loadMethod != null)
                    {
                    object? result = loadMethod.Invoke(entity, new object[] { objectId, recursive });
                    return result != null ? (T)result : default!;
                    }

                // Try refresh reflection
                loadMethod = entity.GetType().GetMethod("Refresh");
                // A type with neither Load nor Refresh ends here, and the catch below rethrows
                // this without writing to the error log.
                if (loadMethod == null)
                    throw new InvalidOperationException("No LOADER found for class '" + typeof(T).Name + "'");

                loadMethod.Invoke(entity, new object[] { true });
                return entity;
                }
            catch (InvalidOperationException)
                {
                throw;
                }
            catch (Exception ex)
                {
                // Exceptions thrown inside Load or Refresh come wrapped in a
                // TargetInvocationException by Invoke, so that wrapper is what gets logged and
                // rethrown.
                _logger.Error(ex, "FAILED loading element '" + typeof(T).Name + "'");
                throw;
                }
            }

        public static async Task<T> LoadFromDatastoreAsync<T>(Guid objectId, bool recursive = false)
            {
            try
                {
                // Create appropriate LOADER
                T entity = ComponentFactory.CurrentScope.Resolve<T>(new PositionalParameter(0, objectId));

                // Try loading entity
                MethodInfo? loadMethod = entity.GetType().GetMethod("LoadAsync", BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance);
                if (loadMethod != null)
                    {
                    // The result is typed dynamic so the awaited value can be converted to T at
                    // run time. LoadAsync must therefore return an awaitable whose result converts
                    // to T; otherwise a binder exception is logged and rethrown.
                    dynamic task = loadMethod.Invoke(entity, new object[] { objectId, recursive })!;
                    T result = await task;
                    return result;
                    }

                // Try refresh reflection
                loadMethod = entity.GetType().GetMethod("Refresh");
                if (loadMethod == null)
                    throw new InvalidOperationException("No LOADER found for class '" + typeof(T).Name + "'");

                // Unlike the synchronous path, the awaited result of Refresh is returned instead
                // of the entity, so Refresh must return an awaitable yielding T here.
                dynamic refreshTask = loadMethod.Invoke(entity, new object[] { true })!;
                T refreshResult = await refreshTask;
                return refreshResult;
                }
            catch (InvalidOperationException)
                {
                throw;
                }
            catch (Exception ex)
                {
                _logger.Error(ex, "FAILED loading element '" + typeof(T).Name + "'");
                throw;
                }
            }
        }
    }
