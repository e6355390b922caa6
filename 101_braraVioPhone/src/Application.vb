' Exposes the phone component to COM clients and wires its parts together when it is constructed.
' The configuration's SymeMex flag and the CTI hide check choose the mode. Visible mode has the
' main form and TAPI call tracking; hidden mode has only language texts and the database. In
' visible mode, call events flow from oPhoneFunctions to oActiveCalls to oProtocolCalls and end as
' list updates in mainForm, with list keys written back so both collections can address the same
' call. In SymeMex mode, two connector objects deliver delimited text commands that are dispatched
' to save, note, lookup and dialing routines, and replies go back over the same connector. Most
' public members return a neutral value when oDatabase reports a version mismatch, and nearly all
' members log exceptions through modError.ErrorAction instead of letting them reach the caller;
' the first instance is kept in the shared myApp, and a CTI client exchange, when enabled, is
' started last.
Imports System.Runtime.InteropServices


''' <summary>
''' ComClass exposes the public members to COM under the three GUIDs below, so registrations and COM
''' clients built against the class depend on these values staying fixed.
''' </summary>
<ComClass(Application.ClassId, Application.InterfaceId, Application.EventsId)> Public Class Application
    Implements IbraraVioFunctionalityForCTIClient

    Public Const ClassId As String = "C6E409E8-687F-44B9-8F80-210D47D9DB5D"
    Public Const InterfaceId As String = "58A68094-1BAA-4E08-BA33-5E19C20F38D9"
    Public Const EventsId As String = "BFDE22F0-0554-4821-BA7A-A4805C4EE1CA"

#Region " Interface variables "

    ''' <summary>
    ''' ComVisible(False) keeps these members out of the interface that ComClass generates, so COM
    ''' clients see only the public properties and functions.
    ''' </summary>
    <ComVisible(False)> Private Const gcMod As String = "Application"
    <ComVisible(False)> Private mVisible As Boolean
    <ComVisible(False)> Private mConnected As Boolean
    <ComVisible(False)> Private mStandalone As Boolean
    ''' <summary>
    ''' Bound to mainForm.ChangeCallName in VisibleMode_Initialize and run on mainForm's thread by
    ''' oProtocolCalls_ChangeName; it stays Nothing outside visible mode.
    ''' </summary>
    <ComVisible(False)> Private DelegateForSearhThread As delChangeCallName
    ''' <summary>
    ''' Created only when clsCTI_Client_DataExchange.Check_Enabled is True; otherwise it stays
    ''' Nothing and starting or stopping the exchange is skipped.
    ''' </summary>
    Private oCTI_Client_DataExchange As clsCTI_Client_DataExchange
    ''' <summary>
    ''' Search helper bound to oDatabase.SearchContact; while it is Nothing, CTI client searches
    ''' return an empty string.
    ''' </summary>
    Private oSearch As clsSearch

#End Region

#Region " Variables "

    ''' <summary>
    ''' Mirrors the bbtnCloseLine flag from the last SetEnable event; it is False until the first
    ''' such event arrives.
    ''' </summary>
    <ComVisible(False)> Friend mLineOpen As Boolean
    ''' <summary>
    ''' Created only by VisibleMode_Initialize; in SymeMex and hide modes it stays Nothing, which is
    ''' why most members skip it when mSymeMex is set.
    ''' </summary>
    <ComVisible(False)> Friend mainForm As frmMain = Nothing
    <ComVisible(False)> Friend oConfiguration As clsConfiguration

    ''' <summary>
    ''' These three WithEvents fields form the visible-mode call chain; all are Nothing in the other
    ''' modes, so their handlers never fire there.
    ''' </summary>
    <ComVisible(False)> Friend WithEvents oPhoneFunctions As clsPhoneFunctions
    <ComVisible(False)> Friend WithEvents oProtocolCalls As Calls
    <ComVisible(False)> Friend WithEvents oActiveCalls As clsActiveCalls
    ''' <summary>
    ''' Language texts; HideMode_Initialize creates them, and the SymeMex message boxes and
    ''' MakeCall's warning read from them.
    ''' </summary>
    <ComVisible(False)> Friend Lang As clsLang
    ''' <summary>
    ''' Created with the instance, before New runs its setup steps, so every initialization step and
    ''' the search delegate can use it.
    ''' </summary>
    <ComVisible(False)> Friend oDatabase As New clsDbSql
    ''' <summary>
    ''' Set from the configuration's registry flag in Configuration_Create_And_Initialize; it stays
    ''' False if reading the flag fails.
    ''' </summary>
    <ComVisible(False)> Friend mSymeMex As Boolean = False
    <ComVisible(False)> Friend testForm As frmTest = Nothing
    <ComVisible(False)> Friend noteForm As frmNote = Nothing
    <ComVisible(False)> Friend internallistForm As frmCall = Nothing
    ''' <summary>
    ''' Gates both creating testForm in the Visible setter and writing through LogToTestForm.
    ''' </summary>
    <ComVisible(False)> Friend mTestForm As Boolean = False
    ''' <summary>
    ''' Field separator for connector messages in both directions. Split treats the whole
    ''' three-character string as one separator, so SEARCH[&amp;]0301234 gives the parts SEARCH and
    ''' 0301234.
    ''' </summary>
    <ComVisible(False)> Friend mDelimiter As String = "[&]"

#End Region

#Region " Delegate "

    ''' <summary>
    ''' The signature matches mainForm.ChangeCallName so the delegate can be passed to
    ''' Control.Invoke.
    ''' </summary>
    Private Delegate Sub delChangeCallName(ByVal c As TheCall)

#End Region

#Region " Interface implementation "

