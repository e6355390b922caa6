namespace braraVio.Outlook.Connector
{
    partial class RibbonTextModule : Microsoft.Office.Tools.Ribbon.RibbonBase
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        public RibbonTextModule()
            : base(Globals.Factory.GetRibbonFactory())
        {
            InitializeComponent();
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.orgTextModuleTab = this.Factory.CreateRibbonTab();
            this.TextModuleGroup = this.Factory.CreateRibbonGroup();
            this.InsertTextModuleButton = this.Factory.CreateRibbonButton();
            this.orgTextModuleTab.SuspendLayout();
            this.TextModuleGroup.SuspendLayout();
            this.SuspendLayout();
            // 
            // orgTextModuleTab
            // 
            this.orgTextModuleTab.Groups.Add(this.TextModuleGroup);
            this.orgTextModuleTab.Label = "braraVio";
            this.orgTextModuleTab.Name = "orgTextModuleTab";
            // 
            // TextModuleGroup
            // 
            this.TextModuleGroup.Items.Add(this.InsertTextModuleButton);
            this.TextModuleGroup.Label = "Textbausteine";
            this.TextModuleGroup.Name = "TextModuleGroup";
            // 
            // InsertTextModuleButton
            // 
            this.InsertTextModuleButton.Label = "Einfügen";
            this.InsertTextModuleButton.Name = "InsertTextModuleButton";
            // 
            // RibbonTextModule
            // 
            this.Name = "RibbonTextModule";
            this.RibbonType = "Microsoft.Outlook.Mail.Compose, Microsoft.Outlook.Mail.Read";
            this.Tabs.Add(this.orgTextModuleTab);
            this.Load += new Microsoft.Office.Tools.Ribbon.RibbonUIEventHandler(this.RibbonTextModule_Load);
            this.orgTextModuleTab.ResumeLayout(false);
            this.orgTextModuleTab.PerformLayout();
            this.TextModuleGroup.ResumeLayout(false);
            this.TextModuleGroup.PerformLayout();
            this.ResumeLayout(false);

        }
        #endregion

        internal Microsoft.Office.Tools.Ribbon.RibbonTab orgTextModuleTab;
        internal Microsoft.Office.Tools.Ribbon.RibbonGroup TextModuleGroup;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton InsertTextModuleButton;
    }
}
