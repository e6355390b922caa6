/*
 * Routes each event of the __TAPI interface to an optional delegate kept in a matching public
 * field, so managed code receives the events by filling those fields. Every event method follows
 * one pattern: if its field holds a delegate, the method passes its arguments through unchanged
 * and returns; if not, it returns and the event is dropped. No state is shared between methods
 * apart from these fields. The internal constructor leaves every delegate null and the cookie at
 * zero, so a new instance ignores all events until code in the same assembly attaches handlers.
 */
namespace SolsaNor
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// With ClassInterfaceType.None no class interface is generated, so COM clients reach this
    /// object only through the interfaces it implements, here __TAPI; FHidden marks the type as
    /// hidden in type library browsers. The class is sealed, so the dispatch pattern cannot be
    /// changed by a subclass.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FHidden)]
    public sealed class __TAPI_SinkHelper : __TAPI
    {
        /// <summary>
        /// Each delegate field pairs with the event method of the same stem, for example
        /// m_CallAddedDelegate with CallAdded. The fields are public, so plain assignment replaces
        /// any earlier handler, while += combines handlers into one multicast delegate.
        /// </summary>
        public __TAPI_CallAddedEventHandler m_CallAddedDelegate;

        public __TAPI_CallRemovedEventHandler m_CallRemovedDelegate;

        public __TAPI_DebugLogEventHandler m_DebugLogDelegate;

        public __TAPI_ErrorReturnEventHandler m_ErrorReturnDelegate;

        public __TAPI_LineAddedEventHandler m_LineAddedDelegate;

        public __TAPI_LineClosedEventHandler m_LineClosedDelegate;

        public __TAPI_LineOpenedEventHandler m_LineOpenedDelegate;

        public __TAPI_LineRemovedEventHandler m_LineRemovedDelegate;

        public __TAPI_LineAddressStateEventHandler m_LineAddressStateDelegate;

        public __TAPI_LineAgentSpecificEventHandler m_LineAgentSpecificDelegate;

        public __TAPI_LineAgentStatusEventHandler m_LineAgentStatusDelegate;

        public __TAPI_LineAppNewCallEventHandler m_LineAppNewCallDelegate;

        public __TAPI_LineCallInfoEventHandler m_LineCallInfoDelegate;

        public __TAPI_LineCallStateEventHandler m_LineCallStateDelegate;

        public __TAPI_FastSendCallStateEventHandler m_FastSendCallStateDelegate;

        public __TAPI_LineGatherDigitsEventHandler m_LineGatherDigitsDelegate;

        public __TAPI_LineGenerateEventHandler m_LineGenerateDelegate;

        public __TAPI_LineLineDevStateEventHandler m_LineLineDevStateDelegate;

        public __TAPI_LineMonitorDigitsEventHandler m_LineMonitorDigitsDelegate;

        public __TAPI_LineMonitorMediaEventHandler m_LineMonitorMediaDelegate;

        public __TAPI_LineMonitorToneEventHandler m_LineMonitorToneDelegate;

        public __TAPI_LineDevSpecificEventHandler m_LineDevSpecificDelegate;

        public __TAPI_RequestDropCallEventHandler m_RequestDropCallDelegate;

        public __TAPI_RequestMakeCallEventHandler m_RequestMakeCallDelegate;

        public __TAPI_RequestMediaCallEventHandler m_RequestMediaCallDelegate;

        public __TAPI_TAPICallBackEventHandler m_TAPICallBackDelegate;

        public __TAPI_TAPICallBackTextEventHandler m_TAPICallBackTextDelegate;

        /// <summary>
        /// Starts at zero; inside this class the constructor is the only code that touches it.
        /// </summary>
        public int m_dwCookie;

        /// <summary>
        /// The null check keeps an event with no handler from throwing; with a multicast delegate
        /// every attached handler runs in order, and an exception from any handler travels back to
        /// the code that raised the event.
        /// </summary>
        public void CallAdded(TAPICall call) {
            if (this.m_CallAddedDelegate != null) {
                this.m_CallAddedDelegate(call);
                return;
            }
            return;
        }
        public void CallRemoved(TAPICall call) {
            if (this.m_CallRemovedDelegate != null) {
                this.m_CallRemovedDelegate(call);
                return;
            }
            return;
        }
        /// <summary>
        /// The message string reaches the handler as given; this method neither checks nor alters
        /// it, so a null message is passed on as null.
        /// </summary>
        public void DebugLog(string message) {
            if (this.m_DebugLogDelegate != null) {
                this.m_DebugLogDelegate(message);
                return;
            }
            return;
        }
        /// <summary>
        /// The error code and its description arrive together, so a single handler sees both
        /// without a second lookup.
        /// </summary>
        public void ErrorReturn(eTAPIErrors error, string description) {
            if (this.m_ErrorReturnDelegate != null) {
                this.m_ErrorReturnDelegate(error, description);
                return;
            }
            return;
        }
        public void LineAdded(TAPILine line) {
            if (this.m_LineAddedDelegate != null) {
                this.m_LineAddedDelegate(line);
                return;
            }
            return;
        }
        public void LineClosed(TAPILine line) {
            if (this.m_LineClosedDelegate != null) {
                this.m_LineClosedDelegate(line);
                return;
            }
            return;
        }
        public void LineOpened(TAPILine line) {
            if (this.m_LineOpenedDelegate != null) {
                this.m_LineOpenedDelegate(line);
                return;
            }
            return;
        }
        public void LineRemoved(TAPILine line) {
            if (this.m_LineRemovedDelegate != null) {
                this.m_LineRemovedDelegate(line);
                return;
            }
            return;
        }
        /// <summary>
        /// The address id and the state value are handed on unchanged, leaving it to the handler to
        /// pick out the address on the line.
        /// </summary>
        public void LineAddressState(TAPILine line, int addressId, eTAPILineAddressState state) {
            if (this.m_LineAddressStateDelegate != null) {
                this.m_LineAddressStateDelegate(line, addressId, state);
                return;
            }
            return;
        }
        /// <summary>
        /// The three integer parameters are forwarded in their original order; this method gives
        /// them no meaning of its own.
        /// </summary>
        public void LineAgentSpecific(TAPILine line, int param1, int param2, int param3) {
            if (this.m_LineAgentSpecificDelegate != null) {
                this.m_LineAgentSpecificDelegate(line, param1, param2, param3);
                return;
            }
            return;
        }
        public void LineAgentStatus(TAPILine line, int param1, int param2, int param3) {
            if (this.m_LineAgentStatusDelegate != null) {
                this.m_LineAgentStatusDelegate(line, param1, param2, param3);
                return;
            }
            return;
        }
        /// <summary>
        /// Hands on the line, the address id, the new call object and the privilege in a single
        /// invocation, so the handler gets all four at once.
        /// </summary>
        public void LineAppNewCall(TAPILine line, int addressId, TAPICall call, eTAPILineCallPrivilege privilege) {
            if (this.m_LineAppNewCallDelegate != null) {
                this.m_LineAppNewCallDelegate(line, addressId, call, privilege);
                return;
            }
            return;
        }
        public void LineCallInfo(TAPICall call, eTAPILineCallInfoState infoState) {
            if (this.m_LineCallInfoDelegate != null) {
                this.m_LineCallInfoDelegate(call, infoState);
                return;
            }
            return;
        }
        /// <summary>
        /// A separate field from FastSendCallState even though the signatures match, so a handler
        /// attached to one of the two events never receives the other.
        /// </summary>
        public void LineCallState(TAPICall call, eTAPILineCallStates state, int stateDetail, eTAPILineCallPrivilege privilege) {
            if (this.m_LineCallStateDelegate != null) {
                this.m_LineCallStateDelegate(call, state, stateDetail, privilege);
                return;
            }
            return;
        }
        /// <summary>
        /// Same four arguments as LineCallState, but it dispatches through
        /// m_FastSendCallStateDelegate only.
        /// </summary>
        public void FastSendCallState(TAPICall call, eTAPILineCallStates state, int stateDetail, eTAPILineCallPrivilege privilege) {
            if (this.m_FastSendCallStateDelegate != null) {
                this.m_FastSendCallStateDelegate(call, state, stateDetail, privilege);
                return;
            }
            return;
        }
        public void LineGatherDigits(TAPICall call, int value) {
            if (this.m_LineGatherDigitsDelegate != null) {
                this.m_LineGatherDigitsDelegate(call, value);
                return;
            }
            return;
        }
        public void LineGenerate(TAPICall call, int value) {
            if (this.m_LineGenerateDelegate != null) {
                this.m_LineGenerateDelegate(call, value);
                return;
            }
            return;
        }
        /// <summary>
        /// The device state arrives as an enum while the two extra parameters stay raw integers,
        /// exactly as the caller supplied them.
        /// </summary>
        public void LineLineDevState(TAPILine line, eTAPILineDevState state, int param2, int param3) {
            if (this.m_LineLineDevStateDelegate != null) {
                this.m_LineLineDevStateDelegate(line, state, param2, param3);
                return;
            }
            return;
        }
        /// <summary>
        /// Passes the digit value along with its detection mode, so the handler can tell how the
        /// digit was reported.
        /// </summary>
        public void LineMonitorDigits(TAPICall call, int digit, eTAPILineDigitMode digitMode) {
            if (this.m_LineMonitorDigitsDelegate != null) {
                this.m_LineMonitorDigitsDelegate(call, digit, digitMode);
                return;
            }
            return;
        }
        public void LineMonitorMedia(TAPICall call, eTAPILineMediaMode mediaMode) {
            if (this.m_LineMonitorMediaDelegate != null) {
                this.m_LineMonitorMediaDelegate(call, mediaMode);
                return;
            }
            return;
        }
        public void LineMonitorTone(TAPICall call, int toneId) {
            if (this.m_LineMonitorToneDelegate != null) {
                this.m_LineMonitorToneDelegate(call, toneId);
                return;
            }
            return;
        }
        /// <summary>
        /// Unlike most events here it carries no TAPILine or TAPICall object, only the raw device
        /// and instance values plus three parameters.
        /// </summary>
        public void LineDevSpecific(int device, int instance, int param1, int param2, int param3) {
            if (this.m_LineDevSpecificDelegate != null) {
                this.m_LineDevSpecificDelegate(device, instance, param1, param2, param3);
                return;
            }
            return;
        }
        /// <summary>
        /// The text and both integers are forwarded untouched; a missing handler means the request
        /// is silently ignored.
        /// </summary>
        public void RequestDropCall(string text, int param1, int param2) {
            if (this.m_RequestDropCallDelegate != null) {
                this.m_RequestDropCallDelegate(text, param1, param2);
                return;
            }
            return;
        }
        public void RequestMakeCall(string text) {
            if (this.m_RequestMakeCallDelegate != null) {
                this.m_RequestMakeCallDelegate(text);
                return;
            }
            return;
        }
        public void RequestMediaCall(string text) {
            if (this.m_RequestMediaCallDelegate != null) {
                this.m_RequestMediaCallDelegate(text);
                return;
            }
            return;
        }
        /// <summary>
        /// Forwards all six values in the order received, with the message typed as
        /// eTAPILineStates; it is the only event here whose handler receives this full raw set.
        /// </summary>
        public void TAPICallBack(int device, eTAPILineStates message, int instance, int param1, int param2, int param3) {
            if (this.m_TAPICallBackDelegate != null) {
                this.m_TAPICallBackDelegate(device, message, instance, param1, param2, param3);
                return;
            }
            return;
        }
        /// <summary>
        /// Carries a single string and, like the other events, does nothing when
        /// m_TAPICallBackTextDelegate is null.
        /// </summary>
        public void TAPICallBackText(string text) {
            if (this.m_TAPICallBackTextDelegate != null) {
                this.m_TAPICallBackTextDelegate(text);
                return;
            }
            return;
        }
    
        /// <summary>
        /// Internal, so only code in the same assembly can create the helper. Setting every field
        /// to null and the cookie to zero matches the runtime defaults, giving a starting state in
        /// which every event method returns without calling anything.
        /// </summary>
        internal __TAPI_SinkHelper() { 
            this.m_dwCookie = 0;
            this.m_CallAddedDelegate = null;
            this.m_CallRemovedDelegate = null;
            this.m_DebugLogDelegate = null;
            this.m_ErrorReturnDelegate = null;
            this.m_LineAddedDelegate = null;
            this.m_LineClosedDelegate = null;
            this.m_LineOpenedDelegate = null;
            this.m_LineRemovedDelegate = null;
            this.m_LineAddressStateDelegate = null;
            this.m_LineAgentSpecificDelegate = null;
            this.m_LineAgentStatusDelegate = null;
            this.m_LineAppNewCallDelegate = null;
            this.m_LineCallInfoDelegate = null;
            this.m_LineCallStateDelegate = null;
            this.m_FastSendCallStateDelegate = null;
            this.m_LineGatherDigitsDelegate = null;
            this.m_LineGenerateDelegate = null;
            this.m_LineLineDevStateDelegate = null;
            this.m_LineMonitorDigitsDelegate = null;
            this.m_LineMonitorMediaDelegate = null;
            this.m_LineMonitorToneDelegate = null;
            this.m_LineDevSpecificDelegate = null;
            this.m_RequestDropCallDelegate = null;
            this.m_RequestMakeCallDelegate = null;
            this.m_RequestMediaCallDelegate = null;
            this.m_TAPICallBackDelegate = null;
            this.m_TAPICallBackTextDelegate = null;
            return;
        }
    }
}
