using System;
using System.ComponentModel.Composition;
using Microsoft.Office.Tools;
using braraVio.ePost.Contracts;
using braraVio.ePost.Filing;
using System.Windows.Forms;

// ReSharper disable once InconsistentNaming
// ReSharper disable once CheckNamespace

namespace braraVio.Outlook.Connector
{
    [Export]
    public partial class FilingTaskPane : UserControl, IPartImportsSatisfiedNotification
    {
        private CustomTaskPane _outlookTaskPane;

        // Import properties
        [Import]
        public ArchivingControl ArchivingControl { get; set; }

        [Import]
        public MissingLicenceControl MissingLicenceControl { get; set; }

        [Import]
        public IDispatcherService DispatcherService { get; set; }

        void IPartImportsSatisfiedNotification.OnImportsSatisfied()
        {
            this.InitializeLayout();
        }

        internal void SetCostumTaskPane(CustomTaskPane pane)
        {
            _outlookTaskPane = pane;
        }

        internal CustomTaskPane GetCustomTaskPane()
        { return _outlookTaskPane; }

        internal void SetAddin(ThisAddIn thisAddIn)
        {
            _addin = thisAddIn;
        }

        internal bool IsPaneVisible
        {
            get
            {
                if (!_addin.IsPaneInActiveExplorer())
                    return false;
                return _outlookTaskPane != null && _outlookTaskPane.Visible;
            }
        }

        public int PaneWidth
        {
            get { return this._outlookTaskPane.Width; }
            set { this._outlookTaskPane.Width = value; }
        }

        public void ShowPane()
        {
            if (_addin.MovePaneToActiveExplorer())
                this.InitializeLayout();
            this._outlookTaskPane.Visible = true;
        }

        public void HidePane()
        {
            this._outlookTaskPane.Visible = false;
        }

        public IntPtr GetActiveExplorerHandle()
        {
            return _addin.GetActiveExplorerHandle();
        }

        public void InitializeLayout()
        {
            // We're trying an approach of placing just the ArchivingControl inside 
            // the TaskPane instead of using the TaskPaneConl. It appears to work better, 
            // and the TaskPaneCONL didn't ever look right.
            this.SuspendLayout();
            var archivingControl = ArchivingControl;
            archivingControl.Dock = DockStyle.Fill;
            archivingControl.Visible = true;
            this.Controls.Clear();
            this.Controls.Add(archivingControl);
            this.ResumeLayout();
        }

        public void NotifyLicenceMissing()
        {
            this.SuspendLayout();
            var archivingControl = MissingLicenceControl;
            archivingControl.Dock = DockStyle.Fill;
            archivingControl.Visible = true;
            this.Controls.Clear();
            this.Controls.Add(archivingControl);
            this.ResumeLayout();
        }
    }
}
