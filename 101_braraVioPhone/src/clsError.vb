' Exposes an ErrorCallback event so that COM clients can receive error messages from this
' assembly. Code inside the assembly calls RaiseErrorCallbackEvent to pass a message to any
' attached handlers. GetErrorCallbackObj returns whatever instance is currently stored in
' oErrorCallback, so a client can attach to that instance.
Imports System.Reflection
<Microsoft.VisualBasic.ComClass("553948ae-d6ce-45db-a382-ee232aca3246", _
"553695e1-7235-483c-8825-e8b54af6d165", "552be1ac-7a7e-4336-11b1-325fa1341534")> Public Class clsError

#Region "COM GUIDs"
    ''' <summary>
    ''' These constants must stay identical to the three GUIDs given in the ComClass attribute
    ''' above.
    ''' </summary>
    Public Const ClassId As String = "553948ae-d6ce-45db-a382-ee232aca3246"
    Public Const InterfaceId As String = "553695e1-7235-483c-8825-e8b54af6d165"
    Public Const EventsId As String = "552be1ac-7a7e-4336-11b1-325fa1341534"
#End Region

    Public Sub New()
        MyBase.New()
    End Sub

    Public Event ErrorCallback(ByVal sMsg As String)

    Friend Sub RaiseErrorCallbackEvent(ByVal sMsg As String)
        Try
            ' ErrorCallbackEvent is the backing delegate that VB generates for the event. When it
            ' is Nothing, no handler is attached and the raise is skipped.
            If Not ErrorCallbackEvent Is Nothing Then
                RaiseEvent ErrorCallback(sMsg)
            End If
        Catch ex As Exception
            ' Exceptions thrown by a client's handler are caught here so they never reach the code
            ' that reported the error. Only the debug output keeps a record of them.
            OutputDebugString(System.Reflection.Assembly.GetExecutingAssembly().GetName().Name + ": " + ex.ToString + "(ErrorAction): " + sMsg)
        End Try
    End Sub

    Public Function GetErrorCallbackObj() As clsError
        Dim clsErrorObj As clsError = Nothing
        Try
            clsErrorObj = oErrorCallback
        Catch ex As Exception
            OutputDebugString(System.Reflection.Assembly.GetExecutingAssembly().GetName().Name + ": " + ex.ToString + "(ErrorAction): " + ex.Message)
        End Try
        ' Stays Nothing if reading oErrorCallback fails.
        Return clsErrorObj
    End Function


End Class
