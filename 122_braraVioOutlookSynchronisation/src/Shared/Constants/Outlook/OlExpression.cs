/// <summary>
/// A constant class contaning expressions for the outlook basic events.
/// </summary>
// ReSharper disable InconsistentNaming
namespace braraVio.Outlook.Synchronisation.Shared.Constants.Outlook
{
    /// <summary>
    /// Outlook-specific constants for basic events such <see cref="Microsoft.Office.Interop.Outlook.NameSpace"/>,
    /// <see cref="Microsoft.Office.Interop.Outlook.MAPIFolder"/>, <see cref="Microsoft.Office.Interop.Outlook.Items"/>,
    /// <see cref="Microsoft.Office.Interop.Outlook.AppointmentItem"/>, <see cref="Microsoft.Office.Interop.Outlook.RenderingOptions"/>.
    /// </summary>
    public class OlExpression
    {
        /// <summary>
        /// Start &amp; End time filter for <see cref="Microsoft.Office.Interop.Outlook.AppointmentItem"/>.
        /// </summary>
        public const string TableStartEndFilter = "[Start] >= '{0}' AND [End] <= '{1}'";
    }
}
