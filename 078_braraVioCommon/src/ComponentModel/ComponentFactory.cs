/*
 * Serves as an AppDomain-wide registry in which services, keyed services, free-form global values
 * and the Autofac root scope are all stored as AppDomain data slots under string names. Services
 * use the type's full name as the slot name, keyed services prefix that name with the key, and
 * global values use the name as given, so all three share one namespace. CurrentScope builds the
 * Autofac container lazily through InitializeIoC, which registers local messaging types plus
 * modules from configured assemblies and hooks the events that dispose it. SetValue raises a
 * cancellable changing event before storing and a changed event after.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Threading;

using Autofac;

using log4net;

using braraVio.Common.Configuration;
using braraVio.Common.Diagnostics;
using braraVio.Common.Messaging;

using TB.ComponentModel;

namespace braraVio.Common.ComponentModel;

public static class ComponentFactory
{
    private static readonly ILog _logger = typeof(ComponentFactory).Logger();
    public const string GlobalScopeName = "GlobalScope";
    /// <summary>
    /// Set to 1 by InitializeIoC once the container exists; it is an int so it can be written with
    /// Interlocked.Exchange.
    /// </summary>
    private static int _isIoCLoaded;
    /// <summary>
    /// Serializes InitializeIoC so that concurrent first reads of CurrentScope build only one
    /// container.
    /// </summary>
    private static readonly object _syncLock = new ();
    #region Events
    private static event EventHandler<GlobalValueChangingEventArgs>? _globalValueChanging;
    public static event EventHandler<GlobalValueChangingEventArgs>? GlobalValueChanging
    {
        add => _globalValueChanging += value;
        remove => _globalValueChanging -= value;
    }
    /// <summary>
    /// Handlers share one args object, so the result is Cancel as the last handler left it; with no
    /// subscribers it is false.
    /// </summary>
    private static bool OnGlobalValueChanging(object? oldValue, object? newValue)
    {
        GlobalValueChangingEventArgs args = new (oldValue, newValue);
        _globalValueChanging?.Invoke(AppDomain.CurrentDomain, args);
        return args.Cancel;
    }
    private static event EventHandler<GlobalValueChangingEventArgs>? _globalValueChanged;
    public static event EventHandler<GlobalValueChangingEventArgs>? GlobalValueChanged
    {
        add => _globalValueChanged += value;
        remove => _globalValueChanged -= value;
    }
    private static void OnGlobalValueChanged(object? oldValue, object? newValue)
    {
        // The changed event reuses GlobalValueChangingEventArgs, but Cancel is not read after
        // raising it, so setting it here has no effect.
        _globalValueChanged?.Invoke(AppDomain.CurrentDomain, new GlobalValueChangingEventArgs(oldValue, newValue));
    }
    #endregion

    public static ILifetimeScope CurrentScope
    {
        get
        {
            // Fast path: a scope already stored in the GlobalScopeName slot is returned without
            // taking the lock.
            if (AppDomain.CurrentDomain.GetData(GlobalScopeName) is ILifetimeScope scope)
            {
                return scope;
            }
            scope = InitializeIoC();
            if (scope == null)
            {
                throw new OrgInitializationException("FAILED initializing the IoC sub-system");
            }
            AppDomain.CurrentDomain.SetData(GlobalScopeName, scope);
            return scope;
        }
    }
    public static bool IsIoCLoaded
    {
        get => _isIoCLoaded != 0;
    }
    /// <summary>
    /// Registers a new component instance in the current AppDomain under the type's full name.
    /// A previously registered disposable instance is disposed before it is replaced.
    /// </summary>
    /// <typeparam name="T">Type of component</typeparam>
    /// <param name="service">The component to register AppDomain wide.</param>
    /// <returns></returns>
    [DebuggerStepThrough]
    public static T AssignService<T>(T service) where T : class
    {
        service = service.ArgumentNotNull<T>(nameof(service));
        (AppDomain.CurrentDomain.GetData(typeof(T).FullName!) as IDisposable)?.Dispose();
        AppDomain.CurrentDomain.SetData(typeof(T).FullName!, service);
        return service;
    }
    /// <summary>
    /// Keyed form: the slot name is the key, an underscore, then the type's full name, e.g. key
    /// "db" with T = System.String gives "db_System.String", so one type can hold several
    /// instances.
    /// </summary>
    [DebuggerStepThrough]
    public static T AssignService<T>(T service, string key) where T : class
    {
        service = service.ArgumentNotNull<T>(nameof(service));
        (AppDomain.CurrentDomain.GetData($"{key}_{typeof(T).FullName}") as IDisposable)?.Dispose();
        AppDomain.CurrentDomain.SetData($"{key}_{typeof(T).FullName}", service);
        return service;
    }
    /// <summary>
    /// Returns the registered component under the type's full name.
    /// If no instance could be found in the current AppDomain <see cref="ServiceNotRegisteredException" />
    /// is thrown.
    /// </summary>
    /// <typeparam name="T"></typeparam>
    /// <returns></returns>
    /// <exception cref="ServiceNotRegisteredException"></exception>
    [DebuggerStepThrough]
    public static T GetService<T>() where T : class
    {
        object? o = AppDomain.CurrentDomain.GetData(typeof(T).FullName!);
        if (o == null)
        {
            throw new ServiceNotRegisteredException(typeof(T).FullName);
        }
        // A slot holding an object not assignable to T, for example one written by SetValue under
        // the same name, raises InvalidCastException naming both types instead of returning null.
        if (o is not T)
        {
            throw new InvalidCastException($"Instance found in AppDomain, but is of type {o.GetType().FullName}; requested type was {typeof(T).FullName}");
        }
        return (T)o;
    }
    [DebuggerStepThrough]
    public static T GetService<T>(string key) where T : class
    {
        // Uses the same key_type slot name as the keyed AssignService, and the exception message
        // carries that full slot name.
        object? o = AppDomain.CurrentDomain.GetData($"{key}_{typeof(T).FullName}");
        if (o == null)
        {
            throw new ServiceNotRegisteredException($"{key}_{typeof(T).FullName}");
        }
        if (o is not T)
        {
            throw new InvalidCastException($"Instance found in AppDomain, but is of type {o.GetType().FullName}; requested type was {typeof(T).FullName}");
        }
        return (T)o;
    }
    /// <summary>
    /// Checks if a service is registered for the requested type T.
    /// </summary>
    /// <typeparam name="T"></typeparam>
    /// <returns></returns>
    public static bool HasService<T>() where T : class
    {
        // Only tests for a non-null entry and does not check its type, so a mismatching object
        // reports true while GetService<T> would throw.
        object? service = AppDomain.CurrentDomain.GetData(typeof(T).FullName!);
        return service != null;
    }
    public static bool HasService<T>(string key) where T : class
    {
        object? service = AppDomain.CurrentDomain.GetData($"{key}_{typeof(T).FullName}");
        return service != null;
    }
    #region Global Values
    /// <summary>
    /// Reads the raw slot, so a service's type name or GlobalScopeName returns whatever is stored
    /// there.
    /// </summary>
    public static object? GetValue(string name)
    {
        return AppDomain.CurrentDomain.GetData(name);
    }
    public static T? GetValue<T>(string name)
    {
        object? o = AppDomain.CurrentDomain.GetData(name);
        // A missing slot and a value that CanConvertTo<T> rejects both yield default(T), e.g. null
        // for a reference type or 0 for int.
        return o == null || !o.CanConvertTo<T>() ? default : o.ConvertTo<T>();
    }
    public static object? SetValue(string name, object? value)
    {
        object? o = AppDomain.CurrentDomain.GetData(name);
        // If Cancel was left set, nothing is stored and no changed event fires; both paths return
        // the previous value.
        if (OnGlobalValueChanging(o, value)) return o;
        AppDomain.CurrentDomain.SetData(name, value);
        OnGlobalValueChanged(o, value);
        return o;
    }
    #endregion Global Values
    #region Loader
    private static ILifetimeScope? InitializeIoC()
    {
        lock (_syncLock)
        {
            _logger.Debug("Attempting to initialize the IoC sub-system");
            // A thread that waited on the lock while another built the container finds the flag
            // set and reads the stored scope instead of building a second container.
            if (IsIoCLoaded) return CurrentScope;
            _logger.Debug("Creating the IoC Container");
            ContainerBuilder builder = new ();
            // Registered before the configured modules, so under Autofac's default of the last
            // registration winning, a module can replace the local messaging services.
            LocalLoad(builder);
            OrgConfigSection? cSect = OrgConfigSection.GetSection() as OrgConfigSection;
            IoCModulesSection? iocModsSect = cSect?.IoCModulesCollection;
            _logger.Debug($"Section {(cSect == null ? "NOT" : "")} found");
            _logger.Debug($"{cSect?.PluginsCollection?.Count ?? 0} plug-ins");
            _logger.Debug($"Loading modules ({iocModsSect?.Count ?? 0})");
            if (iocModsSect != null)
            {
                List<Assembly> assemblies = new ();
                foreach (IoCModuleElement? element in iocModsSect.OfType<IoCModuleElement>())
                {
                    // Only the assembly of each listed type is used; Type.GetType finds names that
                    // are not assembly-qualified only in the calling assembly and the core
                    // library, and unresolved names are logged and skipped.
                    Assembly? assembly = Type.GetType(element.TypeName)?.Assembly;
                    if (assembly == null)
                    {
                        _logger.Warn($"Could not load assembly for type '{element.TypeName}'");
                        continue;
                    }
                    _logger.Debug($"Adding '{assembly.FullName}' to the load modules");
                    assemblies.Add(assembly);
                }
                _logger.Debug($"Loaded '{assemblies.Count}' modules");
                if (assemblies.Any())
                {
                    // RegisterAssemblyModules registers every Autofac module found in these
                    // assemblies, not only the listed types.
                    builder.RegisterAssemblyModules(assemblies.ToArray());
                }
            }
            IContainer container = builder.Build();
            AppDomain.CurrentDomain.SetData(GlobalScopeName, container);
            // Both events route to one handler, which unsubscribes itself from both after
            // disposing, so whichever fires first does the cleanup.
            AppDomain.CurrentDomain.DomainUnload += CurrentDomainOnDomainUnload;
            AppDomain.CurrentDomain.ProcessExit += CurrentDomainOnDomainUnload;
            Interlocked.Exchange(ref _isIoCLoaded, 1);
            return container;
        }
    }
    private static void CurrentDomainOnDomainUnload(object? sender, EventArgs eventArgs)
    {
        // Disposal errors are swallowed so shutdown continues, and the slot is then cleared.
        if (sender is AppDomain domain && domain.GetData(GlobalScopeName) is ILifetimeScope scope)
        {
            try
            {
                scope.Dispose();
            }
            catch
            {
                /* ignored*/
            }
        }
        AppDomain.CurrentDomain.DomainUnload -= CurrentDomainOnDomainUnload;
        AppDomain.CurrentDomain.ProcessExit -= CurrentDomainOnDomainUnload;
        (sender as AppDomain)?.SetData(GlobalScopeName, null);
    }
    private static void LocalLoad(ContainerBuilder builder)
    {
        _logger.Debug("Loading local components");
        // Message keeps Autofac's default per-dependency lifetime, giving a new instance per
        // resolve; MessageDispatcher is one shared instance reachable both as IMessageDispatcher
        // and by the name "PublicMessageDispatcher".
        builder.RegisterType<Message>().As<Contracts.Messaging.IMessage>();
        builder.RegisterType<MessageDispatcher>().As<Contracts.Messaging.IMessageDispatcher>()
            .Named<Contracts.Messaging.IMessageDispatcher>("PublicMessageDispatcher").SingleInstance();
    }
    #endregion
}
