/*
 * Declares a ribbon with one "braraVio" tab holding a "Textbausteine" group and an "Einfügen"
 * button, shown on Outlook mail compose and read windows.
 */
using System.ComponentModel;
using Microsoft.Office.Tools.Ribbon;

namespace braraVio.Outlook.Connector
{
    public partial class RibbonTextModule : RibbonBase
    {
        private IContainer components = null;

        internal RibbonTab    orgTextModuleTab;
        internal RibbonGroup  TextModuleGroup;
        internal RibbonButton InsertTextModuleButton;

        private void RibbonTextModule_Load(object sender, RibbonUIEventArgs e) { }

        public RibbonTextModule() : base(Globals.Factory.GetRibbonFactory()) =>
            InitializeComponent();

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null) components.Dispose();

            base.Dispose(disposing);
        }

        /// <summary>
        /// Layout stays suspended while the tab, group and button are wired together, then is
        /// resumed.
        /// </summary>
        private void InitializeComponent()
        {
            this.orgTextModuleTab       = this.Factory.CreateRibbonTab();
            this.TextModuleGroup        = this.Factory.CreateRibbonGroup();
            this.InsertTextModuleButton = this.Factory.CreateRibbonButton();

            this.orgTextModuleTab.SuspendLayout();
            this.TextModuleGroup.SuspendLayout();
            this.SuspendLayout();

            this.orgTextModuleTab.Groups.Add(this.TextModuleGroup);
            this.orgTextModuleTab.Label = "braraVio";
            this.orgTextModuleTab.Name  = "orgTextModuleTab";

            this.TextModuleGroup.Items.Add(this.InsertTextModuleButton);
            this.TextModuleGroup.Label = "Textbausteine";
            this.TextModuleGroup.Name  = "TextModuleGroup";

            this.InsertTextModuleButton.Label = "Einfügen";
            this.InsertTextModuleButton.Name  = "InsertTextModuleButton";

            this.Name       = "RibbonTextModule";
            this.RibbonType = "Microsoft.Outlook.Mail.Compose, Microsoft.Outlook.Mail.Read";
            this.Tabs.Add(this.orgTextModuleTab);
            this.Load += new RibbonUIEventHandler(this.RibbonTextModule_Load);

            this.orgTextModuleTab.ResumeLayout(false);
            this.orgTextModuleTab.PerformLayout();
            this.TextModuleGroup.ResumeLayout(false);
            this.TextModuleGroup.PerformLayout();
            this.ResumeLayout(false);
        }
    }
}
