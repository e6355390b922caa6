// Stand-in for the VSTO runtime's Microsoft.Office.Tools.CustomTaskPaneCollection: the task panes
// that an add-in added to the host's windows (Add puts a control into a window's side pane).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;

namespace Microsoft.Office.Tools
{
    public sealed class CustomTaskPaneCollection : IEnumerable<CustomTaskPane>, IDisposable
    {
        private readonly List<CustomTaskPane> _panes = new List<CustomTaskPane>();

        public int Count => _panes.Count;

        public CustomTaskPane this[int index] => _panes[index];

        /// <summary>Adds a pane with the control to the window; the pane starts hidden, as in Office.</summary>
        public CustomTaskPane Add(UserControl control, string title, object window)
        {
            var pane = new TaskPane(control, title, window);
            _panes.Add(pane);
            return pane;
        }

        public bool Remove(CustomTaskPane customTaskPane) => _panes.Remove(customTaskPane);

        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }

        public void Dispose() => _panes.Clear();

        public IEnumerator<CustomTaskPane> GetEnumerator() => _panes.GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();

        private sealed class TaskPane : CustomTaskPane
        {
            public TaskPane(UserControl control, string title, object window)
            {
                Control = control;
                Title = title;
                Window = window;
                Width = control.Width;
                // Office puts the control into the pane's window when the pane is added, hidden or not:
                // its handle (and its children's) exist from then on, on the thread that added it.
                control.CreateControl();
            }

            public bool Visible { get; set; }
            public int Width { get; set; }
            public string Title { get; }
            public UserControl Control { get; }
            public object Window { get; }
        }
    }
}
