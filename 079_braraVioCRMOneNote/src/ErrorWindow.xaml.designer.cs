namespace braraVio.CRM.OneNote {
    
    
    /// <summary>
    /// ErrorWindow
    /// </summary>
    public partial class ErrorWindow : System.Windows.Window, System.Windows.Markup.IComponentConnector {
        
        
        #line 26 "..\..\..\..\OneNote\ErrorWindow.xaml"
        internal System.Windows.Controls.DockPanel dockPanel;
        
        #line default
        #line hidden
        
        
        #line 36 "..\..\..\..\OneNote\ErrorWindow.xaml"
        internal System.Windows.Controls.Button cmdOk;
        
        #line default
        #line hidden
        
        
        #line 57 "..\..\..\..\OneNote\ErrorWindow.xaml"
        internal System.Windows.Controls.Image imgLogo;
        
        #line default
        #line hidden
        
        
        #line 60 "..\..\..\..\OneNote\ErrorWindow.xaml"
        internal System.Windows.Controls.TextBlock textCaption;
        
        #line default
        #line hidden
        
        
        #line 65 "..\..\..\..\OneNote\ErrorWindow.xaml"
        internal System.Windows.Controls.TextBlock txtMessage;
        
        #line default
        #line hidden
        
        
        #line 82 "..\..\..\..\OneNote\ErrorWindow.xaml"
        internal System.Windows.Controls.Expander expMoreInfo;
        
        #line default
        #line hidden
        
        
        #line 83 "..\..\..\..\OneNote\ErrorWindow.xaml"
        internal System.Windows.Controls.TextBox txtMoreInfo;
        
        #line default
        #line hidden
        
        private bool _contentLoaded;

        /// <summary>
        /// InitializeComponent
        /// </summary>
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")]
        public void InitializeComponent() {
            if (_contentLoaded) {
                return;
            }
            _contentLoaded = true;
            System.Uri resourceLocater = new System.Uri("/braraVio.CRM.OneNote;component/errorwindow.xaml", System.UriKind.Relative);
            
            #line 1 "..\..\..\..\OneNote\ErrorWindow.xaml"
            System.Windows.Application.LoadComponent(this, resourceLocater);
            
            #line default
            #line hidden
        }
        
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")]
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
        void System.Windows.Markup.IComponentConnector.Connect(int connectionId, object target) {
            switch (connectionId)
            {
            case 1:
            this.dockPanel = ((System.Windows.Controls.DockPanel)(target));
            return;
            case 2:
            this.cmdOk = ((System.Windows.Controls.Button)(target));
            
            #line 36 "..\..\..\..\OneNote\ErrorWindow.xaml"
            this.cmdOk.Click += new System.Windows.RoutedEventHandler(this.cmdOk_Click);
            
            #line default
            #line hidden
            return;
            case 3:
            this.imgLogo = ((System.Windows.Controls.Image)(target));
            return;
            case 4:
            this.textCaption = ((System.Windows.Controls.TextBlock)(target));
            return;
            case 5:
            this.txtMessage = ((System.Windows.Controls.TextBlock)(target));
            return;
            case 6:
            this.expMoreInfo = ((System.Windows.Controls.Expander)(target));
            return;
            case 7:
            this.txtMoreInfo = ((System.Windows.Controls.TextBox)(target));
            return;
            }
            this._contentLoaded = true;
        }
    }
}
