// Stand-in for OneNote as the host of COM add-ins. At its start OneNote reads the add-ins
// registered under Software\Microsoft\Office\OneNote\AddIns\<ProgId> (current user, then
// machine; on Mono the registry of MONO_REGISTRY_PATH) and connects those whose LoadBehavior says
// "load at start" (bit 1): it creates the add-in by its ProgId, calls OnConnection with itself and
// the add-in's COMAddIn (whose Object the add-in sets), OnAddInsUpdate and OnStartupComplete, and
// loads the add-in's ribbon (RibbonHost.cs). The IDTExtensibility2 members are called by name, as
// COM calls them, because each add-in embeds its own copy of that interface. A version-dependent
// ProgId (Vendor.Component.7) is created as its version-independent class (Vendor.Component).
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using Microsoft.Office.Core;
using Microsoft.Win32;

namespace Microsoft.Office.Interop.OneNote
{
    internal sealed partial class RunningOneNote
    {
        private const string AddInsKey = @"Software\Microsoft\Office\OneNote\AddIns";
        internal readonly AddInList AddIns = new AddInList();

        private void StartAddIns()
        {
            lock (AddIns)
            {
                if (AddIns.Started) return;
                AddIns.Started = true;
            }
            foreach (var root in new[] { Registry.CurrentUser, Registry.LocalMachine })
            {
                using (var key = root.OpenSubKey(AddInsKey))
                {
                    if (key == null) continue;
                    foreach (var progId in key.GetSubKeyNames())
                    {
                        if (AddIns.Find(progId) != null) continue;
                        using (var addInKey = key.OpenSubKey(progId))
                        {
                            var addIn = new OneNoteAddIn(progId, Convert.ToString(addInKey.GetValue("Description") ?? addInKey.GetValue("FriendlyName") ?? progId));
                            AddIns.Add(addIn);
                            if ((Convert.ToInt32(addInKey.GetValue("LoadBehavior") ?? 0) & 1) == 0) continue;
                            // An add-in that cannot be created or started stays unconnected; OneNote goes on.
                            try { addIn.Connect = true; }
                            catch (Exception e) { addIn.LoadError = e.Message; }
                        }
                    }
                }
            }
        }

        private void ShutDown()
        {
            foreach (var addIn in AddIns.Where(a => a.Connect)) addIn.Disconnect(beginShutdown: true);
        }
    }

    /// <summary>The add-ins registered with OneNote (Application.COMAddIns).</summary>
    public class AddInList : COMAddIns
    {
        private readonly List<OneNoteAddIn> _addIns = new List<OneNoteAddIn>();
        internal bool Started;

        internal void Add(OneNoteAddIn addIn) => _addIns.Add(addIn);
        internal OneNoteAddIn Find(string progId) => _addIns.FirstOrDefault(a => string.Equals(a.ProgId, progId, StringComparison.OrdinalIgnoreCase));
        internal IEnumerable<OneNoteAddIn> Where(Func<OneNoteAddIn, bool> predicate) => _addIns.Where(predicate).ToList();

        public int Count => _addIns.Count;
        public IEnumerator GetEnumerator() => _addIns.GetEnumerator();
        public void Update() { }

        public COMAddIn Item(ref object Index)
            => Index is int position ? _addIns.ElementAtOrDefault(position - 1) ?? throw RunningOneNote.NotFound(position.ToString())
             : Find(Convert.ToString(Index)) ?? throw new COMException("The add-in '" + Index + "' is not registered.", unchecked((int)0x80004005));
    }

    /// <summary>One registered add-in; connecting it creates and starts it, disconnecting stops it.</summary>
    public class OneNoteAddIn : COMAddIn
    {
        private object _instance;

        internal OneNoteAddIn(string progId, string description) { ProgId = progId; Description = description; }

        public string Description { get; set; }
        public string ProgId { get; }
        public string Guid => _instance == null ? null : "{" + _instance.GetType().GUID.ToString().ToUpperInvariant() + "}";

        /// <summary>What the add-in hands out to other programs; the add-in sets it in OnConnection.</summary>
        public object Object { get; set; }

        /// <summary>Why the add-in could not be connected at OneNote's start, if it could not.</summary>
        public string LoadError { get; internal set; }

        /// <summary>The ribbon that OneNote shows for the add-in, once it is connected.</summary>
        public RibbonHost Ribbon { get; private set; }

        public bool Connect
        {
            get => _instance != null;
            set
            {
                if (value && _instance == null) Start();
                else if (!value && _instance != null) Disconnect(beginShutdown: false);
            }
        }

        private void Start()
        {
            _instance = Activator.CreateInstance(ClassOf(ProgId));
            try
            {
                Array custom = new object[0];
                Call("OnConnection", new ApplicationClass(), 1 /* ext_cm_Startup */, this, custom);
                Call("OnAddInsUpdate", custom);
                Call("OnStartupComplete", custom);
                if (_instance is IRibbonExtensibility ribbon) Ribbon = new RibbonHost(_instance, ribbon.GetCustomUI("Microsoft.OneNote"));
            }
            catch
            {
                _instance = null;
                Object = null;
                throw;
            }
        }

        internal void Disconnect(bool beginShutdown)
        {
            Array custom = new object[0];
            if (beginShutdown) Call("OnBeginShutdown", custom);
            Call("OnDisconnection", beginShutdown ? 0 /* ext_dm_HostShutdown */ : 1 /* ext_dm_UserClosed */, custom);
            _instance = null;
            Object = null;
            Ribbon = null;
        }

        // An IDTExtensibility2 member by name; an enum argument is given as its number.
        private void Call(string name, params object[] arguments)
        {
            var method = _instance.GetType().GetMethods().First(m => m.Name == name && m.GetParameters().Length == arguments.Length);
            var parameters = method.GetParameters();
            for (int i = 0; i < arguments.Length; i++)
            {
                var type = parameters[i].ParameterType.IsByRef ? parameters[i].ParameterType.GetElementType() : parameters[i].ParameterType;
                if (type.IsEnum) arguments[i] = Enum.ToObject(type, arguments[i]);
            }
            try { method.Invoke(_instance, arguments); }
            catch (TargetInvocationException e) { throw e.InnerException; }
        }

        /// <summary>The class registered under the ProgId, from the assemblies beside the program.</summary>
        internal static Type ClassOf(string progId)
        {
            var names = new[] { progId, Regex.Replace(progId, @"\.\d+$", "") };
            foreach (var file in Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll"))
            {
                try { Assembly.LoadFrom(file); }
                catch (BadImageFormatException) { }
            }
            foreach (var name in names)
            {
                foreach (var assembly in AppDomain.CurrentDomain.GetAssemblies())
                {
                    Type[] types;
                    try { types = assembly.GetTypes(); }
                    catch (ReflectionTypeLoadException e) { types = e.Types.Where(t => t != null).ToArray(); }
                    var type = types.FirstOrDefault(t => t.IsClass && !t.IsAbstract
                        && string.Equals(t.GetCustomAttribute<ProgIdAttribute>()?.Value, name, StringComparison.OrdinalIgnoreCase));
                    if (type != null) return type;
                }
            }
            throw new COMException("No class is registered for the ProgId '" + progId + "'.", unchecked((int)0x800401F3));
        }
    }
}
