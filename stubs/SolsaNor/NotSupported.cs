// Stand-in: the members of the SolsaNor interfaces that no caller uses. They are not part of the
// TAPI stand-in and throw NotSupportedException.
namespace SolsaNor
{
    using System;

    internal static class StandIn
    {
        /// <summary>
        /// Each explicitly implemented member below builds a new exception with this message and
        /// throws it. A caller that reaches any of them stops at that call and gets no result,
        /// whereas the members of the library's own classes perform their operations.
        /// </summary>
        internal static NotSupportedException NotSupported() => new NotSupportedException("Not part of the SolsaNor stand-in.");
    }

    public partial class TAPICallClass
    {
        void _TAPICall.AutoSetLine(ref bool FetchInfosfromTAPI) => throw StandIn.NotSupported();
        bool _TAPICall.LineAccept(string UserUserInfo) => throw StandIn.NotSupported();
        bool _TAPICall.LineBlindTransfer(string DestAddress, ref int DestCountryCode) => throw StandIn.NotSupported();
        string _TAPICall.LinePark(string Address) => throw StandIn.NotSupported();
        bool _TAPICall.LineSecureCall() => throw StandIn.NotSupported();
        object _TAPICall.LineSendUserUserInfo(ref string UserUserInfo) => throw StandIn.NotSupported();
        void _TAPICall.Refresh() => throw StandIn.NotSupported();
        int _TAPICall.UpdateCallInfo() => throw StandIn.NotSupported();
        bool _TAPICall.UpdateCallStatus() => throw StandIn.NotSupported();
        bool _TAPICall.get_InternalCall() => throw StandIn.NotSupported();
        object _TAPICall.get_Tag() => throw StandIn.NotSupported();
        void _TAPICall.set_ConnectedID(ref string p0) => throw StandIn.NotSupported();
        void _TAPICall.set_InternalCall(ref bool p0) => throw StandIn.NotSupported();
        void _TAPICall.set_Origin(ref eTAPILineCallOrigin p0) => throw StandIn.NotSupported();
        void _TAPICall.set_Tag(ref object p0) => throw StandIn.NotSupported();
    }

    public partial class TAPILineClass
    {
        bool _TAPILine.LineCleanCalls() => throw StandIn.NotSupported();
        bool _TAPILine.LineReset() => throw StandIn.NotSupported();
        bool _TAPILine.LineSetStatusMessages(ref eTAPILineDevState LineStates, ref eTAPILineAddressState AddressStates) => throw StandIn.NotSupported();
        bool _TAPILine.LineUnPark(ref string Address) => throw StandIn.NotSupported();
        void _TAPILine.RequestReset() => throw StandIn.NotSupported();
        bool _TAPILine.UpdateAddressCaps() => throw StandIn.NotSupported();
        bool _TAPILine.UpdateAddressStatus() => throw StandIn.NotSupported();
        bool _TAPILine.UpdateDevCaps() => throw StandIn.NotSupported();
        bool _TAPILine.UpdateLineDevStatus() => throw StandIn.NotSupported();
        int _TAPILine.get_StringCorrection() => throw StandIn.NotSupported();
        object _TAPILine.get_Tag() => throw StandIn.NotSupported();
        void _TAPILine.set_StringCorrection(ref int p0) => throw StandIn.NotSupported();
        void _TAPILine.set_Tag(ref object p0) => throw StandIn.NotSupported();
        void _TAPILine.set_TelephoneNumber(ref string p0) => throw StandIn.NotSupported();
    }

