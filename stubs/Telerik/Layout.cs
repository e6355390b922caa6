// Stand-in for Telerik RadControls' layout, AJAX, script and upload pieces (Telerik.Web.UI RadSplitter,
// RadPane, RadSplitBar, RadDock, RadDockZone, RadDockLayout, RadAjaxPanel, RadAjaxLoadingPanel,
// RadAjaxManager, RadScriptManager, RadStyleSheetManager, RadSkinManager, RadScriptBlock,
// RadProgressManager, RadProgressArea, RadProgressContext, UploadedFile): plain containers and
// managers. There is no AJAX here: what the managers would update by AJAX is posted back whole; the
// loading panels are never shown; no skin or style sheet is embedded.
using System;
using System.IO;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Telerik.Web.UI
{
    [ParseChildren(false)]
    [PersistChildren(true)]
    public class RadSplitter : WebControl
    {
        public RadSplitter() : base(HtmlTextWriterTag.Div) { }

        public Orientation Orientation { get; set; }
    }

    [ParseChildren(false)]
    [PersistChildren(true)]
    public class RadPane : WebControl
    {
        public RadPane() : base(HtmlTextWriterTag.Div) { }
    }

    [ParseChildren(false)]
    [PersistChildren(true)]
    public class RadSplitBar : WebControl
    {
        public RadSplitBar() : base(HtmlTextWriterTag.Div) { }
    }

    public class RadDock : WebControl
    {
        public RadDock() : base(HtmlTextWriterTag.Div) { }

        public string Title { get; set; }

        [PersistenceMode(PersistenceMode.InnerProperty)]
        [TemplateContainer(typeof(RadDock))]
        public ITemplate ContentTemplate
        {
            // The getter gives null even after a template is set, unlike Telerik's RadDock, which
            // returns the template it was given; the setter only instantiates the template into
            // the dock's own controls at once.
            get => null;
            set => value?.InstantiateIn(this);
        }
    }

    [ParseChildren(false)]
    [PersistChildren(true)]
    public class RadDockZone : WebControl
    {
        public RadDockZone() : base(HtmlTextWriterTag.Div) { }
    }

    [ParseChildren(false)]
    [PersistChildren(true)]
    public class RadDockLayout : WebControl
    {
        public RadDockLayout() : base(HtmlTextWriterTag.Div) { }
    }

    public class RadAjaxPanel : Panel
    {
        public string LoadingPanelID { get; set; }
    }

    public class RadAjaxLoadingPanel : Panel
    {
        public string Skin { get; set; }

        /// <summary>
        /// The empty Render writes no markup at all, not even the panel's child controls, whereas
        /// Telerik's loading panel renders its content hidden and shows it while an AJAX request
        /// runs.
        /// </summary>
        protected override void Render(HtmlTextWriter writer) { }
    }

    public class AjaxSettingCreatedEventArgs : EventArgs
    {
        public AjaxSettingCreatedEventArgs(Control initiator, Control updatePanel)
        {
            Initiator = initiator;
            UpdatePanel = updatePanel;
        }

        public Control Initiator { get; }

        public Control UpdatePanel { get; }
    }

    public class RadAjaxManager : Control
    {
        /// <summary>Raised for each AJAX setting as it is created; this stand-in makes none.</summary>
        public event EventHandler<AjaxSettingCreatedEventArgs> AjaxSettingCreated;
    }

    public class RadScriptManager : ScriptManager
    {
    }

    public class RadStyleSheetManager : Control
    {
    }

    public class RadSkinManager : Control
    {
        public string Skin { get; set; }
    }

    public class RadScriptBlock : Control
    {
    }

    public class RadProgressManager : Control
    {
    }

    [ParseChildren(false)]
    [PersistChildren(true)]
    public class RadProgressArea : WebControl
    {
        public RadProgressArea() : base(HtmlTextWriterTag.Div) { }

        public Upload.ProgressIndicators ProgressIndicators { get; set; } = Upload.ProgressIndicators.All;
    }

    /// <summary>The progress of the running request; nothing polls it here.</summary>
    public class RadProgressContext
    {
        public static RadProgressContext Current => (RadProgressContext)(HttpContext.Current.Items[typeof(RadProgressContext)] ?? (HttpContext.Current.Items[typeof(RadProgressContext)] = new RadProgressContext()));

        public object PrimaryTotal { get; set; }
        public object PrimaryValue { get; set; }
        public object PrimaryPercent { get; set; }
        public object SecondaryTotal { get; set; }
        public object SecondaryValue { get; set; }
        public object SecondaryPercent { get; set; }
        public string CurrentOperationText { get; set; }
    }

    public class UploadedFile
    {
        private readonly HttpPostedFile _file;

        private UploadedFile(HttpPostedFile file) { _file = file; }

        public static UploadedFile FromHttpPostedFile(HttpPostedFile file) => new UploadedFile(file);

        public string ContentType => _file.ContentType;

        public string GetName() => Path.GetFileName(_file.FileName);

        public void SaveAs(string fileName, bool overwrite)
        {
            if (!overwrite && File.Exists(fileName)) throw new IOException(fileName + " exists.");
            _file.SaveAs(fileName);
        }
    }
}

namespace Telerik.Web.UI.Upload
{
    [Flags]
    public enum ProgressIndicators
    {
        None = 0,
        FilesCountBar = 1,
        FilesCount = 2,
        FilesCountPercent = 4,
        SelectedFilesCount = 8,
        All = 15
    }
}
