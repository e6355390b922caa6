// Stand-in for the VSTO runtime's add-in base (Microsoft.Office.Tools.AddInBase and
// Microsoft.Office.Tools.Outlook.OutlookAddInBase): the base class of an add-in's generated
// ThisAddIn. The host creates the add-in with its factory and a service provider that hands out the
// host's objects (GetHostItem), then drives it through IOfficeAddIn in Office's order: Initialize,
// InitializeDataBindings, FinishInitialization (which raises Startup), the ribbon and the automation
// object, and OnShutdown (which raises Shutdown).
using System;
using System.Collections.Generic;
using Microsoft.Office.Core;

namespace Microsoft.Office.Tools
{
    /// <summary>The add-in as its Office host drives it.</summary>
    public interface IOfficeAddIn
    {
        void Initialize();
        void InitializeDataBindings();
        void FinishInitialization();
        IRibbonExtensibility CreateRibbonExtensibilityObject();
        object RequestComAddInAutomationService();
        void OnShutdown();
    }

    /// <summary>The data cache of a document's host item; an add-in of a program has none.</summary>
    public interface ICachedDataHost
    {
        bool IsCacheInitialized { get; }
        void FillCachedData(object hostItem);
        void StartCaching(object hostItem, string memberName);
        void StopCaching(object hostItem, string memberName);
        bool IsCached(object hostItem, string memberName);
        bool NeedsFill(object hostItem, string memberName);
    }

    public abstract class AddInBase : IOfficeAddIn
    {
        private readonly IServiceProvider _serviceProvider;

        protected AddInBase(IServiceProvider serviceProvider, string primaryCookie, string identifier)
        {
            _serviceProvider = serviceProvider;
            PrimaryCookie = primaryCookie;
            Identifier = identifier;
        }

        public string PrimaryCookie { get; }
        public string Identifier { get; }

        public event EventHandler Startup;
        public event EventHandler Shutdown;

        /// <summary>The host keeps no cached data for a program's add-in.</summary>
        protected ICachedDataHost DataHost => null;

        /// <summary>The host's object of this type (for Outlook its Application), from the host's service provider.</summary>
        protected T GetHostItem<T>(Type type, string cookie) => (T)_serviceProvider.GetService(type);

        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }

        protected virtual void Initialize()
        {
        }

        protected virtual void InitializeDataBindings()
        {
        }

        protected virtual void FinishInitialization()
        {
        }

        protected virtual void OnStartup() => Startup?.Invoke(this, EventArgs.Empty);

        protected virtual void OnShutdown() => Shutdown?.Invoke(this, EventArgs.Empty);

        protected virtual IRibbonExtensibility CreateRibbonExtensibilityObject() => null;

        protected virtual object RequestComAddInAutomationService() => null;

        void IOfficeAddIn.Initialize() => Initialize();
        void IOfficeAddIn.InitializeDataBindings() => InitializeDataBindings();
        void IOfficeAddIn.FinishInitialization() => FinishInitialization();
        IRibbonExtensibility IOfficeAddIn.CreateRibbonExtensibilityObject() => CreateRibbonExtensibilityObject();
        object IOfficeAddIn.RequestComAddInAutomationService() => RequestComAddInAutomationService();
        void IOfficeAddIn.OnShutdown() => OnShutdown();
    }
}

namespace Microsoft.Office.Tools.Outlook
{
    /// <summary>Creates the runtime's objects for an Outlook add-in.</summary>
    public class Factory
    {
        public CustomTaskPaneCollection CreateCustomTaskPaneCollection(IServiceProvider serviceProvider, object hostContext, string primaryCookie, string identifier, object containerComponent)
            => new CustomTaskPaneCollection();

        public Ribbon.RibbonFactory GetRibbonFactory() => new Ribbon.RibbonFactory();
    }

    public abstract class OutlookAddInBase : AddInBase
    {
        protected OutlookAddInBase(Factory factory, IServiceProvider serviceProvider, string primaryCookie, string identifier)
            : base(serviceProvider, primaryCookie, identifier)
        {
        }

        /// <summary>The form regions of this type in the window (the stand-in host shows none).</summary>
        public FormRegionCollectionBase GetFormRegions(object window, Type formRegionCollectionType)
            => (FormRegionCollectionBase)Activator.CreateInstance(formRegionCollectionType, new object[] { new List<IFormRegion>() });
    }

    /// <summary>A form region that an add-in shows in an Outlook window.</summary>
    public interface IFormRegion
    {
    }

    public abstract class FormRegionCollectionBase : System.Collections.ObjectModel.ReadOnlyCollection<IFormRegion>
    {
        protected FormRegionCollectionBase(IList<IFormRegion> list) : base(list)
        {
        }
    }
}

namespace Microsoft.VisualStudio.Tools.Applications.Runtime
{
    /// <summary>Marks the generated class that the runtime creates as the add-in (the entry point).</summary>
    [AttributeUsage(AttributeTargets.Class)]
    public sealed class StartupObjectAttribute : Attribute
    {
        public StartupObjectAttribute(int index)
        {
            Index = index;
        }

        public int Index { get; }
    }
}
