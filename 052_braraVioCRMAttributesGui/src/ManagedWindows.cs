/*
 * Exposes a COM-visible entry point that opens the attributes window in one of three modes. The
 * overloads taking an application object run Initialize first, while the parameterless ones depend
 * on an earlier initialization. ShowAttributesWindow throws until _initialized is set, then builds
 * the window from the shared data, session and initial-state fields, restores its saved geometry
 * and shows it. OnAssemblyResolve lets the runtime load unresolved assemblies from this assembly's
 * own folder.
 */
using braraVio.CRM.Attributes.Gui;
using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows;
using DBAPI = braraVio.Interop.DbServer;
using ORGAPI = braraVio.Interop.Data;


namespace braraVio.CRM.Attributes.Gui {

    [Guid("CD5953A9-6880-4130-8A85-2A53545012ED")]
    [ProgId("braraVio.CRM.Attributes.Gui.ManagedWindows")]
    [ClassInterface(ClassInterfaceType.None)]
    public partial class ManagedWindows : IWindows
    {
        /// <summary>
        /// Holds only the most recently opened window; each call to ShowAttributesWindow replaces
        /// it.
        /// </summary>
        private AttributesWindow _attributesWindow;
        private ORGAPI.Application _orgData;
        private DBAPI.Database _dbNewSession;
        private bool _initialized;
        private Model.InitialState _initialState;
        
        public void AddAttributesWindow(ORGAPI.Application application) {
            Initialize(application);
            ShowAttributesWindow(AttributesWindow.ApplicationModeEnum.AddAttributes);
        }

        public void EditAttributesWindow(ORGAPI.Application application) {
            Initialize(application);
            ShowAttributesWindow(AttributesWindow.ApplicationModeEnum.EditAttributes);
        }

        public void AttributeSetsWindow(ORGAPI.Application application) {
            Initialize(application);
            ShowAttributesWindow(AttributesWindow.ApplicationModeEnum.AttributeSets);
        }

        public void AddAttributesWindow() {
            ShowAttributesWindow(AttributesWindow.ApplicationModeEnum.AddAttributes);
        }

        public void EditAttributesWindow() {
            ShowAttributesWindow(AttributesWindow.ApplicationModeEnum.EditAttributes);
        }

        public void AttributeSetsWindow() {
            ShowAttributesWindow(AttributesWindow.ApplicationModeEnum.AttributeSets);
        }

        private void ShowAttributesWindow(AttributesWindow.ApplicationModeEnum applicationMode) {
            if (!_initialized)
                throw new ApplicationException("Application is not initialized. Call 'Initialize(OrgData)' first.");

            // The measured time covers construction and geometry restore only, since the stopwatch
            // stops before Show.
            var stopWatch = Stopwatch.StartNew();
            _attributesWindow = new AttributesWindow(_orgData, _dbNewSession, applicationMode, _initialState);
            var _wnd = (Window)_attributesWindow;
            try {
              // Any failure while applying the saved geometry setting is swallowed, so the window
              // still opens.
              Model.WindowGeometry.GeometryFromString(Properties.Settings.Default.WindowGeometry, ref _wnd);
            } catch {
            }
            stopWatch.Stop();
            _attributesWindow.Show();

            // The timing text is shown only when the session property exists and its value is
            // true; checking IsItem first means the value is read only for a property that is
            // present.
            if (_dbNewSession.Properties.IsItem("ShowAttributeWindowDebugInfo") && (bool)_dbNewSession.Properties["ShowAttributeWindowDebugInfo"].Value)
                _attributesWindow.AdditionalStatusInfo = "Initialisierungszeit: " + stopWatch.ElapsedMilliseconds.ToString() + "ms";
        }
        private static void ResolveAssemblyReferences() {
            AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(OnAssemblyResolve);
        }

        private static Assembly OnAssemblyResolve(object sender, System.ResolveEventArgs e) {
            // prüfen ob Assembly im DLL-Verzeichnis vorhanden ist
            var commaIndex = e.Name.IndexOf(",");
            // A full name such as "Some.Library, Culture=neutral, PublicKeyToken=null" is cut at
            // the first comma to "Some.Library", which becomes Some.Library.dll in the executing
            // assembly's folder.
            var assemblyName = commaIndex < 0 ? e.Name : e.Name.Substring(0, commaIndex);
            var dllFolderName = Path.Combine(new FileInfo(Assembly.GetExecutingAssembly().Location).Directory.FullName, assemblyName + ".dll");
            // Returning null tells the runtime that this handler cannot supply the assembly.
            if (File.Exists(dllFolderName))
                return Assembly.LoadFile(dllFolderName);
            else
                return null;
        }
    }
}
