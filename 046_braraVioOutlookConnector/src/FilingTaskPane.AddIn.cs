namespace braraVio.Outlook.Connector
{
    public partial class FilingTaskPane
    {
        /// <summary>The add-in whose explorer holds the pane (SetAddin).</summary>
        private ThisAddIn _addin;
    }
}
