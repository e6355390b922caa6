// Stand-in for the SolsaNor TAPI session coclass TAPIClass: a telephony device with the lines of the
// file SolsaNor.xml beside the program. It raises the TAPI events for the lines and calls it hands
// out (TAPILineClass, TAPICallClass) as their states change.
namespace SolsaNor
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Xml.Linq;

    public partial class TAPIClass : TAPI
    {
        internal const string SettingsFileName = "SolsaNor.xml";

        private readonly List<TAPILineClass> lines = new List<TAPILineClass>();
        private readonly HashSet<eTAPILineRequestMode> requestModes = new HashSet<eTAPILineRequestMode>();
        private bool traceCallbacks;
        private int lastHandle;

        public event __TAPI_CallAddedEventHandler CallAdded;
        public event __TAPI_CallRemovedEventHandler CallRemoved;
        public event __TAPI_DebugLogEventHandler DebugLog;
        public event __TAPI_ErrorReturnEventHandler ErrorReturn;
        public event __TAPI_LineAddedEventHandler LineAdded;
        public event __TAPI_LineClosedEventHandler LineClosed;
        public event __TAPI_LineOpenedEventHandler LineOpened;
        public event __TAPI_LineRemovedEventHandler LineRemoved;
        public event __TAPI_LineAddressStateEventHandler LineAddressState;
        public event __TAPI_LineAgentSpecificEventHandler LineAgentSpecific;
        public event __TAPI_LineAgentStatusEventHandler LineAgentStatus;
        public event __TAPI_LineAppNewCallEventHandler LineAppNewCall;
        public event __TAPI_LineCallInfoEventHandler LineCallInfo;
        public event __TAPI_LineCallStateEventHandler LineCallState;
        public event __TAPI_FastSendCallStateEventHandler FastSendCallState;
        public event __TAPI_LineGatherDigitsEventHandler LineGatherDigits;
        public event __TAPI_LineGenerateEventHandler LineGenerate;
        public event __TAPI_LineLineDevStateEventHandler LineLineDevState;
        public event __TAPI_LineMonitorDigitsEventHandler LineMonitorDigits;
        public event __TAPI_LineMonitorMediaEventHandler LineMonitorMedia;
        public event __TAPI_LineMonitorToneEventHandler LineMonitorTone;
        public event __TAPI_LineDevSpecificEventHandler LineDevSpecific;
        public event __TAPI_RequestDropCallEventHandler RequestDropCall;
        public event __TAPI_RequestMakeCallEventHandler RequestMakeCall;
        public event __TAPI_RequestMediaCallEventHandler RequestMediaCall;
        public event __TAPI_TAPICallBackEventHandler TAPICallBack;
        public event __TAPI_TAPICallBackTextEventHandler TAPICallBackText;

        /// <summary>Reads the lines of the device from SolsaNor.xml beside the program; without the file the device has no line.</summary>
        public bool Init()
        {
            lines.Clear();
            // The lines come only from this file; TAPI itself lists the lines of the installed
            // telephony service providers, and the stub consults none.
            string file = Path.Combine(Path.GetDirectoryName(typeof(TAPIClass).Assembly.Location), SettingsFileName);
            if (!File.Exists(file))
            {
                DebugLog?.Invoke("TAPI stand-in: no " + SettingsFileName + ", no lines");
                return true;
            }
            foreach (XElement line in XDocument.Load(file).Root.Elements("line"))
                lines.Add(new TAPILineClass(this, "L" + (lines.Count + 1), line));
            DebugLog?.Invoke("TAPI stand-in: " + lines.Count + " line(s)");
            return true;
        }

        public bool UnInit()
        {
            foreach (TAPILineClass line in lines)
                if (line.hLine != 0) line.LineClose();
            lines.Clear();
            return true;
        }

        public void PrepareShutdown()
        {
        }

        public bool RegisterRequestRecipient(ref eTAPILineRequestMode dwRequestMode, ref bool bEnable)
        {
            // The modes are only recorded. Nothing in the stub reads them or raises
            // RequestMakeCall, RequestMediaCall or RequestDropCall, whereas TAPI passes
            // assisted-telephony requests to an application registered as request recipient.
            if (bEnable) requestModes.Add(dwRequestMode); else requestModes.Remove(dwRequestMode);
            return true;
        }

        public bool get_TraceCallbacks() => traceCallbacks;

        public void set_TraceCallbacks(ref bool p0) => traceCallbacks = p0;

        public TAPILines Lines => new TAPILinesClass(lines.Cast<TAPILine>().ToList());

        internal int NewHandle() => ++lastHandle;

        internal void OnLineOpened(TAPILineClass line) => LineOpened?.Invoke(line);

        internal void OnLineClosed(TAPILineClass line) => LineClosed?.Invoke(line);

        internal void OnCallAdded(TAPICallClass call) => CallAdded?.Invoke(call);

        internal void OnCallRemoved(TAPICallClass call) => CallRemoved?.Invoke(call);

        internal void OnLineCallState(TAPICallClass call) =>
            LineCallState?.Invoke(call, call.CallState, 0, eTAPILineCallPrivilege.LINECALLPRIVILEGE_OWNER);

        /// <summary>A request the device refuses: reported as TAPI reports a failed function.</summary>
        internal bool Fail(eTAPIErrors error, string function)
        {
            ErrorReturn?.Invoke(error, function);
            return false;
        }
    }
}
