/*
 * Receives calls on the COM dual event interface and forwards each to the one delegate that the
 * event provider stored on it. It also holds the cookie that the provider needs for Unadvise.
 */
using System.Runtime.InteropServices;

namespace braraVio.Interop.Data
{
    /// <summary>
    /// Hidden in the type library and given no class interface, so COM reaches it only through
    /// FormControlEventsDual.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class FormControlEventsDual_SinkHelper : FormControlEventsDual
	{
        public FormControlEventsDual_DocTemplateSelectedEventHandler m_DocTemplateSelectedDelegate;
        public FormControlEventsDual_DocTypeSelectedEventHandler m_DocTypeSelectedDelegate;
        public FormControlEventsDual_DocSourceSelectedEventHandler m_DocSourceSelectedDelegate;
        public FormControlEventsDual_ChangedEventHandler m_ChangedDelegate;
        public int m_dwCookie;

        /// <summary>
        /// Arguments pass by ref, so values a handler writes flow back to the COM caller.
        /// </summary>
        public void DocTemplateSelected(ref string A_1, ref bool A_2)
        {
            // Each sink holds a delegate for only one event, and a call may arrive before that
            // delegate is assigned. In both cases the null check makes the call a no-op.
            if (m_DocTemplateSelectedDelegate != null)
                m_DocTemplateSelectedDelegate(ref A_1, ref A_2);

        }
		
		public void DocTypeSelected(ref string A_1, ref bool A_2)
        {
            if (m_DocTypeSelectedDelegate != null)
                m_DocTypeSelectedDelegate(ref A_1, ref A_2);

        }
		
		public void DocSourceSelected(ref string A_1, ref bool A_2)
        {
            if (m_DocSourceSelectedDelegate != null)
                m_DocSourceSelectedDelegate(ref A_1, ref A_2);

        }
		
		public void Changed()
        {
            if (m_ChangedDelegate != null)
                m_ChangedDelegate();

        }
		/// <summary>
		/// Internal, so only code in this assembly, such as the provider, creates sinks.
		/// </summary>
		internal FormControlEventsDual_SinkHelper()
        {
            m_dwCookie = 0;
            m_DocTemplateSelectedDelegate = null;
            m_DocTypeSelectedDelegate = null;
            m_DocSourceSelectedDelegate = null;
            m_ChangedDelegate = null;
        }
	}
}
