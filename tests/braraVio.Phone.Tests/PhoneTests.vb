Imports System.Collections.Concurrent
Imports braraVio.Phone
Imports System.Reflection
Imports System.Threading
Imports Microsoft.Win32
Imports Xunit

<Collection("Phone")>
Public Class PhoneTests

    Private ReadOnly f As PhoneFixture

    Public Sub New(ByVal fixture As PhoneFixture)
        f = fixture
    End Sub

    <Fact>
    Public Sub MakeCall_ThenDropCall_GoesThroughTheCallStatesInOrder()
        Dim oStates As New List(Of TMCall.etmCallState)
        Dim nAdded, nRemoved As Integer
        Dim oAdd As clsPhoneFunctions.CallAddEventHandler = Sub(c)
                                                                 nAdded += 1
                                                                 oStates.Add(c.nStatus)
                                                             End Sub
        Dim oChanged As clsPhoneFunctions.CallChangedEventHandler = Sub(c) oStates.Add(c.nStatus)
        Dim oRemoved As clsPhoneFunctions.CallRemovedEventHandler = Sub(c) nRemoved += 1
        AddHandler f.App.oPhoneFunctions.CallAdd, oAdd
        AddHandler f.App.oPhoneFunctions.CallChanged, oChanged
        AddHandler f.App.oPhoneFunctions.CallRemoved, oRemoved
        Try
            Assert.True(f.App.ReadyForMakeCall("0301234567"))
            Assert.True(f.App.MakeCall("0301234567"))
            Assert.True(f.App.Connected)
            Assert.True(f.App.DropCall())
        Finally
            RemoveHandler f.App.oPhoneFunctions.CallAdd, oAdd
            RemoveHandler f.App.oPhoneFunctions.CallChanged, oChanged
            RemoveHandler f.App.oPhoneFunctions.CallRemoved, oRemoved
        End Try

        Assert.Equal(New TMCall.etmCallState() {TMCall.etmCallState.etmcsDialing, TMCall.etmCallState.etmcsRingBack, TMCall.etmCallState.etmcsConnected, TMCall.etmCallState.etmcsDisconnected}, oStates.ToArray())
        Assert.Equal(1, nAdded)
        Assert.Equal(1, nRemoved)
        Assert.False(f.App.Connected)
    End Sub

    <Fact>
    Public Sub Caller_IsFoundByTheSearchStrategies_AndAnUnknownNumberIsNot()
        Dim oSearch As New clsSearch(New clsSearch.Delegate_Database_Search(AddressOf f.App.oDatabase.SearchContact))

        ' An extension appended to Meyer's number: found once two digits are cut off.
        Assert.Equal("Meyer Haustechnik GmbH", oSearch.Search("004930123456712", False))
        ' A contact person's number, after the company's numbers did not match.
        Assert.Equal("Anna Meyer", oSearch.Search("0049301234568", False))
        ' A mobile number: the rule's display expression calls the database's function NamePerson().
        Assert.Equal("Jan Schulz (mobil)", oSearch.Search("00491761234567", False))
        Assert.Equal("", oSearch.Search("0049301111111", False))
    End Sub

    <Fact>
    Public Sub Call_IsJournalledWithTheCaller_AndSavedAsACrmRecordByTheFieldAllocation()
        Assert.True(f.App.MakeCall("0301234567"))
        Dim oCall As TheCall = f.LastCallNamed()
        Assert.True(f.App.DropCall())
        Assert.Equal("Meyer Haustechnik GmbH", oCall.CallerName)

        ' Telefonnotizen: SAR_0 (caller name) to Name, SAR_5 (external number) to Telefon,
        ' SAR_10 (inbound) to Eingehend; the other values are not allocated.
        Dim oRecords As New Collection
        For Each sField As String In {"Name", "", "", "", "", "Telefon", "", "", "", "", "Eingehend"}
            oRecords.Add(New clsConfiguration.rSaveRecord With {.field_c = "", .field_t = sField})
        Next
        Dim oTables As New Collection From {New clsConfiguration.rSaveTable With {.table = "Telefonnotizen", .cRecordsCollection = oRecords}}
        f.App.oConfiguration.SetSaveTables(oTables)

        Assert.True(f.App.oProtocolCalls.SaveRecord(oCall.EX_ProtocolListKey, "Telefonnotizen", False, "", "", ""))

        Dim oTable = f.Db.Tables("Telefonnotizen")
        oTable.GoBottom()
        Assert.Equal("Meyer Haustechnik GmbH", oTable.Fields("Name").Value)
        Assert.Equal(oCall.ExternalPhoneNo, oTable.Fields("Telefon").Value)
        Assert.Equal(False, oTable.Fields("Eingehend").Value)
        Assert.Equal("", CStr(oTable.Fields("Betreff").Value))
        Assert.True(oCall.EX_IsSaved)
    End Sub

    <Fact>
    Public Sub Numbers_AreCompletedByTheNumberList_AndDialedByTheLocation()
        Assert.Equal("+49 (30) 1234567", f.App.CompleteNumber("030 1234567"))
        Assert.Equal("+49 (170) 1234567", f.App.CompleteNumber("0170/1234567"))
        Assert.Equal("+49 (89) 1234", f.App.CompleteNumber("1234"))
        Assert.Equal("+43 (1) 5551234", f.App.CompleteNumber("+43 1 5551234"))

        ' Own area: the subscriber number; own country: the trunk prefix; abroad: the whole number.
        Assert.Equal("1234", modPhoneNum.GetNumber_TapiFromClip("+49 (89) 1234"))
        Assert.Equal("0301234567", modPhoneNum.GetNumber_TapiFromClip("+49 (30) 1234567"))
        Assert.Equal("004315551234", modPhoneNum.GetNumber_TapiFromClip("+43 (1) 5551234"))

        ' Without an area code of the user's own, a national number keeps its area code.
        Dim sArea As String = f.App.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_AreaLocalCode", "")
        f.App.oConfiguration.SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_AreaLocalCode", "")
        Try
            Assert.Equal("+49 (30) 1234567", f.App.CompleteNumber("030 1234567"))
            Assert.Equal("+49 (30) 1234567", f.App.CompleteNumber("0049 30 1234567"))
            Assert.Equal("0301234567", modPhoneNum.GetNumber_TapiFromClip("+49 (30) 1234567"))
        Finally
            f.App.oConfiguration.SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_AreaLocalCode", sArea)
        End Try
    End Sub

    <Fact>
    Public Sub SymeMexSearch_IsAnsweredThroughTheRegistryChannel()
        ' SymeMex mode (its flag under HKLM) makes a new Application start the two channels.
        Dim oFlag As RegistryKey = Registry.LocalMachine.CreateSubKey(clsRegistry.SYMEMEX_REG_KEY)
        Dim oSymeMex As Application
        oFlag.SetValue("TMC_Use_braraVio", "1")
        Try
            oSymeMex = New Application()
        Finally
            oFlag.DeleteValue("TMC_Use_braraVio")
            oFlag.Close()
        End Try
        PhoneFixture.UseDatabase(oSymeMex, f.Db)

        Dim oReplies As New BlockingCollection(Of String)
        Dim oClient As New AppConnector.clsMain
        AddHandler oClient.OnCallback, Sub(s) oReplies.Add(s)
        oClient.Init("TB", "peldeVexTB", Nothing, "")
        oClient.Send("SEARCH[&]0301234567")
        oClient.Send("SEARCH[&]HELP ME")

        Dim sReply As String = Nothing, sReply2 As String = Nothing
        oReplies.TryTake(sReply, 10000)
        oReplies.TryTake(sReply2, 10000)
        ' clsMain has no stop of its own: its polling loops end on their flag, before the test
        ' domain is unloaded (an aborted loop reports the abort in a message box).
        For Each oChannel As AppConnector.clsMain In {oClient, oSymeMex.symemexConnector, oSymeMex.telibookConnector}
            GetType(AppConnector.clsMain).GetField("bStopThread", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(oChannel, True)
        Next
        Thread.Sleep(1000)
        Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\SymeMex\Client\AppConnector", False)

        Assert.Equal("RESEARCH[&]0301234567[&]Meyer Haustechnik GmbH", sReply)
        ' A number with letters is not searched.
        Assert.Equal("RESEARCH[&]HELP ME[&]NOTFOUND", sReply2)
    End Sub

    <Fact>
    Public Sub LegacySettings_KeptOnTheMachine_KeepTheirLineAfterTheConversion()
        ' The settings of an older version: plain values under the phone's key and no TypeD key
        ' yet; the connection settings were kept on the machine (SaveInDBFlag 0).
        Dim oTypeD As RegistryKey = Registry.CurrentUser.OpenSubKey(clsRegistry.PHONE_REG_KEY_D)
        Dim oSaved As Dictionary(Of String, Object) = oTypeD.GetValueNames().ToDictionary(Function(n) n, Function(n) oTypeD.GetValue(n))
        oTypeD.Close()
        Registry.CurrentUser.DeleteSubKey(clsRegistry.PHONE_REG_KEY_D)
        Dim oRoot As RegistryKey = Registry.CurrentUser.CreateSubKey(clsRegistry.PHONE_REG_KEY)
        Dim oConfiguration As New clsConfiguration
        Try
            oRoot.SetValue("PELDEVEX_UserSettings.PELDEVEX_SaveInDBFlag", "0")
            oRoot.SetValue("PELDEVEX_UserSettings.PELDEVEX_LineName", "SolsaNor line 2")
            oConfiguration.Read()
        Finally
            oRoot.DeleteValue("PELDEVEX_UserSettings.PELDEVEX_SaveInDBFlag")
            oRoot.DeleteValue("PELDEVEX_UserSettings.PELDEVEX_LineName")
            oRoot.Close()
            oTypeD = Registry.CurrentUser.CreateSubKey(clsRegistry.PHONE_REG_KEY_D)
            For Each oValue As KeyValuePair(Of String, Object) In oSaved
                oTypeD.SetValue(oValue.Key, oValue.Value)
            Next
            oTypeD.Close()
        End Try

        ' The line that the options dialog and the start read back.
        Assert.Equal("SolsaNor line 2", oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_LineName", ""))
    End Sub

    <Fact>
    Public Sub Options_LetTheAdminAddASearchRule_WithNoRuleSelected()
        Dim oForm As New frmOptions With {.m_Db = True, .m_DbAdmin = True}
        oForm.Show()
        Try
            ' On the search tab the admin selects a rule, then clicks an empty area of the list.
            oForm.OptionTabControl.SelectedTab = oForm.tpSearch
            oForm.lvSearch.Items(0).Selected = True
            oForm.lvSearch.Items(0).Selected = False
            Assert.True(oForm.SearchNew_Button.Enabled)
        Finally
            oForm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub Forward_OnATransferLine_HandsTheConnectedCallOverToTheNumberGiven()
        ' What the window's Forward does for a connected call, after the number dialog: a call to the
        ' number given (the device holds the first one for the transfer), then the transfer.
        Dim oPhone As clsPhoneFunctions = f.App.oPhoneFunctions
        Dim oAdded As New List(Of clsPhoneFunctions.sCall)
        Dim oRemoved As New List(Of String)
        Dim oAdd As clsPhoneFunctions.CallAddEventHandler = Sub(c) oAdded.Add(c)
        Dim oRemove As clsPhoneFunctions.CallRemovedEventHandler = Sub(c) oRemoved.Add(c.sId)
        AddHandler oPhone.CallAdd, oAdd
        AddHandler oPhone.CallRemoved, oRemove
        Assert.True(oPhone.CloseLine())
        Try
            Assert.True(oPhone.Line_Open_And_Properties_Read("SolsaNor line 3"))
            Assert.True(oPhone.LineMakeCall("0301234567", "0301234567"))
            Assert.True(oPhone.LineMakeCall("0301234599", "0301234599"))
            Assert.True(f.App.oActiveCalls.IsTransferPossible)
            Assert.True(oPhone.LineTransferCall(oAdded(0).sId))
        Finally
            RemoveHandler oPhone.CallAdd, oAdd
            RemoveHandler oPhone.CallRemoved, oRemove
            oPhone.CloseLine()
            oPhone.Line_Open_And_Properties_Read("SolsaNor line 1")
        End Try

        Assert.Equal({"0301234567", "0301234599"}, oAdded.Select(Function(c) c.sCalledPhoneNum))
        ' Both calls have left the line: the caller now speaks with the number given.
        Assert.Equal(oAdded.Select(Function(c) c.sId).OrderBy(Function(k) k), oRemoved.OrderBy(Function(k) k))
    End Sub

    <Fact>
    Public Sub MakeCall_IsRefused_WithoutAnOpenLine_AndForANumberWithLetters()
        ' The number's letters are dropped: nothing is left to dial, and the device refuses it.
        Dim nCalls As Integer = f.App.Calls.Count
        Assert.False(f.App.MakeCall("HELP ME"))
        Assert.Equal(nCalls, f.App.Calls.Count)

        Assert.True(f.App.oPhoneFunctions.CloseLine())
        Try
            Assert.False(f.App.ReadyForMakeCall("0301234567"))
            Assert.False(f.App.MakeCall("0301234567"))
        Finally
            f.App.oPhoneFunctions.Line_Open_And_Properties_Read("SolsaNor line 1")
        End Try
    End Sub

    <Fact>
    Public Sub JournalLimit_StopsAtTheRowOfACallStillOn()
        ' A limit of 0 while a call is on: the older rows go; the active call's row cannot be deleted.
        Dim oConf As clsConfiguration = f.App.oConfiguration
        Dim sFlag As String = oConf.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_RecordLimitFlag", "1")
        Dim sLimit As String = oConf.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_RecordLimit", "100")
        oConf.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_RecordLimitFlag", "1")
        oConf.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_RecordLimit", "0")
        Dim oTrim As New Thread(Sub() GetType(frmMain).GetMethod("CheckLimit", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f.App.mainForm, Nothing)) With {.IsBackground = True}
        Try
            Assert.True(f.App.MakeCall("0301234567"))
            oTrim.Start()
            Assert.True(oTrim.Join(10000), "CheckLimit did not return")
            Assert.Equal(1, f.App.mainForm.LVProtocol.Items.Count)
        Finally
            If oTrim.IsAlive Then oTrim.Abort()
            f.App.DropCall()
            oConf.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_RecordLimitFlag", sFlag)
            oConf.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_RecordLimit", sLimit)
        End Try
    End Sub

End Class
