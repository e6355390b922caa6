// Stand-in for the SolsaNor line coclasses TAPILineClass, TAPILinesClass and TAPIProviderClass: a line
// of the device as SolsaNor.xml describes it. It opens and closes, places outgoing calls (dialing, ringback,
// then connected at once) and offers the incoming calls that the file lists for it once it is open.
namespace SolsaNor
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Linq;
    using System.Threading;
    using System.Xml.Linq;

    public partial class TAPILineClass : TAPILine
    {
        // What a dialable TAPI address may hold: digits, the DTMF letters A-D, * and #, and the
        // dialing modifiers (! P T W @ $ ? ; , + space and separators).
        private const string DialableCharacters = "0123456789ABCDabcd*#!PpTtWw@$?;,+ -()/";

        private readonly TAPIClass tapi;
        private readonly List<TAPICallClass> calls = new List<TAPICallClass>();
        private readonly List<string> incoming;
        private readonly string number;

        internal TAPILineClass(TAPIClass tapi, string key, XElement settings)
        {
            this.tapi = tapi;
            Key = key;
            LineName = (string)settings.Attribute("name") ?? key;
            number = (string)settings.Attribute("number") ?? "";
            Provider = new TAPIProviderClass(settings);
            incoming = settings.Elements("call").Select(call => (string)call.Attribute("from")).ToList();
        }

        internal TAPIClass Tapi => tapi;

        public string Key { get; }

        public string LineName { get; }

        public int hLine { get; private set; }

        public TAPIProvider Provider { get; }

        public TAPICalls Calls => new TAPICallsClass(calls.Cast<TAPICall>().ToList());

        public int MaxNumActiveCalls => 1;

        public int MaxNumOnHoldCalls => Provider.get_EnableHold() ? 1 : 0;

        public int MaxNumConference => Provider.get_EnableConference() ? 3 : 0;

        public int MaxNumTransConf => Provider.get_EnableTransfer() ? 1 : 0;

        public string get_TelephoneNumber() => number;

        public bool lineOpen(eTAPILineCallPrivilege Privileges, eTAPILineMediaMode MediaModes)
        {
            if (hLine != 0) return true;
            hLine = tapi.NewHandle();
            tapi.OnLineOpened(this);
            // Like the device's own calls, the offered ones arrive after the open has returned.
            if (incoming.Count > 0)
                (SynchronizationContext.Current ?? new SynchronizationContext()).Post(_ => OfferIncoming(), null);
            return true;
        }

        public bool LineClose()
        {
            if (hLine == 0) return tapi.Fail(eTAPIErrors.LINEERR_INVALLINEHANDLE, "lineClose");
            foreach (TAPICallClass call in calls.ToList())
                call.Drop();
            hLine = 0;
            tapi.OnLineClosed(this);
            return true;
        }

        public bool LineMakeCall(ref string DestAddress, ref int DestCountryCode, ref bool LocalCall)
        {
            if (hLine == 0) return tapi.Fail(eTAPIErrors.LINEERR_INVALLINEHANDLE, "lineMakeCall");
            if (!IsDialable(DestAddress)) return tapi.Fail(eTAPIErrors.LINEERR_INVALADDRESS, "lineMakeCall");
            if (calls.Any(c => c.CallState == eTAPILineCallStates.LINECALLSTATE_CONNECTED))
                return tapi.Fail(eTAPIErrors.LINEERR_CALLUNAVAIL, "lineMakeCall");
            // Dialing, ringback and connected are each reported through the TAPIClass callbacks
            // before LineMakeCall returns, and the call never fails or goes busy, whereas under
            // TAPI lineMakeCall only starts the call and its states reach the application later as
            // LINE_CALLSTATE messages.
            var call = new TAPICallClass(this, eTAPILineCallOrigin.LINECALLORIGIN_OUTBOUND, number, DestAddress, eTAPILineCallStates.LINECALLSTATE_DIALING);
            Add(call);
            // The other party's phone rings and is answered at once.
            call.SetState(eTAPILineCallStates.LINECALLSTATE_RINGBACK);
            call.SetState(eTAPILineCallStates.LINECALLSTATE_CONNECTED);
            return true;
        }

        internal static bool IsDialable(string address) => !string.IsNullOrWhiteSpace(address) && address.All(c => DialableCharacters.IndexOf(c) >= 0);

        /// <summary>
        /// linePickup and lineConfigDialog are refused here for every argument, while TAPI hands
        /// both requests to the line's service provider.
        /// </summary>
        public bool LinePickUp(ref string DestAddress) => tapi.Fail(eTAPIErrors.LINEERR_OPERATIONUNAVAIL, "linePickup");

        public bool LineConfigDialog(ref int hwndOwner) => tapi.Fail(eTAPIErrors.LINEERR_OPERATIONUNAVAIL, "lineConfigDialog");

        private void OfferIncoming()
        {
            foreach (string from in incoming)
                if (hLine != 0)
                    Add(new TAPICallClass(this, eTAPILineCallOrigin.LINECALLORIGIN_INBOUND, from, number, eTAPILineCallStates.LINECALLSTATE_OFFERING));
        }

        /// <summary>A new call of the line: announced, then its first state.</summary>
        private void Add(TAPICallClass call)
        {
            calls.Add(call);
            tapi.OnCallAdded(call);
            tapi.OnLineCallState(call);
        }

        internal void Remove(TAPICallClass call)
        {
            calls.Remove(call);
            tapi.OnCallRemoved(call);
        }
    }

    public partial class TAPILinesClass : TAPILines
    {
        private readonly List<TAPILine> lines;

        internal TAPILinesClass(List<TAPILine> lines) => this.lines = lines;

        public event __TAPILines_AddedEventHandler Added;
        public event __TAPILines_RemovedEventHandler Removed;

        public IEnumerator GetEnumerator() => lines.GetEnumerator();
    }

    public partial class TAPIProviderClass : TAPIProvider
    {
        private readonly bool hold, conference, transfer, addressChange;

        internal TAPIProviderClass(XElement line)
        {
            hold = (bool?)line.Attribute("hold") ?? true;
            conference = (bool?)line.Attribute("conference") ?? false;
            transfer = (bool?)line.Attribute("transfer") ?? false;
            addressChange = (bool?)line.Attribute("addressChange") ?? true;
        }

        public bool get_EnableHold() => hold;

        public bool get_EnableConference() => conference;

        public bool get_EnableTransfer() => transfer;

        public bool get_AllowAddressChange() => addressChange;
    }
}
