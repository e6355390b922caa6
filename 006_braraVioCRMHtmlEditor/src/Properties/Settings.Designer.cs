using System.Configuration;



namespace braraVio.CRM.HtmlEditor.Properties {

    

    

    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]

    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.3.0.0")]

    public sealed partial class Settings : ApplicationSettingsBase {

        

        private static Settings defaultInstance = ((Settings)(Synchronized(new Settings())));

        

        public static Settings Default {

            get {

                return defaultInstance;

            }

        }

        

        [global::System.Configuration.ApplicationScopedSettingAttribute()]

        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]

        [global::System.Configuration.DefaultSettingValueAttribute("Verdana")]



        public string DefaultFontFamily {

            get {

                return ((string)(this["DefaultFontFamily"]));

            }

        }

        

        [global::System.Configuration.ApplicationScopedSettingAttribute()]

        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]

        [global::System.Configuration.DefaultSettingValueAttribute("10")]



        public string DefaultFontSizeInPt {

            get {

                return ((string)(this["DefaultFontSizeInPt"]));

            }

        }

    }

}
