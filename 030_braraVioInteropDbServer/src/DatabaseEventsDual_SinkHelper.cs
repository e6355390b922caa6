/*
 * Receives the server's event calls for the DatabaseEventsDual interface and forwards each one to
 * the delegate stored for it. Each method copies its delegate field to a local and calls it only
 * if it is non-null. ref bool parameters are passed to the handler as out, so whatever the handler
 * assigns goes back to the caller. The event provider normally sets just one delegate per helper
 * and then stores the cookie from its Advise.
 */
using System;
using System.Runtime.InteropServices;

namespace braraVio.Interop.DbServer
{
    /// <summary>
    /// ClassInterfaceType.None generates no class interface, so COM reaches the helper only through
    /// the interfaces it implements; FHidden marks the type hidden in the type library.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FHidden)]
    public sealed class DatabaseEventsDual_SinkHelper : DatabaseEventsDual
    {
        /// <summary>
        /// Set by the provider's add_Shutdown and compared in remove_Shutdown; the same holds for
        /// each delegate field below and its own event.
        /// </summary>
        public DatabaseEventsDual_ShutdownEventHandler m_ShutdownDelegate;

        public DatabaseEventsDual_DocumentCreatedEventHandler m_DocumentCreatedDelegate;

        public DatabaseEventsDual_DocumentOpenEventHandler m_DocumentOpenDelegate;

        public DatabaseEventsDual_DocumentClosedEventHandler m_DocumentClosedDelegate;

        public DatabaseEventsDual_DocumentVerbEventHandler m_DocumentVerbDelegate;

        public DatabaseEventsDual_ProgressEventHandler m_ProgressDelegate;

        public DatabaseEventsDual_ShutdownWarningEventHandler m_ShutdownWarningDelegate;

        public DatabaseEventsDual_AbortingEventHandler m_AbortingDelegate;

        public DatabaseEventsDual_ErrorEventHandler m_ErrorDelegate;

        public DatabaseEventsDual_SqlStructureConsistencyEventHandler m_SqlStructureConsistencyDelegate;

        public DatabaseEventsDual_ShutdownExEventHandler m_ShutdownExDelegate;

        public DatabaseEventsDual_Progress2EventHandler m_Progress2Delegate;

        /// <summary>
        /// Holds the cookie returned by Advise for this helper, which the provider passes to
        /// Unadvise on removal; it is zero until then.
        /// </summary>
        public int m_dwCookie;

        public void Shutdown()
        {
            // The field is read once into a local, so a concurrent change to it cannot take effect
            // between the null check and the call.
            DatabaseEventsDual_ShutdownEventHandler handler = this.m_ShutdownDelegate;
            if (handler != null)
            {
                handler();
            }
        }

        public void DocumentCreated([MarshalAs(UnmanagedType.Interface), In] Document A_1)
        {
            DatabaseEventsDual_DocumentCreatedEventHandler handler = this.m_DocumentCreatedDelegate;
            if (handler != null)
            {
                handler(A_1);
            }
        }

        public void DocumentOpen([MarshalAs(UnmanagedType.Interface), In] Document A_1)
        {
            DatabaseEventsDual_DocumentOpenEventHandler handler = this.m_DocumentOpenDelegate;
            if (handler != null)
            {
                handler(A_1);
            }
        }

        public void DocumentClosed([MarshalAs(UnmanagedType.Interface), In] Document A_1)
        {
            DatabaseEventsDual_DocumentClosedEventHandler handler = this.m_DocumentClosedDelegate;
            if (handler != null)
            {
                handler(A_1);
            }
        }

        public void DocumentVerb([MarshalAs(UnmanagedType.Interface), In] Document A_1, OrgDbStdVerbsEnum A_2)
        {
            DatabaseEventsDual_DocumentVerbEventHandler handler = this.m_DocumentVerbDelegate;
            if (handler != null)
            {
                handler(A_1, A_2);
            }
        }

        /// <summary>
        /// A_5 is passed on as out, so the handler does not see the incoming value and must set
        /// one. With no handler, the caller's value is returned unchanged.
        /// </summary>
        public void Progress(OrgDbProgressEnum A_1, [In] double A_2, [In] DateTime A_3, [MarshalAs(UnmanagedType.Struct), In] object A_4, [In, Out] ref bool A_5)
        {
            DatabaseEventsDual_ProgressEventHandler handler = this.m_ProgressDelegate;
            if (handler != null)
            {
                handler(A_1, A_2, A_3, A_4, out A_5);
            }
        }

        public void ShutdownWarning([In] DateTime A_1)
        {
            DatabaseEventsDual_ShutdownWarningEventHandler handler = this.m_ShutdownWarningDelegate;
            if (handler != null)
            {
                handler(A_1);
            }
        }

        /// <summary>
        /// A_3 follows the same rule as Progress: the handler must assign it, and without a handler
        /// it is left as the server sent it.
        /// </summary>
        public void Aborting([In] int A_1, [In] int A_2, [In, Out] ref bool A_3)
        {
            DatabaseEventsDual_AbortingEventHandler handler = this.m_AbortingDelegate;
            if (handler != null)
            {
                handler(A_1, A_2, out A_3);
            }
        }

        public void Error()
        {
            DatabaseEventsDual_ErrorEventHandler handler = this.m_ErrorDelegate;
            if (handler != null)
            {
                handler();
            }
        }

        public void SqlStructureConsistency()
        {
            DatabaseEventsDual_SqlStructureConsistencyEventHandler handler = this.m_SqlStructureConsistencyDelegate;
            if (handler != null)
            {
                handler();
            }
        }

        public void ShutdownEx([In] int A_1)
        {
            DatabaseEventsDual_ShutdownExEventHandler handler = this.m_ShutdownExDelegate;
            if (handler != null)
            {
                handler(A_1);
            }
        }

        /// <summary>
        /// Works like Progress, with an extra BStr argument marshalled as a .NET string; A_6 is
        /// handed to the handler as out.
        /// </summary>
        public void Progress2(OrgDbProgressEnum A_1, [MarshalAs(UnmanagedType.BStr), In] string A_2, [In] double A_3, [In] DateTime A_4, [MarshalAs(UnmanagedType.Struct), In] object A_5, [In, Out] ref bool A_6)
        {
            DatabaseEventsDual_Progress2EventHandler handler = this.m_Progress2Delegate;
            if (handler != null)
            {
                handler(A_1, A_2, A_3, A_4, A_5, out A_6);
            }
        }

        /// <summary>
        /// The constructor is internal, so only code in this assembly, such as the event provider,
        /// creates helpers. All fields start empty and are filled after Advise.
        /// </summary>
        internal DatabaseEventsDual_SinkHelper()
        {
            this.m_dwCookie = 0;
            this.m_ShutdownDelegate = null;
            this.m_DocumentCreatedDelegate = null;
            this.m_DocumentOpenDelegate = null;
            this.m_DocumentClosedDelegate = null;
            this.m_DocumentVerbDelegate = null;
            this.m_ProgressDelegate = null;
            this.m_ShutdownWarningDelegate = null;
            this.m_AbortingDelegate = null;
            this.m_ErrorDelegate = null;
            this.m_SqlStructureConsistencyDelegate = null;
            this.m_ShutdownExDelegate = null;
            this.m_Progress2Delegate = null;
        }
    }
}
