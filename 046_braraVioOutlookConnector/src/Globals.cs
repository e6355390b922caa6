namespace braraVio.Outlook.Connector
{
    /// <summary>
    /// The add-in's globals, as the VSTO designer generates them: the running add-in and the
    /// runtime's factory, set as the host creates and initialises ThisAddIn.
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "18.0.0.0")]
    internal sealed partial class Globals
    {
        private Globals()
        {
        }

        internal static ThisAddIn ThisAddIn { get; set; }

        internal static Microsoft.Office.Tools.Outlook.Factory Factory { get; set; }
    }
}
