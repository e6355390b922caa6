' Wraps one engine that all instances share, counted in module-level variables. The first Init
' creates and initializes the engine, and each Init points this instance's WithEvents Engine field
' at it. The Uninit that brings the count back to zero shuts the engine down. Private handlers
' re-raise the engine's call, line, log and request events with the same arguments, so callers
' subscribe here. Init must come before TMCalls, TMLines and RegisterRequestRecipient, which
' dereference Engine and fail while it is Nothing.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

''' <summary>
''' The ProgId is declared, but ComVisible(False) keeps the class from being exposed to COM.
''' </summary>
<ProgId("TMTelephony_NET.TMTelephony"), ComVisible(False)>
Friend Class TMTelephony

  ''' <summary>
  ''' Request modes passed through RegisterRequestRecipient to the engine; make-call is the default
  ''' there.
  ''' </summary>
  Friend Enum eTMTAPIRequestMode As Integer
    etmtapirmMakeCall = 1
    etmtapirmDropCall = 4
  End Enum

  Private Const mcModuleName As String = "TMTelephony"

  ''' <summary>
  ''' Declared WithEvents so the Handles clauses below attach while it refers to the shared engine
  ''' and detach when Uninit sets it to Nothing.
  ''' </summary>
  Private WithEvents Engine As TMclsEngine

  Friend Event CallAdded(ByRef TMCall As TMCall)
  Friend Event CallChanged(ByRef TMCall As TMCall)
  Friend Event CallRedirected(ByRef TMCall As TMCall)
  Friend Event CallRemoved(ByRef TMCall As TMCall)
  Friend Event LineClosed(ByRef TAPILine As TMLine)
  Friend Event DebugLog(ByRef LogEvent As String)
  Friend Event FunctionFailed(ByRef FunctionCall As String)
  Friend Event RequestDropCall(ByRef Address As String, ByRef hwndRequestingApp As Integer, ByRef wRequestID As Integer)
  Friend Event RequestMakeCall(ByRef Address As String)
  Friend Event LineDevSpecific(ByVal hDevice As Integer, ByVal dwInstance As Integer, ByVal dwParam1 As Integer, ByVal dwParam2 As Integer, ByVal dwParam3 As Integer)

  Friend Sub New()
  End Sub

  Friend Property AutoAnswer As Boolean
    Get
      AutoAnswer = gAutoAnswer
    End Get
    Set(value As Boolean)
      gAutoAnswer = value
      ' Persists the flag under the current user's key as CStr(CInt(value)), which gives "-1" for
      ' True and "0" for False.
      modRegistry.WriteRegValue(Registry.CurrentUser, gRegKey, "AutoAnswer", CStr(CInt(value)))
    End Set
  End Property

  Friend Property AutoHangUp As Boolean
    Get
      AutoHangUp = gAutoDrop
    End Get
    Set(value As Boolean)
      gAutoDrop = value
      modRegistry.WriteRegValue(Registry.CurrentUser, gRegKey, "AutoHangUp", CStr(CInt(value)))
    End Set
  End Property

  ''' <summary>
  ''' These read-only dialing settings return module-level values as they are; nothing in this class
  ''' loads or changes them.
  ''' </summary>
  Friend ReadOnly Property ExternalPrefix As String
    Get
      Return gExternalPrefix
    End Get
  End Property

  Friend ReadOnly Property FilterPrefix As String
    Get
      Return gFilterPrefix
    End Get
  End Property

  Friend ReadOnly Property AddIncoming As String
    Get
      Return gAddIncoming
    End Get
  End Property

  Friend ReadOnly Property FilterOutgoing As String
    Get
      Return gFilterOutgoing
    End Get
  End Property

  Friend ReadOnly Property PrefixIfMore As Integer
    Get
      Return gPrefixIfMore
    End Get
  End Property

  ''' <summary>
  ''' Counts this instance and builds the engine only on the first call, so a TAPI object passed to
  ''' any later Init is ignored. Example: a second Init raises the count to 2 and just attaches to
  ''' the existing engine.
  ''' </summary>
  Friend Sub Init(Optional ByRef TAPI As SolsaNor.TAPI = Nothing)
    gnInstances = gnInstances + 1
    If gnInstances = 1 Then
      gEngine = New TMclsEngine
      gEngine.Init(TAPI)
    End If
    Engine = gEngine
  End Sub

  ''' <summary>
  ''' Acts on the shared engine's TAPI object whether or not this instance called Init, and does
  ''' nothing if there is no engine or TAPI object.
  ''' </summary>
  Friend Sub PrepareShutdown()
    If gEngine IsNot Nothing Then
      If gEngine.TAPI IsNot Nothing Then
        gEngine.TAPI.PrepareShutdown()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Reads through this instance's Engine, so it needs a prior Init.
  ''' </summary>
  Friend ReadOnly Property TMCalls As TMCalls
    Get
      TMCalls = Engine.TMCalls
    End Get
  End Property

  Friend ReadOnly Property TMLines As TMLines
    Get
      TMLines = Engine.TMLines
    End Get
  End Property

  ''' <summary>
  ''' By default it registers for make-call requests with enable True, and returns the engine's
  ''' result unchanged.
  ''' </summary>
  Friend Function RegisterRequestRecipient(Optional ByRef dwRequestMode As eTMTAPIRequestMode = eTMTAPIRequestMode.etmtapirmMakeCall, Optional ByRef bEnable As Boolean = True) As Boolean
    RegisterRequestRecipient = Engine.RegisterRequestRecipient(dwRequestMode, bEnable)
  End Function

  ''' <summary>
  ''' Detaches this instance first. The shared engine is uninitialized and released only when the
  ''' count reaches zero, so other instances keep receiving events until then.
  ''' </summary>
  Friend Sub Uninit()
    gnInstances = gnInstances - 1

    Engine = Nothing
    If gnInstances = 0 Then
      gEngine.Uninit()
      gEngine = Nothing
    End If
  End Sub

  Private Sub Engine_CallAdded(ByRef TMCall As TMCall) Handles Engine.CallAdded
    RaiseEvent CallAdded(TMCall)
  End Sub

  Private Sub Engine_CallChanged(ByRef TMCall As TMCall) Handles Engine.CallChanged
    RaiseEvent CallChanged(TMCall)
  End Sub

  Private Sub Engine_CallRedirected(ByRef TMCall As TMCall) Handles Engine.CallRedirected
    RaiseEvent CallRedirected(TMCall)
  End Sub

  Private Sub Engine_CallRemoved(ByRef TMCall As TMCall) Handles Engine.CallRemoved
    RaiseEvent CallRemoved(TMCall)
  End Sub

  Private Sub Engine_DebugLog(ByRef LogEvent As String) Handles Engine.DebugLog
    RaiseEvent DebugLog(LogEvent)
  End Sub

  Private Sub Engine_FunctionFailed(ByRef FunctionCall As String) Handles Engine.FunctionFailed
    RaiseEvent FunctionFailed(FunctionCall)
  End Sub

  Private Sub Engine_LineClosed(ByRef TAPILine As TMLine) Handles Engine.LineClosed
    RaiseEvent LineClosed(TAPILine)
  End Sub

  Private Sub Engine_LineDevSpecific(hDevice As Integer,
                                     dwInstance As Integer,
                                     dwParam1 As Integer,
                                     dwParam2 As Integer,
                                     dwParam3 As Integer) Handles Engine.LineDevSpecific
    RaiseEvent LineDevSpecific(hDevice, dwInstance, dwParam1, dwParam2, dwParam3)
  End Sub

  ''' <summary>
  ''' The engine's Number argument is forwarded as this class's Address parameter.
  ''' </summary>
  Private Sub Engine_RequestDropCall(ByRef Number As String, ByRef hwndRequestingApp As Integer, ByRef wRequestID As Integer) Handles Engine.RequestDropCall
    RaiseEvent RequestDropCall(Number, hwndRequestingApp, wRequestID)
  End Sub

  Private Sub Engine_RequestMakeCall(ByRef Number As String) Handles Engine.RequestMakeCall
    RaiseEvent RequestMakeCall(Number)
  End Sub

End Class