    public partial class TAPIProviderClass
    {
        void _TAPIProvider.ReloadAllRegistry() => throw StandIn.NotSupported();
        void _TAPIProvider.ReloadRegistry() => throw StandIn.NotSupported();
        string _TAPIProvider.get_AKZ() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowAccept() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowAnswer() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowAnswer2() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowBlindTransfer() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowBusy2Connected() => throw StandIn.NotSupported();
        string _TAPIProvider.get_AllowCharsInNumber() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowCompleteCall() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowCompleteConference() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowCompleteTransfer() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowConfigDialog() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowConnectedID() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowDial() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowDrop() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowDrop2() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowForward() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowGenerateDigits() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowHold() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowHold2() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowHoldInConference() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowMakeCall() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowMakeCall2() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowPark() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowPickup() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowPickup2() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowPickupLocal() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowRedirect() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowSecureCall() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowSetupTransfer() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowSwapHold() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowUncompleteCall() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowUnhold() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowUnhold2() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowUnpark() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowUnpark2() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AllowUserUserInfo() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AutomaticAccept() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AutomaticOut() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AutomaticResetAfterBusy() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AutomaticResetAfterDisconnect() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_AutomaticResetAfterIdle() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_DefaultOrigin() => throw StandIn.NotSupported();
        string _TAPIProvider.get_FilterPrefixes() => throw StandIn.NotSupported();
        string _TAPIProvider.get_IgnoreNumberContaining() => throw StandIn.NotSupported();
        bool _TAPIProvider.get_IgnoreOrigin() => throw StandIn.NotSupported();
        int _TAPIProvider.get_LineMakeCallDelay() => throw StandIn.NotSupported();
        eTAPILineCallStates _TAPIProvider.get_LockCallInfo() => throw StandIn.NotSupported();
        string _TAPIProvider.get_ReplaceNumberContaining() => throw StandIn.NotSupported();
        int _TAPIProvider.get_RetryOpen() => throw StandIn.NotSupported();
        int _TAPIProvider.get_StringCorrection() => throw StandIn.NotSupported();
        int _TAPIProvider.get_TransferDialDelay() => throw StandIn.NotSupported();
        void _TAPIProvider.set_AKZ(ref string p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowAccept(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowAddressChange(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowAnswer(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowAnswer2(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowBlindTransfer(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowBusy2Connected(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowCharsInNumber(ref string p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowCompleteCall(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowCompleteConference(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowCompleteTransfer(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowConfigDialog(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowConnectedID(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowDial(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowDrop(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowDrop2(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowForward(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowGenerateDigits(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowHold(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowHold2(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowHoldInConference(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowMakeCall(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowMakeCall2(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowPark(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowPickup(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowPickup2(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowPickupLocal(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowRedirect(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowSecureCall(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowSetupTransfer(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowSwapHold(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowUncompleteCall(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowUnhold(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowUnhold2(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowUnpark(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowUnpark2(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AllowUserUserInfo(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AutomaticAccept(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AutomaticOut(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AutomaticResetAfterBusy(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AutomaticResetAfterDisconnect(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_AutomaticResetAfterIdle(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_DefaultOrigin(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_EnableConference(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_EnableHold(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_EnableTransfer(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_FilterPrefixes(ref string p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_IgnoreNumberContaining(ref string p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_IgnoreOrigin(ref bool p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_LineMakeCallDelay(ref int p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_LockCallInfo(ref eTAPILineCallStates p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_ReplaceNumberContaining(ref string p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_RetryOpen(ref int p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_StringCorrection(ref int p0) => throw StandIn.NotSupported();
        void _TAPIProvider.set_TransferDialDelay(ref int p0) => throw StandIn.NotSupported();
    }

    public partial class TAPITextClass
    {
        string _TAPIText.TAPIErrorText(ref eTAPIErrors ErrorCode) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineAddrFeature(ref eTAPILineAddrFeature Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineAddressMode(ref eTAPILineAddressMode Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineAddressSharing(ref eTAPILineAddressSharing Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineAddressState(ref eTAPILineAddressState Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineAnswerMode(ref eTAPILineAnswerMode Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineBearerMode(ref eTAPILineBearerMode Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineBusyMode(ref eTAPILineBusyMode Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineCallComplCond(ref eTAPILineCallComplCond Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineCallComplMode(ref eTAPILineCallComplMode Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineCallFeature(ref eTAPILineCallFeature Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineCallFeature2(ref eTAPILineCallFeature2 Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineCallInfoState(ref eTAPILineCallInfoState Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineCallOrigin(ref eTAPILineCallOrigin Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineCallParamFlags(ref eTAPILineCallParamFlags Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineCallPartyID(ref eTAPILineCallPartyID Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineCallPrivilege(ref eTAPILineCallPrivilege Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineCallReason(ref eTAPILineCallReason Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineConnectedMode(ref eTAPILineConnectedMode Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineDevCapFlags(ref eTAPILineDevCapFlags Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineDevState(ref eTAPILineDevState Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineDialToneMode(ref eTAPILineDialToneMode Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineDigitMode(ref eTAPILineDigitMode Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineDisconnectMode(ref eTAPILineDisconnectMode Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineFeature(ref eTAPILineFeature Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineForwardMode(ref eTAPILineForwardMode Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineMediaMode(ref eTAPILineMediaMode Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineOfferingMode(ref eTAPILineOfferingMode Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineParkMode(ref eTAPILineParkMode Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineRemoveFromConfCaps(ref eTAPILineRemoveFromConfCaps Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineSpecialInfo(ref eTAPILineSpecialInfo Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineStates(ref eTAPILineStates Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineToneMode(ref eTAPILineToneMode Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPILineTransferMode(ref eTAPILineTransferMode Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPIPhoneStates(ref eTAPIPhoneStates Value, ref string Separator) => throw StandIn.NotSupported();
        string _TAPIText.get_TAPIVersion(ref eTAPIVersions Value) => throw StandIn.NotSupported();
    }
}
