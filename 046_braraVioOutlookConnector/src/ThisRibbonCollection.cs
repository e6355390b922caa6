/*
 * Gives typed access to the text-module ribbon, either across the add-in or scoped to one Outlook
 * inspector or explorer window.
 */
namespace braraVio.Outlook.Connector {
    using Microsoft.Office.Interop.Outlook;
    using Microsoft.Office.Tools.Ribbon;
    
    
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "16.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    internal sealed class ThisRibbonCollection : RibbonCollectionBase {
        
        /// <summary>
        /// Looks the ribbon up by its type in the base collection rather than keeping its own
        /// field.
        /// </summary>
        internal RibbonTextModule RibbonTextModule {
            get {
                return this.GetRibbon<RibbonTextModule>();
            }
        }
        
        internal ThisRibbonCollection(RibbonFactory factory)
            : base(factory) {
        }
        
        /// <summary>
        /// Indexing by an inspector returns a collection whose ribbons belong to that window; the
        /// explorer indexer below does the same for explorers.
        /// </summary>
        internal ThisRibbonCollection this[global::Microsoft.Office.Interop.Outlook.Inspector inspector] {
            get {
                return this.GetRibbonContextCollection<ThisRibbonCollection>(inspector);
            }
        }
        
        internal ThisRibbonCollection this[global::Microsoft.Office.Interop.Outlook.Explorer explorer] {
            get {
                return this.GetRibbonContextCollection<ThisRibbonCollection>(explorer);
            }
        }
    }
}
