// Stand-in for the SolsaNor call coclasses TAPICallClass and TAPICallsClass: a call of a line of the
// device. Answer, Hold, UnHold, SwapHold and Drop change its state; each change is raised as the
// TAPI event LineCallState, and a dropped call goes disconnected, then idle, and is removed
// (CallRemoved). On a line whose provider allows transfer (and conference) a connected call is held
// while a consultation call is placed, then handed over to it or joined with it; an offered call is
// redirected. What the line does not offer it refuses with LINEERR_OPERATIONUNAVAIL.
namespace SolsaNor
{
    using System.Collections;
    using System.Collections.Generic;
    using System.Linq;

    public partial class TAPICallClass : TAPICall
    {
        private readonly TAPILineClass line;
        private readonly eTAPILineCallOrigin origin;

        internal TAPICallClass(TAPILineClass line, eTAPILineCallOrigin origin, string callerID, string calledID, eTAPILineCallStates state)
        {
            this.line = line;
            this.origin = origin;
            hCall = line.Tapi.NewHandle();
            Key = "C" + hCall;
            CallerID = callerID ?? "";
            CalledID = calledID ?? "";
            CallState = state;
        }

        public string Key { get; }

        public TAPILine Line => line;

        public eTAPILineCallStates CallState { get; private set; }

        public string CallerID { get; }

        public string CalledID { get; private set; }

        public bool IsOutGoingCall => origin == eTAPILineCallOrigin.LINECALLORIGIN_OUTBOUND;

        public int hCall { get; }

        public int AddressID => 0;

        public int CallID => hCall;

        public int CompletionID => 0;

        public string CalledIDName => "";

        public string CallerIDName => "";

        public string ConnectedIDName => "";

        public string Display => "";

        public string UserUserInfo => "";

        public string get_ConnectedID() => "";

        public eTAPILineCallOrigin get_Origin() => origin;

        public bool LineAnswer(string UserUserInfo = null)
        {
            if (CallState != eTAPILineCallStates.LINECALLSTATE_OFFERING && CallState != eTAPILineCallStates.LINECALLSTATE_ACCEPTED)
                return line.Tapi.Fail(eTAPIErrors.LINEERR_INVALCALLSTATE, "lineAnswer");
            SetState(eTAPILineCallStates.LINECALLSTATE_CONNECTED);
            return true;
        }

        public bool LineHold(ref bool bDebug)
        {
            if (!line.Provider.get_EnableHold()) return line.Tapi.Fail(eTAPIErrors.LINEERR_OPERATIONUNAVAIL, "lineHold");
            if (CallState != eTAPILineCallStates.LINECALLSTATE_CONNECTED) return line.Tapi.Fail(eTAPIErrors.LINEERR_INVALCALLSTATE, "lineHold");
            SetState(eTAPILineCallStates.LINECALLSTATE_ONHOLD);
            return true;
        }

        public bool LineUnHold()
        {
            if (CallState != eTAPILineCallStates.LINECALLSTATE_ONHOLD) return line.Tapi.Fail(eTAPIErrors.LINEERR_INVALCALLSTATE, "lineUnhold");
            SetState(eTAPILineCallStates.LINECALLSTATE_CONNECTED);
            return true;
        }

        /// <summary>This held call becomes the active one, the active call of the line is held.</summary>
        public bool LineSwapHold(TAPICall ActiveCall = null)
        {
            var active = (TAPICallClass)(ActiveCall ?? line.Calls.Cast<TAPICall>().FirstOrDefault(c => c.CallState == eTAPILineCallStates.LINECALLSTATE_CONNECTED));
            if (CallState != eTAPILineCallStates.LINECALLSTATE_ONHOLD || active == null || active.CallState != eTAPILineCallStates.LINECALLSTATE_CONNECTED)
                return line.Tapi.Fail(eTAPIErrors.LINEERR_INVALCALLSTATE, "lineSwapHold");
            active.SetState(eTAPILineCallStates.LINECALLSTATE_ONHOLD);
            SetState(eTAPILineCallStates.LINECALLSTATE_CONNECTED);
            return true;
        }

        public bool LineDrop(string UserUserInfo, ref bool bDebug) => Drop();

        /// <summary>
        /// Disconnected, then idle and removed. A handler of the disconnected state may drop the call
        /// again (automatic hang-up): that inner drop finishes it, and the outer one only returns.
        /// </summary>
        internal bool Drop()
        {
            if (CallState == eTAPILineCallStates.LINECALLSTATE_IDLE) return line.Tapi.Fail(eTAPIErrors.LINEERR_INVALCALLSTATE, "lineDrop");
            if (CallState != eTAPILineCallStates.LINECALLSTATE_DISCONNECTED)
                SetState(eTAPILineCallStates.LINECALLSTATE_DISCONNECTED);
            if (CallState == eTAPILineCallStates.LINECALLSTATE_IDLE) return true;
            SetState(eTAPILineCallStates.LINECALLSTATE_IDLE);
            line.Remove(this);
            return true;
        }

