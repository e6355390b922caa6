/*
 * Holds the ribbon's Load handler, which runs on load and does nothing.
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
