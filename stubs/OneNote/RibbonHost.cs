// Stand-in for the ribbon that OneNote shows for an add-in: it reads the add-in's customUI XML,
// calls its onLoad callback with the ribbon, and, for each control, the callbacks that the XML
// names (getLabel, getEnabled, loadImage/getImage, onAction) by name, as Office calls them. Nothing
// is drawn: a program that stands in for the user reads labels and presses buttons here, and a
// button that the add-in reports disabled cannot be pressed.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Xml.Linq;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.OneNote
{
    public class RibbonHost : IRibbonUI
    {
        private readonly object _addIn;
        private readonly XElement _customUI;

        internal RibbonHost(object addIn, string customUI)
        {
            _addIn = addIn;
            _customUI = XElement.Parse(customUI);
            var onLoad = (string)_customUI.Attribute("onLoad");
            if (onLoad != null) Callback(onLoad, this);
        }

        /// <summary>How often the add-in asked for its controls to be read anew.</summary>
        public int Invalidations { get; private set; }

        public void Invalidate() => Invalidations++;

        public void InvalidateControl(string ControlID) => Invalidations++;

        /// <summary>The IDs of the ribbon's tabs, groups and buttons, in the order of the XML.</summary>
        public IEnumerable<string> ControlIds => _customUI.Descendants().Select(e => (string)e.Attribute("id")).Where(id => id != null).ToList();

        public string Label(string controlId)
        {
            var control = Control(controlId);
            var getLabel = (string)control.Attribute("getLabel");
            return getLabel != null ? (string)Callback(getLabel, new RibbonControl(controlId)) : (string)control.Attribute("label");
        }

        public bool IsEnabled(string controlId)
        {
            var control = Control(controlId);
            var getEnabled = (string)control.Attribute("getEnabled");
            return getEnabled != null ? (bool)Callback(getEnabled, new RibbonControl(controlId)) : (bool?)control.Attribute("enabled") ?? true;
        }

        /// <summary>The bytes of the control's image, as the add-in hands them over (an IStream).</summary>
        public byte[] Image(string controlId)
        {
            var control = Control(controlId);
            var getImage = (string)control.Attribute("getImage");
            var loadImage = (string)_customUI.Attribute("loadImage");
            var image = (string)control.Attribute("image");
            object result = getImage != null ? Callback(getImage, new RibbonControl(controlId))
                : image != null && loadImage != null ? Callback(loadImage, image) : null;
            if (!(result is IStream stream)) return null;
            var bytes = new List<byte>();
            var buffer = new byte[4096];
            var read = Marshal.AllocHGlobal(sizeof(int));
            try
            {
                while (true)
                {
                    stream.Read(buffer, buffer.Length, read);
                    int count = Marshal.ReadInt32(read);
                    if (count <= 0) break;
                    bytes.AddRange(buffer.Take(count));
                }
            }
            finally { Marshal.FreeHGlobal(read); }
            return bytes.ToArray();
        }

        /// <summary>Presses a button as the user does: only an enabled one, whose onAction then runs.</summary>
        public bool Press(string controlId)
        {
            if (!IsEnabled(controlId)) return false;
            var onAction = (string)Control(controlId).Attribute("onAction") ?? throw new InvalidOperationException("The control '" + controlId + "' has no action.");
            Callback(onAction, new RibbonControl(controlId));
            return true;
        }

        private XElement Control(string controlId)
            => _customUI.Descendants().FirstOrDefault(e => (string)e.Attribute("id") == controlId) ?? throw new ArgumentException("The ribbon has no control '" + controlId + "'.");

        private object Callback(string name, object argument)
        {
            var method = _addIn.GetType().GetMethod(name, BindingFlags.Public | BindingFlags.Instance) ?? throw new MissingMethodException(_addIn.GetType().FullName, name);
            try { return method.Invoke(_addIn, new[] { argument }); }
            catch (TargetInvocationException e) { throw e.InnerException; }
        }

        private sealed class RibbonControl : IRibbonControl
        {
            public RibbonControl(string id) { Id = id; }
            public string Id { get; }
            public object Context => null;
            public string Tag => "";
        }
    }
}
