/*
 * Supplies the ribbon Load handler that InitializeComponent attaches; its body is empty.
 */
using Microsoft.Office.Tools.Ribbon;

namespace braraVio.Outlook.Connector
{
  
    public partial class RibbonTextModule
    {
        private void RibbonTextModule_Load(object sender, RibbonUIEventArgs e)
        {

        }

    }
}
