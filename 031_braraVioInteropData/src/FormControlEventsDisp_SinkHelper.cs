/*
 * Receives FormControlEventsDisp events from COM and forwards each of its four callbacks to the
 * matching delegate field, skipping the call when that field is null. m_dwCookie holds the
 * connection cookie needed to Unadvise the helper.
 */
using System.Runtime.InteropServices;
namespace braraVio.Interop.Data
{
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class FormControlEventsDisp_SinkHelper : FormControlEventsDisp
    {
        public FormControlEventsDisp_DocTemplateSelectedEventHandler m_DocTemplateSelectedDelegate;
        public FormControlEventsDisp_DocTypeSelectedEventHandler m_DocTypeSelectedDelegate;
        public FormControlEventsDisp_DocSourceSelectedEventHandler m_DocSourceSelectedDelegate;
        public FormControlEventsDisp_ChangedEventHandler m_ChangedDelegate;
        public int m_dwCookie;
        /// <summary>
        /// Both arguments pass by reference, so the handler can replace the string or the flag the
        /// caller sees.
        /// </summary>
        public void DocTemplateSelected(ref string A_1, ref bool A_2)
        {
            if (m_DocTemplateSelectedDelegate != null)
            {
                m_DocTemplateSelectedDelegate(ref A_1, ref A_2);
                return;
            }
        }
        public void DocTypeSelected(ref string A_1, ref bool A_2)
        {
            if (m_DocTypeSelectedDelegate != null)
            {
                m_DocTypeSelectedDelegate(ref A_1, ref A_2);
                return;
            }
        }
        public void DocSourceSelected(ref string A_1, ref bool A_2)
        {
            if (m_DocSourceSelectedDelegate != null)
            {
                m_DocSourceSelectedDelegate(ref A_1, ref A_2);
                return;
            }
        }
        /// <summary>
        /// Parameterless, so nothing returns to the source.
        /// </summary>
        public void Changed()
        {
            if (m_ChangedDelegate != null)
            {
                m_ChangedDelegate();
                return;
            }
        }
        /// <summary>
        /// Internal constructor; all four delegates start null, so the callbacks do nothing until
        /// one is assigned.
        /// </summary>
        internal FormControlEventsDisp_SinkHelper()
        {
            m_dwCookie = 0;
            m_DocTemplateSelectedDelegate = null;
            m_DocTypeSelectedDelegate = null;
            m_DocSourceSelectedDelegate = null;
            m_ChangedDelegate = null;
            return;
        }
    }
}
