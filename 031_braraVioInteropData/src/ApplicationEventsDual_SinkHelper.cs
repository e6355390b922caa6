/*
 * Receives events from the COM source as an ApplicationEventsDual implementation and forwards each
 * callback to its matching delegate field. A callback whose delegate is null returns without doing
 * anything, so a helper with one field set ignores the other ten events. The event provider
 * creates one helper per subscribed handler, sets a single field and stores the Advise cookie in
 * m_dwCookie for a later Unadvise.
 */
using System.Runtime.InteropServices;
namespace braraVio.Interop.Data
{
    /// <summary>
    /// FHidden hides the type in the type library. ClassInterfaceType.None generates no class
    /// interface, so COM sees the helper only through the interface it implements.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class ApplicationEventsDual_SinkHelper : ApplicationEventsDual
    {
        /// <summary>
        /// One delegate field per event method; any may be set, and the provider sets exactly one
        /// per helper it creates.
        /// </summary>
        public ApplicationEventsDual_TimerEventHandler m_TimerDelegate;
        public ApplicationEventsDual_CommandAvailableEventHandler m_CommandAvailableDelegate;
        public ApplicationEventsDual_CommandEventHandler m_CommandDelegate;
        public ApplicationEventsDual_DocTemplateSelectedEventHandler m_DocTemplateSelectedDelegate;
        public ApplicationEventsDual_DocTypeSelectedEventHandler m_DocTypeSelectedDelegate;
        public ApplicationEventsDual_DocSourceSelectedEventHandler m_DocSourceSelectedDelegate;
        public ApplicationEventsDual_ActiveWorkspaceGroupChangedEventHandler m_ActiveWorkspaceGroupChangedDelegate;
        public ApplicationEventsDual_ActiveWorkspaceChangedEventHandler m_ActiveWorkspaceChangedDelegate;
        public ApplicationEventsDual_ActiveTableLayoutChangedEventHandler m_ActiveTableLayoutChangedDelegate;
        public ApplicationEventsDual_MessageConfirmedEventHandler m_MessageConfirmedDelegate;
        public ApplicationEventsDual_CommandAvailableExEventHandler m_CommandAvailableExDelegate;
        /// <summary>
        /// Connection cookie from Advise, written by the provider after registration and read on
        /// removal; it is 0 until then.
        /// </summary>
        public int m_dwCookie;
        public void Timer()
        {
            if (m_TimerDelegate != null)
            {
                m_TimerDelegate();
                return;
            }
        }
        /// <summary>
        /// A_2 is passed by reference, so a handler's change to it reaches the COM caller.
        /// </summary>
        public void CommandAvailable(OrgDataCommandEnum A_1, ref bool A_2)
        {
            if (m_CommandAvailableDelegate != null)
            {
                m_CommandAvailableDelegate(A_1, ref A_2);
                return;
            }
        }
        /// <summary>
        /// The flag is handed over as out: the handler never sees the caller's incoming value, and
        /// whatever it assigns flows back through A_2.
        /// </summary>
        public void Command(OrgDataCommandEnum A_1, ref bool A_2)
        {
            if (m_CommandDelegate != null)
            {
                m_CommandDelegate(A_1, out A_2);
                return;
            }
        }
        /// <summary>
        /// The string and flag travel by reference in both directions, so the handler can replace
        /// either for the caller.
        /// </summary>
        public void DocTemplateSelected(FormControl A_1, ref string A_2, ref bool A_3)
        {
            if (m_DocTemplateSelectedDelegate != null)
            {
                m_DocTemplateSelectedDelegate(A_1, ref A_2, ref A_3);
                return;
            }
        }
        public void DocTypeSelected(FormControl A_1, ref string A_2, ref bool A_3)
        {
            if (m_DocTypeSelectedDelegate != null)
            {
                m_DocTypeSelectedDelegate(A_1, ref A_2, ref A_3);
                return;
            }
        }
        public void DocSourceSelected(FormControl A_1, ref string A_2, ref bool A_3)
        {
            if (m_DocSourceSelectedDelegate != null)
            {
                m_DocSourceSelectedDelegate(A_1, ref A_2, ref A_3);
                return;
            }
        }
        public void ActiveWorkspaceGroupChanged()
        {
            if (m_ActiveWorkspaceGroupChangedDelegate != null)
            {
                m_ActiveWorkspaceGroupChangedDelegate();
                return;
            }
        }
        public void ActiveWorkspaceChanged()
        {
            if (m_ActiveWorkspaceChangedDelegate != null)
            {
                m_ActiveWorkspaceChangedDelegate();
                return;
            }
        }
        public void ActiveTableLayoutChanged()
        {
            if (m_ActiveTableLayoutChangedDelegate != null)
            {
                m_ActiveTableLayoutChangedDelegate();
                return;
            }
        }
        /// <summary>
        /// Both arguments go by value, so nothing returns to the source.
        /// </summary>
        public void MessageConfirmed(int A_1, OrgDataShowMessageEnum A_2)
        {
            if (m_MessageConfirmedDelegate != null)
            {
                m_MessageConfirmedDelegate(A_1, A_2);
                return;
            }
        }
        /// <summary>
        /// A_2 flows both ways; A_3 is only written by the handler, through the out argument.
        /// </summary>
        public void CommandAvailableEx(OrgDataCommandEnum A_1, ref bool A_2, ref bool A_3)
        {
            if (m_CommandAvailableExDelegate != null)
            {
                m_CommandAvailableExDelegate(A_1, ref A_2, out A_3);
                return;
            }
        }
        /// <summary>
        /// Internal, so only this assembly creates helpers. Every delegate starts null, which makes
        /// each callback a no-op until a field is assigned.
        /// </summary>
        internal ApplicationEventsDual_SinkHelper()
        {
            m_dwCookie = 0;
            m_TimerDelegate = null;
            m_CommandAvailableDelegate = null;
            m_CommandDelegate = null;
            m_DocTemplateSelectedDelegate = null;
            m_DocTypeSelectedDelegate = null;
            m_DocSourceSelectedDelegate = null;
            m_ActiveWorkspaceGroupChangedDelegate = null;
            m_ActiveWorkspaceChangedDelegate = null;
            m_ActiveTableLayoutChangedDelegate = null;
            m_MessageConfirmedDelegate = null;
            m_CommandAvailableExDelegate = null;
            return;
        }
    }
}
