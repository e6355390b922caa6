/*
 * Receives parser event calls and forwards each to its delegate, skipping the call when that
 * delegate is null. ClientText passes A_2 to the handler as out, so the handler's string replaces
 * the caller's. m_dwCookie holds the connection cookie used for unsubscribing.
 */
using System.Runtime.InteropServices;

namespace braraVio.Interop.DbServer
{
    [ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FHidden)]
    public sealed class ParserEventsDisp_SinkHelper : ParserEventsDisp
    {
        public ParserEventsDisp_MsgBoxEventHandler m_MsgBoxDelegate;

        public ParserEventsDisp_ClientTextEventHandler m_ClientTextDelegate;

        public int m_dwCookie;

        public void MsgBox([MarshalAs(UnmanagedType.Struct), In] object A_1)
        {
            ParserEventsDisp_MsgBoxEventHandler handler = this.m_MsgBoxDelegate;
            if (handler != null)
            {
                handler(A_1);
            }
        }

        public void ClientText([MarshalAs(UnmanagedType.BStr), In] string A_1, [MarshalAs(UnmanagedType.BStr), In, Out] ref string A_2)
        {
            ParserEventsDisp_ClientTextEventHandler handler = this.m_ClientTextDelegate;
            if (handler != null)
            {
                handler(A_1, out A_2);
            }
        }

        internal ParserEventsDisp_SinkHelper()
        {
            this.m_dwCookie = 0;
            this.m_MsgBoxDelegate = null;
            this.m_ClientTextDelegate = null;
        }
    }
}