        public bool LineDial(string DestAddress, ref int DestCountryCode)
        {
            if (CallState != eTAPILineCallStates.LINECALLSTATE_DIALTONE) return line.Tapi.Fail(eTAPIErrors.LINEERR_INVALCALLSTATE, "lineDial");
            CalledID = DestAddress;
            SetState(eTAPILineCallStates.LINECALLSTATE_DIALING);
            SetState(eTAPILineCallStates.LINECALLSTATE_RINGBACK);
            SetState(eTAPILineCallStates.LINECALLSTATE_CONNECTED);
            return true;
        }

        public bool LineGenerateDigits(string Digits, eTAPILineDigitMode DigitMode = eTAPILineDigitMode.LINEDIGITMODE_DTMF, int Duration = 0) =>
            CallState == eTAPILineCallStates.LINECALLSTATE_CONNECTED || line.Tapi.Fail(eTAPIErrors.LINEERR_INVALCALLSTATE, "lineGenerateDigits");

        /// <summary>The offered call is sent on to DestAddress unanswered: it leaves this line.</summary>
        public bool LineRedirect(ref string DestAddress, ref int DestCountryCode)
        {
            if (!line.Provider.get_EnableTransfer()) return line.Tapi.Fail(eTAPIErrors.LINEERR_OPERATIONUNAVAIL, "lineRedirect");
            if (CallState != eTAPILineCallStates.LINECALLSTATE_OFFERING && CallState != eTAPILineCallStates.LINECALLSTATE_ACCEPTED)
                return line.Tapi.Fail(eTAPIErrors.LINEERR_INVALCALLSTATE, "lineRedirect");
            if (!TAPILineClass.IsDialable(DestAddress)) return line.Tapi.Fail(eTAPIErrors.LINEERR_INVALADDRESS, "lineRedirect");
            return Drop();
        }

        /// <summary>This connected call is held pending the transfer, and a consultation call to DestAddress is placed.</summary>
        public bool LineStartTransfer(ref string DestAddress, ref int DestCountryCode)
        {
            if (!line.Provider.get_EnableTransfer()) return line.Tapi.Fail(eTAPIErrors.LINEERR_OPERATIONUNAVAIL, "lineSetupTransfer");
            if (CallState != eTAPILineCallStates.LINECALLSTATE_CONNECTED) return line.Tapi.Fail(eTAPIErrors.LINEERR_INVALCALLSTATE, "lineSetupTransfer");
            SetState(eTAPILineCallStates.LINECALLSTATE_ONHOLDPENDTRANSFER);
            bool localCall = false;
            if (line.LineMakeCall(ref DestAddress, ref DestCountryCode, ref localCall)) return true;
            SetState(eTAPILineCallStates.LINECALLSTATE_CONNECTED);
            return false;
        }

        /// <summary>
        /// This held call and the consultation call (ActiveCall, else the line's connected or ringing-back
        /// call): a transfer connects the two parties with each other, and both calls leave this line; a
        /// conference joins them, both conferenced.
        /// </summary>
        public bool LineCompleteTransfer(TAPICall ActiveCall = null, eTAPILineTransferMode TransferMode = eTAPILineTransferMode.LINETRANSFERMODE_TRANSFER)
        {
            bool conference = TransferMode == eTAPILineTransferMode.LINETRANSFERMODE_CONFERENCE;
            if (!line.Provider.get_EnableTransfer() || (conference && !line.Provider.get_EnableConference()))
                return line.Tapi.Fail(eTAPIErrors.LINEERR_OPERATIONUNAVAIL, "lineCompleteTransfer");
            var consultation = (TAPICallClass)(ActiveCall ?? line.Calls.Cast<TAPICall>().FirstOrDefault(c => c != this
                && (c.CallState == eTAPILineCallStates.LINECALLSTATE_CONNECTED || c.CallState == eTAPILineCallStates.LINECALLSTATE_RINGBACK)));
            const eTAPILineCallStates held = eTAPILineCallStates.LINECALLSTATE_ONHOLD | eTAPILineCallStates.LINECALLSTATE_ONHOLDPENDTRANSFER | eTAPILineCallStates.LINECALLSTATE_ONHOLDPENDCONF;
            if ((CallState & held) == 0 || consultation == null)
                return line.Tapi.Fail(eTAPIErrors.LINEERR_INVALCALLSTATE, "lineCompleteTransfer");
            if (!conference) return consultation.Drop() && Drop();
            SetState(eTAPILineCallStates.LINECALLSTATE_CONFERENCED);
            consultation.SetState(eTAPILineCallStates.LINECALLSTATE_CONFERENCED);
            return true;
        }

        internal void SetState(eTAPILineCallStates state)
        {
            CallState = state;
            line.Tapi.OnLineCallState(this);
        }
    }

    public partial class TAPICallsClass : TAPICalls
    {
        private readonly List<TAPICall> calls;

        internal TAPICallsClass(List<TAPICall> calls) => this.calls = calls;

        public event __TAPICalls_AddedEventHandler Added;
        public event __TAPICalls_RemovedEventHandler Removed;

        public IEnumerator GetEnumerator() => calls.GetEnumerator();
    }
}