#Region " Property "

    ''' <summary>
    ''' In SymeMex mode oProtocolCalls, oActiveCalls and mainForm are never created (see
    ''' VisibleMode_Initialize). That is why the properties return a default value in that mode
    ''' instead of touching them.
    ''' </summary>
    Public ReadOnly Property Calls() As Calls
        Get
            ' Nothing also comes back on a version mismatch, on any exception, and in hide mode,
            ' where oProtocolCalls was never created; callers must handle Nothing.
            Try
                If mSymeMex Then
                    Return Nothing
                End If
                If Not oDatabase.IsVersionOk Then
                    Return Nothing
                End If
                Return oProtocolCalls
            Catch ex As Exception
                modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
                Return Nothing
            End Try
        End Get
    End Property

    Public ReadOnly Property Connected() As Boolean
        Get
            ' Delegates to oActiveCalls.IsConnectedCall. In hide mode oActiveCalls is Nothing, so
            ' the access throws, and the catch logs it and returns False.
            Try
                If mSymeMex Then
                    Return False
                End If
                If Not oDatabase.IsVersionOk Then
                    Return False
                End If
                Return oActiveCalls.IsConnectedCall
            Catch ex As Exception
                modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
                Return False
            End Try
        End Get
    End Property

    Public ReadOnly Property Database() As braraVio.Interop.DbServer.Database
        Get
            ' Unlike Calls there is no SymeMex check: the database handle is returned in every
            ' mode once the version check passes.
            Try
                If Not oDatabase.IsVersionOk Then
                    Return Nothing
                End If
                Return oDatabase.GetDB
            Catch ex As Exception
                modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Outside SymeMex mode readiness follows mLineOpen. In SymeMex mode it means only that a
    ''' process with "symemex" in its name is running.
    ''' </summary>
    Public ReadOnly Property ReadyForMakeCall(ByVal bstrNumber As String) As Boolean
        Get
            ' The version check wins over both modes: a mismatch reports not ready even when the
            ' line is open or SymeMex runs.
            Try
                If Not oDatabase.IsVersionOk Then
                    Return False
                End If
                If Not mSymeMex Then
                    Return mLineOpen
                Else
                    Return IsSymeMex()
                End If
            Catch ex As Exception
                modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
                Return False
            End Try
        End Get
    End Property

    ''' <summary>
    ''' A plain flag with no side effects; only the Visible setter reads it, to choose a modal
    ''' dialog (True) over a form-manager window (False).
    ''' </summary>
    Public Property Standalone() As Boolean
        Get
            Try
                Return mStandalone
            Catch ex As Exception
                modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
                Return False
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                mStandalone = Value
            Catch ex As Exception
                modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
            End Try
        End Set
    End Property

    Public Property Visible() As Boolean
        Get
            ' The getter reads mainForm.Visible directly rather than mVisible, so it reports the
            ' form's actual state.
            Try
                If mSymeMex Then
                    Return False
                End If
                If Not oDatabase.IsVersionOk Then
                    Return False
                End If
                Return mainForm.Visible
            Catch ex As Exception
                modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
                Return False
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                ' Showing has four cases. Standalone with SymeMex re-reads the configuration and,
                ' in test mode, opens a new test form modally. Standalone without SymeMex shows
                ' mainForm modally and blocks until it closes. Embedded with SymeMex re-reads the
                ' configuration and opens at most one modeless test form. Embedded without SymeMex
                ' hands mainForm to the form manager.
                If Value Then
                    If oDatabase.IsVersionOk Then
                        If Standalone Then
                            If mSymeMex Then
                                oConfiguration.Read()
                                If myApp.mTestForm Then
                                    myApp.testForm = New frmTest
                                    myApp.testForm.ShowDialog()
                                End If
                            Else
                                mainForm.ShowDialog()
                            End If
                        Else
                            If mSymeMex Then
                                oConfiguration.Read()
                                If myApp.mTestForm AndAlso myApp.testForm Is Nothing Then
                                    myApp.testForm = New frmTest
                                    myApp.testForm.Show()
                                End If
                            Else
                                ShowMainForm()
                            End If
                        End If
                    End If
                Else
                    ' Hiding touches mainForm only outside SymeMex mode, where it may exist.
                    If Not mSymeMex Then
                        mainForm.Hide()
                    End If
                End If
                ' mVisible records the requested value even when the version check kept anything
                ' from being shown.
                mVisible = Value
            Catch ex As Exception
                modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
            End Try
        End Set
    End Property

#End Region

#Region " Function "

    ''' <summary>
    ''' Empty numbers and version mismatches return False without dialing. In SymeMex mode the
    ''' number goes to the SymeMex client as a MAKECALL message, and a False result also shows a
    ''' warning. Otherwise the number is converted to its clip form and then its TAPI form;
    ''' SetOutPrefix gets both the converted and the original string, and LineMakeCall dials the
    ''' converted one with the original passed along.
    ''' </summary>
    Public Function MakeCall(ByVal bstrNumber As String) As Boolean
        Try
            If Not oDatabase.IsVersionOk Then
                Return False
            End If
            If bstrNumber <> "" Then
                If mSymeMex Then
                    ' SymeMexMakeCall returns False only when no SymeMex process runs or sending
                    ' throws; a number that cleans to nothing still returns True and shows no
                    ' warning.
                    MakeCall = SymeMexMakeCall(bstrNumber)
                    If Not MakeCall Then
                        modTools.WarningMessage(Lang.Text(72, "Windows Telephony could not complete the required operation."))
                    End If
                Else
                    Dim sNumber As String
                    sNumber = GetNumber_TapiFromClip(GetNumber_ClipFromString(bstrNumber, True, False))
                    SetOutPrefix(sNumber, bstrNumber)
                    MakeCall = oPhoneFunctions.LineMakeCall(sNumber, bstrNumber)
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
            Return False
        End Try
    End Function

    Public Function DropCall() As Boolean
        Try
            If Not oDatabase.IsVersionOk Then
                Return False
            End If
            ' In SymeMex mode nothing is dropped, and the function ends with its default value,
            ' False.
            If Not mSymeMex Then
                Return oPhoneFunctions.LineDropCall("")
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
            Return False
        End Try
    End Function

    Public Function OpenDatabase( _
                ByVal bstrFileName As String, _
                ByVal bstrUserName As String, _
                ByVal bstrPassword As String) As Boolean
        Dim bResult As Boolean = False
        Try
            If Not oDatabase.IsVersionOk Then
                Return False
            End If
            ' Dir returns an empty string when nothing matches, so a missing file returns False
            ' without calling OpenDatabase. Dir also matches wildcard patterns, so a pattern that
            ' fits some file passes this test.
            If Dir(bstrFileName) <> "" Then
                bResult = oDatabase.OpenDatabase(bstrFileName, bstrUserName, bstrPassword)
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
            Return False
        End Try
        Return bResult
    End Function

    Public Function OpenDatabaseDlg( _
                ByVal bstrFileName As String, _
                ByVal bstrUserName As String, _
                ByVal bstrPassword As String) As Boolean
        Try
            Dim bResult As Boolean

            If Not oDatabase.IsVersionOk Then
                Return False
            End If
            ' The dialog gets the path and credentials as starting values and reports its own
            ' outcome in m_bResult, which is read before the form is disposed; the DialogResult of
            ' ShowDialog is not consulted.
            Dim frm As New frmOpenDatabaseDlg
            frm.m_sPath = bstrFileName
            frm.m_sUser = bstrUserName
            frm.m_sPwd = bstrPassword
            frm.ShowDialog()
            bResult = frm.m_bResult
            frm.Dispose()
            Return bResult
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
            Return False
        End Try
    End Function

    Public Function UseDatabase(ByVal pDatabase As braraVio.Interop.DbServer.Database) As Boolean
        Try
            If Not oDatabase.IsVersionOk Then
                Return False
            End If
            ' True here only means InitDB returned without throwing; any exception gives False.
            oDatabase.InitDB(pDatabase)
            UseDatabase = True

        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
            Return False
        End Try
    End Function

    Public Function SaveBeforeClose() As Boolean
        Try
            If Not oDatabase.IsVersionOk Then
                Return False
            End If
            ' SymeMex mode has no main form, so only the configuration is saved. Otherwise
            ' SaveBeforeHide runs only when the window is visible and not minimized, and
            ' SaveBeforeClose runs in both cases; True means none of these threw.
            If mSymeMex Then
                myApp.oConfiguration.Save()
            Else
                If mainForm.WindowState <> FormWindowState.Minimized And _
                        mainForm.Visible Then
                    mainForm.SaveBeforeHide()
                End If
                mainForm.SaveBeforeClose()
            End If
            SaveBeforeClose = True
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
            Return False
        End Try
    End Function

    Public Function CompleteNumber(ByVal sNumber As String) As String
        Try
            ' Applies the same clip conversion, with the same flags, that MakeCall uses as its
            ' first step; on an exception the input comes back unchanged, so callers always get a
            ' string.
            Return GetNumber_ClipFromString(sNumber, True, False)
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
            Return sNumber
        End Try
    End Function

#End Region

#End Region

#Region " Construction "

    Public Sub New()
        MyBase.New()
        Try
            ' Only the first instance becomes myApp. Later instances still run every setup step,
            ' but steps that go through myApp, such as HideMode_Initialize, change the first
            ' instance's fields.
            If myApp Is Nothing Then
                myApp = Me
            End If
            ' Configuration comes first because it sets mSymeMex, which decides the UI mode and
            ' whether connectors start. The CTI exchange starts last: it is passed Me and searches
            ' through oDatabase. Each step logs its own errors, so a failed step does not stop the
            ' later ones.
            Configuration_Create_And_Initialize()
            UserInterface_And_Provider_Initialize()
            LoadNumberListXml()
            SymeMex_Connections_Start()
            CTI_Client_DataExchange_Create_And_Start()

        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
    End Sub

    Private Sub Configuration_Create_And_Initialize()
        Try
            ' If the configuration cannot be created or read, mSymeMex keeps its initial False and
            ' the component starts in a non-SymeMex mode.
            oConfiguration = New clsConfiguration
            mSymeMex = oConfiguration.GetSymeMexRegistryFlag
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
    End Sub

    Private Sub UserInterface_And_Provider_Initialize()
        Try
            ' SymeMex mode makes peldeVex_Visible_Check return False, so it also goes through
            ' HideMode_Initialize; the visible objects exist only when neither SymeMex nor hide
            ' mode applies.
            If peldeVex_Visible_Check() Then
                VisibleMode_Initialize()
            Else
                HideMode_Initialize()
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
    End Sub

    Private Sub VisibleMode_Initialize()
        Try
            ' mainForm must exist before the delegate is bound, because AddressOf captures that
            ' form instance. Init runs last, after the WithEvents assignments have wired the
            ' handlers and all three chain objects exist, so any event it raises finds its
            ' targets. If a creation throws, the remaining fields stay Nothing.
            oPhoneFunctions = New clsPhoneFunctions
            oActiveCalls = New clsActiveCalls
            oProtocolCalls = New Calls
            mainForm = New frmMain
            DelegateForSearhThread = New delChangeCallName(AddressOf mainForm.ChangeCallName)
            oPhoneFunctions.Init()
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
    End Sub

    Private Sub HideMode_Initialize()
        Try
            ' Language texts are loaded only in this path, and the database is opened right away
            ' only when oDatabase.bStartLocal is set.
            myApp.Lang = New clsLang
            myApp.Lang.init()
            If myApp.oDatabase.bStartLocal Then
                myApp.oDatabase.Open()
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
    End Sub

    Private Function peldeVex_Visible_Check() As Boolean
        Dim _result As Boolean = False
        Try
            ' Both operands of And are evaluated, so Check_Hide is called even in SymeMex mode.
            ' The main form is used only when neither SymeMex mode nor hide mode applies.
            If Not mSymeMex And Not clsCTI_Client_DataExchange.Check_Hide Then
                _result = True
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
        Return _result
    End Function

    Private Sub SymeMex_Connections_Start()
        Try
            If mSymeMex Then
                ' There are two separate channels. symemexConnector handles calls, notes, records
                ' and configuration; telibookConnector answers number lookups.
                symemexConnector = New AppConnector.clsMain
                symemexConnector.Init("peldeVexTMC", "TMC", Nothing, "")
                telibookConnector = New AppConnector.clsMain
                telibookConnector.Init("peldeVexTB", "TB", Nothing, "")
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
    End Sub


    Friend Function GetUserName() As String
        Try
            ' Prefers the database user when a database is in use, then the Windows user from
            ' My.User.Name, and falls back to AllUsers when that name is empty; an exception
            ' yields an empty string.
            If oDatabase.IsDb Then
                Return oDatabase.GetUserName()
            ElseIf "" = My.User.Name Then
                Return "AllUsers"
            Else
                Return My.User.Name
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
            Return ""
        End Try
    End Function

#End Region

#Region " Form managment: "

    ''' <summary>
    ''' Nothing until the first StartForm call and reset to Nothing when its message loop ends, so
    ''' the next call builds a fresh manager.
    ''' </summary>
    Private WithEvents frmManager As FormManager

    Private Sub ShowMainForm()
        StartForm(mainForm)
    End Sub

    ''' <summary>
    ''' The first call hands the form to a new FormManager; while that manager exists, later calls
    ''' only ask it to show the form again. StartForm has no error handler of its own, so exceptions
    ''' reach the Visible setter, which logs them.
    ''' </summary>
    Private Sub StartForm(ByVal frm As Form)

        If IsNothing(frmManager) Then
            frmManager = New FormManager(frm)
        Else
            ' NOTE: comment the next line out if you want only a single instance
            ' of a form
            frmManager.ShowForm(frm)
        End If
    End Sub

    Private Sub frmManager_MessageLoopExit() Handles frmManager.MessageLoopExit
        frmManager = Nothing
    End Sub

#End Region

#Region " Event PhoneFunctions "

    ''' <summary>
    ''' Start of the visible-mode chain: each call record reported by oPhoneFunctions becomes an
    ''' entry in oActiveCalls, whose own CallAdd event then adds it to oProtocolCalls.
    ''' </summary>
    Private Sub oPhoneFunctions_CallAdd(ByVal sctCall As clsPhoneFunctions.sCall) Handles oPhoneFunctions.CallAdd
        Try
            oActiveCalls.Add(sctCall)
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
    End Sub

    Private Sub oPhoneFunctions_CallChanged(ByVal sctCall As clsPhoneFunctions.sCall) Handles oPhoneFunctions.CallChanged
        Try
            oActiveCalls.ChangeStatus(sctCall)
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
    End Sub

    Private Sub oPhoneFunctions_CallRemoved(ByVal sctCall As clsPhoneFunctions.sCall) Handles oPhoneFunctions.CallRemoved
        Try
            ' Removal is keyed by the phone-level id sId, not by a list key.
            oActiveCalls.RemoveByPhoneId(sctCall.sId)
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
    End Sub

    ''' <summary>
    ''' mLineOpen takes the bbtnCloseLine flag; ReadyForMakeCall reports it outside SymeMex mode.
    ''' </summary>
    Private Sub oPhoneFunctions_SetEnable() Handles oPhoneFunctions.SetEnable
        Try
            mLineOpen = oPhoneFunctions.sctSetEnable.bbtnCloseLine
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
    End Sub

#End Region

#Region " Event ActiveCalls "

    ''' <summary>
    ''' Second link of the chain; oProtocolCalls answers with its own CallAdd event, handled further
    ''' down.
    ''' </summary>
    Private Sub oActiveCalls_CallAdd(ByVal oCall As clsActiveCall) Handles oActiveCalls.CallAdd
        Try
            oProtocolCalls.Add(oCall)
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
    End Sub

    Private Sub oActiveCalls_CallChangeStatus(ByVal oCall As clsActiveCall) Handles oActiveCalls.CallChangeStatus
        Try
            oProtocolCalls.ChangeStatus(oCall)
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
    End Sub

    ''' <summary>
    ''' Both list keys are passed on so oProtocolCalls can find its entry; errors in this handler
    ''' are dropped without logging.
    ''' </summary>
    Private Sub oActiveCalls_CallRemove(ByVal sPhoneId As String, ByVal sActiveListKey As String, ByVal sProtocolListKey As String) Handles oActiveCalls.CallRemove
        Try
            oProtocolCalls.Remove(sPhoneId, sActiveListKey, sProtocolListKey)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Duration ticks reach mainForm through oProtocolCalls' ChangeDelay event.
    ''' </summary>
    Private Sub oActiveCalls_DurationChange(ByVal oCall As clsActiveCall) Handles oActiveCalls.DurationChange
        Try
            oProtocolCalls._ChangeDelay(oCall)
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
    End Sub

    ''' <summary>
    ''' Name changes reach mainForm through oProtocolCalls_ChangeName; errors in this handler are
    ''' dropped without logging.
    ''' </summary>
    Private Sub oActiveCalls_NameChange(ByVal oCall As clsActiveCall) Handles oActiveCalls.NameChange
        Try
            oProtocolCalls._ChangeName(oCall)
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region " Event ProtocolCalls "


    Private Sub oProtocolCalls_CallAdd(ByVal oCall As TheCall) Handles oProtocolCalls.CallAdd
        Try
            ' The key that oProtocolCalls assigned is written back to the active call under its
            ' active key, which lets a later CallRemove carry both keys; the row is added to
            ' mainForm only after that.
            oActiveCalls.ChangeProtocolKey(oCall.EX_ActiveListKey, oCall.EX_ProtocolListKey)
            mainForm.AddCall(oCall)
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike oProtocolCalls_ChangeName, these handlers call mainForm directly on the thread that
    ''' raised the event.
    ''' </summary>
    Private Sub oProtocolCalls_CallChangedStatus(ByVal oCall As TheCall) Handles oProtocolCalls.CallChangedStatus
        Try
            mainForm.ChangeCallStatus(oCall)
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
    End Sub

    Private Sub oProtocolCalls_CallDisconnected(ByVal oCall As TheCall) Handles oProtocolCalls.CallDisconnected
        Try
            mainForm.ChangeCallToDisconnected(oCall)
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
    End Sub

    Private Sub oProtocolCalls_ChangeDelay(ByVal oCall As TheCall) Handles oProtocolCalls.ChangeDelay
        Try
            mainForm.ChangeCallTimerTick(oCall)
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
    End Sub

    Private Sub oProtocolCalls_ChangeName(ByVal oCall As TheCall) Handles oProtocolCalls.ChangeName
        Try
            ' Invoke runs mainForm.ChangeCallName on the thread that owns the form and waits for
            ' it to finish, so a name found on a search thread still updates the form from its own
            ' thread.
            mainForm.Invoke(DelegateForSearhThread, oCall)
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
    End Sub

#End Region

#Region " Test mode "

    Friend Sub LogToTestForm(ByVal sMsg As String)
        Try
            ' Writes happen only in test mode and only once testForm exists; And evaluates both
            ' sides, which does no harm here because neither side dereferences testForm.
            If Not testForm Is Nothing And mTestForm Then
                testForm.LogLine(sMsg)
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
    End Sub

#End Region

#Region " Symemexconnector "

    ''' <summary>
    ''' Both connectors are created only in SymeMex mode; WithEvents routes each one's OnCallback to
    ''' its own handler below.
    ''' </summary>
    <ComVisible(False)> Friend WithEvents symemexConnector As AppConnector.clsMain
    <ComVisible(False)> Friend WithEvents telibookConnector As AppConnector.clsMain

    Private Sub telibookConnector_OnCallback(ByVal sMsg As String) Handles telibookConnector.OnCallback
        Try
            ' Only SEARCH is handled, and other commands are ignored. For SEARCH[&]0301234 the
            ' reply is RESEARCH[&]0301234[&] followed by the found name, or NOTFOUND. A message
            ' without a second field throws on sPart(1), which is logged, and no reply is sent.
            Dim sPart() As String = Split(sMsg, mDelimiter)
            Dim sSend As String
            Select Case sPart(0)
                Case "SEARCH"
                    LogToTestForm(sMsg)
                    sSend = SearchForSymeMex(sPart(1))
                    sSend = "RESEARCH" & mDelimiter & sPart(1) & mDelimiter & sSend
                    telibookConnector.Send(sSend)
                    LogToTestForm(sSend)
            End Select
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
    End Sub

    Private Sub symemexConnector_OnCallback(ByVal sMsg As String) Handles symemexConnector.OnCallback
        'Example: ADDNOTE|ExternalPhoneNo|CallerName|InternaPhoneNo|InternaName|BeginTime|ConnectedTime|NoteTitle|NoteBody
        Dim sInternalName As String = ""
        Try
            ' Commands are told apart by the first field, and unknown commands are ignored. A
            ' message with too few fields throws on the missing index, which is logged, and no
            ' reply is sent.
            Dim sPart() As String = Split(sMsg, mDelimiter)
            Dim sSend As String
            Select Case sPart(0)
                Case "SAVE"
                    LogToTestForm(sMsg)
                    ' SAVE carries fields 1 to 9 in SaveSymeMexRecord's parameter order and a tag
                    ' in field 10, which comes back unchanged in SAVED so the client can match the
                    ' reply. A failed or cancelled save shows a message box and sends nothing.
                    If SaveSymeMexRecord(sPart(1), sPart(2), sPart(3), sPart(4), sPart(5), sPart(6), sPart(7), sPart(8), sPart(9)) Then
                        sSend = "SAVED" & mDelimiter & sPart(10)
                        symemexConnector.Send(sSend)
                        LogToTestForm(sSend)
                    Else
                        MsgBox(myApp.Lang.Text(66, "Call data could not be saved."), MsgBoxStyle.Information)
                    End If
                Case "ADDNOTE"
                    LogToTestForm(sMsg)
                    Dim sNoteTitle As String = ""
                    Dim sNoteBody As String = ""
                    ' ADDNOTE has one more field than SAVE: field 10 is the saved flag and field
                    ' 11 the tag. When the note dialog is confirmed and the flag is not 1, the
                    ' edited title and body go back in ADDEDNOTE. If the GoToSave setting (default
                    ' 1) is 1, the call is then saved with the new note and SAVED is sent with the
                    ' same tag. Confirming a note for a call flagged as saved sends nothing.
                    If AddNote(sPart(1), sPart(2), sPart(3), sPart(4), sPart(5), sPart(6), sPart(7), sPart(8), sPart(9), sPart(10), sNoteTitle, sNoteBody) Then
                        If sPart(10) <> "1" Then
                            sSend = "ADDEDNOTE" & mDelimiter & sNoteTitle & mDelimiter & sNoteBody & mDelimiter & sPart(11)
                            symemexConnector.Send(sSend)
                            LogToTestForm(sSend)
                            ' sSend briefly holds the setting value here before it is reused for
                            ' the reply.
                            sSend = myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_GoToSave", "1")
                            If sSend = "1" Then
                                LogToTestForm("PELDEVEX_UserSettings.PELDEVEX_GoToSave[=]1")
                                If SaveSymeMexRecord(sPart(1), sPart(2), sPart(3), sPart(4), sPart(5), sPart(6), sPart(7), sNoteTitle, sNoteBody) Then
                                    sSend = "SAVED" & mDelimiter & sPart(11)
                                    symemexConnector.Send(sSend)
                                    LogToTestForm(sSend)
                                Else
                                    MsgBox(myApp.Lang.Text(66, "Call data could not be saved."), MsgBoxStyle.Information)
                                End If
                            End If
                        End If
                    End If
                Case "INTERNALLIST"
                    LogToTestForm(sMsg)
                    ShowInternalList()
                Case "CONFIGURATION"
                    LogToTestForm(sMsg)
                    ShowInternalConfiguration()
                Case "GETINTERNALNAME"
                    LogToTestForm(sMsg)
                    sInternalName = GetInternalName(sPart(1))
                    ' A reply goes out only when an active incoming entry matches; otherwise the
                    ' client gets no answer, and only the test log notes it.
                    If sInternalName <> "" Then
                        sSend = "INTERNALNAME" & mDelimiter & sPart(1) & mDelimiter & sInternalName
                        symemexConnector.Send(sSend)
                        LogToTestForm(sSend)
                    Else
                        LogToTestForm("INTERNALNAME-NOTFOUND")
                    End If
                Case "SHOWRECORD"
                    LogToTestForm(sMsg)
                    ' SHOWRECORD needs four number fields after the command, even if some of them
                    ' are empty.
                    ShowRecord(sPart(1), sPart(2), sPart(3), sPart(4))
            End Select
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
    End Sub

    Private Function SymeMexMakeCall(ByVal sNumber As String) As Boolean
        ' Starts as True, so a number that cleans to nothing sends nothing and still counts as
        ' success; False comes only when no SymeMex process runs or something throws.
        Dim bResult As Boolean = True
        Try
            If IsSymeMex() Then
                'Bugfix C00005928
                Dim sCallNumber As String = sNumber.Replace(mDelimiter, "")
                sCallNumber = GetNumberStringExt(sCallNumber)
                sCallNumber = Trim(sCallNumber)
                If Len(sCallNumber) > 0 Then
                    sCallNumber = "MAKECALL" & mDelimiter & sCallNumber
                    symemexConnector.Send(sCallNumber)
                End If
            Else
                bResult = False
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
            bResult = False
        End Try
        Return bResult
    End Function

    Private Function IsSymeMex() As Boolean
        Dim bResult As Boolean = False
        Try
            For Each myProcess As Process In Process.GetProcesses()
                ' The match is a case-insensitive substring test on every running process name, so
                ' any process whose name contains "symemex" counts. The full process list is
                ' enumerated on each call.
                If myProcess.ProcessName.ToLower().Contains("symemex") Then
                    Return True
                End If
            Next
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
            bResult = False
        End Try
        Return bResult
    End Function

    Private Function SearchForSymeMex(ByVal sNumber As String) As String
        ' Always returns a non-empty string: NOTFOUND when the cleaned number is not numeric, when
        ' the search finds nothing, or when anything throws. Only the cleaned copy is tested with
        ' IsNumber; the search itself uses CompleteNumber of the uncleaned sTmp.
        Dim sName As String = "NOTFOUND"
        Dim sTmp As String
        Try
            sTmp = GetNumberStringExt(sNumber)
            If IsNumber(ClearNumber(sTmp)) Then
                LogToTestForm("CompleteNumber " & CompleteNumber(sTmp))
                sName = oDatabase.SearchNameLoop(CompleteNumber(sTmp), False)
            End If
            If sName = "" Then
                sName = "NOTFOUND"
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
            sName = "NOTFOUND"
        End Try
        Return sName
    End Function

    Private Function GetBeginTime(ByVal sBeginTime As String) As Date
        Try
            ' The text is an OLE Automation date: days since the OLE base date, with the time of
            ' day as a fraction, so a fractional part of .5 means noon. CDbl parses with the
            ' current culture, and on failure the default Date comes back.
            Return Date.FromOADate(CDbl(sBeginTime))
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
            Return Nothing
        End Try
    End Function

    Private Function GetConnectedTime(ByVal sBeginTime As String, ByVal sConnectedTime As String) As TimeSpan
        Try
            'NECESSARY BECAUSE SYMEMEX  WRITES CONNECTEDTIMESPAN INTO DB
            Return Date.FromOADate(CDbl(sBeginTime) + CDbl(sConnectedTime)) - GetBeginTime(sBeginTime)
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
    End Function

    Private Function GetIconIndex(ByVal sInbound As String, ByVal sConnectedTime As String) As String
        Try
            ' An inbound value of 1 gives icon index 16, and any other value gives 10.
            If sInbound = "1" Then
                Return "16"
            Else
                Return "10"
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
            Return ""
        End Try
    End Function

    Private Function GetInbound(ByVal sInbound As String) As Boolean
        Try
            If sInbound = "1" Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
            Return False
        End Try
    End Function

    Private Function GetWasConnected(ByVal sConnectedTime As String) As Boolean
        Try
            ' Any positive duration counts as connected: 0 gives False and 0.001 gives True; text
            ' that does not convert throws and gives False.
            If CType(sConnectedTime, Double) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
            Return False
        End Try
    End Function

    Private Function GetIsSaved(ByVal sIsSaved As String) As Boolean
        Try
            If sIsSaved = "1" Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
            Return False
        End Try
    End Function

    Private Function GetCallObject(ByVal sInbound As String, _
                            ByVal sExternalPhoneNo As String, _
                            ByVal sCallerName As String, _
                            ByVal sInternalPhoneNo As String, _
                            ByVal sInternalName As String, _
                            ByVal sBeginTime As String, _
                            ByVal sConnectedTime As String, _
                            ByVal sNoteTitle As String, _
                            ByVal sNoteBody As String, _
                            ByVal sIsSaved As String) As TheCall
        ' Builds a call record from the string fields of a SymeMex message. Each helper catches
        ' its own conversion errors and returns a default, so a bad time or flag gives a record
        ' with default values rather than Nothing. Nothing comes back only if creating TheCall or
        ' setting a property throws, and Outbound is always the opposite of Inbound.
        Try
            GetCallObject = Nothing
            GetCallObject = New TheCall
            GetCallObject.EX_BeginTime = GetBeginTime(sBeginTime)
            GetCallObject.EX_CallerName = sCallerName
            GetCallObject.EX_ConnectedTime = GetConnectedTime(sBeginTime, sConnectedTime)
            GetCallObject.EX_ExternalPhoneNo = sExternalPhoneNo
            GetCallObject.EX_IconIndex = GetIconIndex(sInbound, sConnectedTime)
            GetCallObject.EX_Inbound = GetInbound(sInbound)
            GetCallObject.EX_InternalName = sInternalName
            GetCallObject.EX_InternalPhoneNo = sInternalPhoneNo
            GetCallObject.EX_NoteBody = sNoteBody
            GetCallObject.EX_NoteTitle = sNoteTitle
            GetCallObject.EX_Outbound = Not (GetCallObject.EX_Inbound)
            GetCallObject.EX_WasConnected = GetWasConnected(sConnectedTime)
            GetCallObject.EX_IsSaved = GetIsSaved(sIsSaved)
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
            Return Nothing
        End Try
    End Function

    Private Function SaveData(ByVal oCall As TheCall) As Boolean
        Dim bSaved As Boolean = False
        Try
            ' Shows the save dialog with the call's ExternalPhoneNo as its starting search and
            ' writes the record only when the dialog closes with OK; a cancel returns False, just
            ' like a failed SaveRecord.
            Dim oForm As New frmSaveCall
            oForm.Help_Button.Visible = False
            oForm.m_sRecordToFind = oCall.ExternalPhoneNo
            If oForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                If oDatabase.SaveRecord(oCall, _
                        oForm.m_sTable, _
                        oForm.m_bDisplay, _
                                        oForm.m_sDisplayExp, _
                                        oForm.m_sDisplayVal, _
                                        oForm.m_sDisplayOid) Then
                    bSaved = True
                Else
                    bSaved = False
                End If
            End If
            ' The form is disposed and FreeMemory is called on both the OK and the cancel path.
            oForm.Dispose()
            oForm = Nothing
            FreeMemory()
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
            bSaved = False
        End Try
        Return bSaved
    End Function

#End Region

    Friend Function SaveSymeMexRecord(ByVal sInbound As String, _
                            ByVal sExternalPhoneNo As String, _
                            ByVal sCallerName As String, _
                            ByVal sInternalPhoneNo As String, _
                            ByVal sInternalName As String, _
                            ByVal sBeginTime As String, _
                            ByVal sConnectedTime As String, _
                            ByVal sNoteTitle As String, _
                            ByVal sNoteBody As String) As Boolean
        Dim bResult As Boolean = False
        Try
            ' The external number is completed with CompleteNumber before the record is built, and
            ' the saved flag is always passed as 0, so SymeMex records are built as unsaved.
            LogToTestForm("CompleteNumber " & CompleteNumber(sExternalPhoneNo))
            Dim oCall As TheCall = GetCallObject(sInbound, CompleteNumber(sExternalPhoneNo), sCallerName, sInternalPhoneNo, sInternalName, sBeginTime, sConnectedTime, sNoteTitle, sNoteBody, "0")
            If Not oCall Is Nothing Then
                bResult = SaveData(oCall)
            Else
                bResult = False
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
            bResult = False
        End Try
        Return bResult
    End Function

    Friend Function AddNote(ByVal sInbound As String, _
                            ByVal sExternalPhoneNo As String, _
                            ByVal sCallerName As String, _
                            ByVal sInternalPhoneNo As String, _
                            ByVal sInternalName As String, _
                            ByVal sBeginTime As String, _
                            ByVal sConnectedTime As String, _
                            ByVal sNoteTitle As String, _
                            ByVal sNoteBody As String, _
                            ByVal sIsSaved As String, _
                            ByRef sRefNoteTitle As String, _
                            ByRef sRefNoteBody As String) As Boolean
        Dim bResult As Boolean = False
        Try
            LogToTestForm("CompleteNumber " & CompleteNumber(sExternalPhoneNo))
            ' This builds the same record as SaveSymeMexRecord, but the saved flag comes from the
            ' message.
            Dim oCall As TheCall = GetCallObject(sInbound, CompleteNumber(sExternalPhoneNo), sCallerName, sInternalPhoneNo, sInternalName, sBeginTime, sConnectedTime, sNoteTitle, sNoteBody, sIsSaved)
            If Not oCall Is Nothing Then
                ' noteForm holds the dialog only while it is open and is cleared afterwards. The
                ' dialog works on oCall and may replace it; on OK the title and body are read back
                ' from the dialog's oCall into the ByRef arguments, which stay untouched on
                ' cancel.
                noteForm = New frmNote
                noteForm.oCall = oCall
                If noteForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    oCall = noteForm.oCall
                    sRefNoteTitle = oCall.EX_NoteTitle
                    sRefNoteBody = oCall.EX_NoteBody
                    bResult = True
                Else
                    bResult = False
                End If
                noteForm.Dispose()
                noteForm = Nothing
                FreeMemory()
            Else
                bResult = False
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
            bResult = False
        End Try
        Return bResult
    End Function

    Friend Sub ShowInternalList()
        Try
            Dim oForm As New frmCall
            If oForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' The chosen number is dialed through the SymeMex client, and its result is not
                ' checked.
                Call SymeMexMakeCall(oForm.Number)
            End If
            oForm.Dispose()
            oForm = Nothing
            FreeMemory()
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
    End Sub

    Friend Sub ShowInternalConfiguration()
        Try
            ' Trims the options dialog for SymeMex use. Without a database the search, user,
            ' database and incoming tabs are removed; the phone, TAPI and hotkey tabs are always
            ' removed, and several controls are hidden. The dialog's result is not read here.
            Dim oForm As New frmOptions
            oForm.m_Db = myApp.oDatabase.IsDb
            oForm.m_DbAdmin = myApp.oDatabase.IsDbAdmin
            oForm.Help_Button.Visible = False
            If Not myApp.oDatabase.IsDb Then
                oForm.OptionTabControl.TabPages.Remove(oForm.tpSearch)
                oForm.OptionTabControl.TabPages.Remove(oForm.tpUser)
                oForm.OptionTabControl.TabPages.Remove(oForm.tpDatabase)
                oForm.OptionTabControl.TabPages.Remove(oForm.tpIncoming)
            End If
            oForm.OptionTabControl.TabPages.Remove(oForm.tpPhone)
            oForm.OptionTabControl.TabPages.Remove(oForm.tpTapi)
            oForm.OptionTabControl.TabPages.Remove(oForm.tpHotKeys)
            oForm.cbUserDelete.Visible = False
            oForm.line.Visible = False
            oForm.cbLimit.Visible = False
            oForm.tbLimit.Visible = False
            oForm.lLimit.Visible = False
            oForm.cbNotifiIncoming.Visible = False
            oForm.cbKeepUntaken.Visible = False
            oForm.cbRestoreIncoming.Visible = False
            oForm.ShowDialog()
            oForm.Dispose()
            oForm = Nothing
            FreeMemory()
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
    End Sub

    Friend Function GetInternalName(ByVal sNumber As String) As String
        Dim sResult As String = ""
        Try
            ' Returns the name of the first incoming definition whose number equals sNumber
            ' exactly and whose activ field is 1; an inactive match is skipped and the search goes
            ' on. Example: entries 20 (inactive, Reception) and 20 (active, Office) give Office.
            ' No match, an empty list or an error give an empty string.
            Dim oIncomingList As Collection = myApp.oConfiguration.GetIncomingDef()
            If Not oIncomingList Is Nothing AndAlso oIncomingList.Count > 0 Then
                Dim rIncoming As clsConfiguration.rIncomingRecord
                For Each oObject As Object In oIncomingList
                    rIncoming = CType(oObject, clsConfiguration.rIncomingRecord)
                    If rIncoming.number = sNumber Then
                        If rIncoming.activ = "1" Then
                            sResult = rIncoming.name
                            Exit For
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
            sResult = ""
        End Try
        Return sResult
    End Function

#Region " Search_And_Try_Open_For_CTI_Client_With_Number "

    ''' <summary>
    ''' Entry point for the CTI client through IbraraVioFunctionalityForCTIClient; being Private, it
    ''' is reachable only through that interface. A null or empty number returns False at once.
    ''' Otherwise True means the search returned a non-empty result, and each search is written to
    ''' the debug log together with its result.
    ''' </summary>
    Private Function ContactNumber_Try_Open_In_braraVio_App(_sNumber As String) As Boolean Implements IbraraVioFunctionalityForCTIClient.ContactNumber_Try_Open_In_braraVio_App
        Dim _result As Boolean

        Dim sSearchResult As String = String.Empty
        Dim _ManagerName As String = String.Empty

        Try
            If String.IsNullOrEmpty(_sNumber) = True Then
                Return False
            End If

            sSearchResult = Search_And_Try_Open_For_CTI_Client(_sNumber)
            If sSearchResult <> "" Then
                _result = True
            End If
            WriteDebugLog(System.Reflection.MethodBase.GetCurrentMethod.Name & "; _sNumber=" & _sNumber & "; sSearchResult=" & sSearchResult)
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
        Return _result
    End Function

#End Region

#Region " ShowRecord "

    ''' <summary>
    ''' The four numbers are tried in order, and the first one that yields a name stops the search.
    ''' Each is cleaned and must be numeric. Nothing happens unless the SymeMex process runs.
    ''' </summary>
    Private Sub ShowRecord(ByVal sNumber01 As String, ByVal sNumber02 As String, ByVal sNumber03 As String, ByVal sNumber04 As String)
        Try
            ' sName is neither returned nor sent back. It only decides whether the next number is
            ' tried, and the work is left to SearchNameLoop, which is called here with True.
            If IsSymeMex() Then
                Dim sName As String = ""
                Dim sTmp As String
                If sNumber01 <> "" Then
                    sTmp = ClearNumber(sNumber01)
                    If IsNumber(sTmp) Then
                        LogToTestForm("CompleteNumber " & CompleteNumber(sTmp))
                        sName = myApp.oDatabase.SearchNameLoop(CompleteNumber(sTmp), True)
                    End If
                End If
                If sName = "" Then
                    If sNumber02 <> "" Then
                        sTmp = ClearNumber(sNumber02)
                        If IsNumber(sTmp) Then
                            LogToTestForm("CompleteNumber " & CompleteNumber(sTmp))
                            sName = myApp.oDatabase.SearchNameLoop(CompleteNumber(sTmp), True)
                        End If
                    End If
                    If sName = "" Then
                        If sNumber03 <> "" Then
                            sTmp = ClearNumber(sNumber03)
                            If IsNumber(sTmp) Then
                                LogToTestForm("CompleteNumber " & CompleteNumber(sTmp))
                                sName = myApp.oDatabase.SearchNameLoop(CompleteNumber(sTmp), True)
                            End If
                        End If
                        If sName = "" AndAlso sNumber04 <> "" Then
                            sTmp = ClearNumber(sNumber04)
                            If IsNumber(sTmp) Then
                                LogToTestForm("CompleteNumber " & CompleteNumber(sTmp))
                                sName = myApp.oDatabase.SearchNameLoop(CompleteNumber(sTmp), True)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
    End Sub

#End Region

#Region " CTI_Client_DataExchange_Create_And_Start "

    Private Sub CTI_Client_DataExchange_Create_And_Start()
        Try
            ' The search object is created before Start_Exchanging, so requests that arrive once
            ' the exchange runs already find oSearch. The factory receives Me, which implements
            ' IbraraVioFunctionalityForCTIClient.
            If clsCTI_Client_DataExchange.Check_Enabled Then
                oCTI_Client_DataExchange = clsCTI_Client_DataExchange_Factory.CTI_Client_DataExchange_Create(Me)
                Search_Object_For_CTI_Client_Create()
            End If
            If Not oCTI_Client_DataExchange Is Nothing Then
                oCTI_Client_DataExchange.Start_Exchanging()
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
    End Sub

#End Region

#Region " CTI_Client_DataExchange_Stop_And_Delete "

    Private Sub CTI_Client_DataExchange_Stop_And_Delete()
        Try
            ' Runs in the reverse order of creation: the exchange is stopped before the search
            ' object is dropped. Afterwards both fields are Nothing, and
            ' CTI_Client_DataExchange_Create_And_Start can build them again.
            If Not oCTI_Client_DataExchange Is Nothing Then
                oCTI_Client_DataExchange.Stop_Exchanging()
            End If
            Search_Object_For_CTI_Client_Delete()
            oCTI_Client_DataExchange = Nothing
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
    End Sub

#End Region

#Region " Search_Object_For_CTI_Client_Create "

    Private Sub Search_Object_For_CTI_Client_Create()
        Try
            If Not oDatabase Is Nothing Then
                ' The delegate is bound to the oDatabase instance current at this moment, so if
                ' the field were later given another object, searches would still go to this one.
                ' A missing search object is logged rather than thrown.
                oSearch = New clsSearch(New clsSearch.Delegate_Database_Search(AddressOf oDatabase.SearchContact))
            End If
            If oSearch Is Nothing Then
                modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, "Search object for CTI_Client is Nothing.", "", , False)
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
    End Sub

#End Region

#Region " Search_Object_For_CTI_Client_Delete "

    Private Sub Search_Object_For_CTI_Client_Delete()
        Try
            oSearch = Nothing
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
    End Sub

#End Region

#Region " Search_And_Try_Open_For_CTI_Client "

    Private Function Search_And_Try_Open_For_CTI_Client(ByVal _sNumber As String) As String
        Dim _result As String = String.Empty
        ' _bTryOpen is always True. With no search object, or on an error, the result is an empty
        ' string, which the caller reads as not found.
        Dim _bTryOpen As Boolean = True
        Try
            If Not oSearch Is Nothing Then
                _result = oSearch.Search(_sNumber, _bTryOpen)
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False)
        End Try
        Return _result
    End Function

#End Region


End Class
