using Microsoft.Office.Core;
using Microsoft.Office.Interop.Outlook;
using Microsoft.Office.Tools.Ribbon;
using braraVio.Outlook.Connector.Properties;
using braraVio.Outlook.Synchronisation.API.Extensions.Office;
using System.Windows.Forms;
using Microsoft.Extensions.Logging;
using braraVio.Outlook.Synchronisation.API.Exceptions;
using braraVio.Outlook.Synchronisation.API.Interfaces.AddIn;
using braraVio.Outlook.Synchronisation.API.Interfaces.Composition.DI;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.UI;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Controls;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Navigation;
using braraVio.Outlook.Synchronisation.API.Structs;
using braraVio.Outlook.Synchronisation.Common.Extensions;
using braraVio.Outlook.Synchronisation.API.Extensions.Logging;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;

namespace braraVio.Outlook.Connector
{
    public partial class RibbonTextModule
    {
        private void RibbonTextModule_Load(object sender, RibbonUIEventArgs e)
        {

        }
    }

    [System.Diagnostics.DebuggerNonUserCode]
    [System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "18.0.0.0")]
    internal sealed class ThisRibbonCollection : Microsoft.Office.Tools.Ribbon.RibbonCollectionBase
    {
        internal RibbonTextModule RibbonTextModule
        {
            get { return GetRibbon<RibbonTextModule>(); }
        }

        internal ThisRibbonCollection(RibbonFactory factory) : base(factory)
        {
        }

        internal ThisRibbonCollection this[Inspector inspector]
        {
            get { return GetRibbonContextCollection<ThisRibbonCollection>(inspector); }
        }

        internal ThisRibbonCollection this[Explorer explorer]
        {
            get { return GetRibbonContextCollection<ThisRibbonCollection>(explorer); }
        }
    }
}
