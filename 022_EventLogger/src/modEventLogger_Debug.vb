' Writes Debug events through the shared EventLog sink and also mirrors each message to the
' optional debug form in oFrmDebug. The form call happens even when EventLog's filter drops the
' event. The form's method is found by reflection and bound to a delegate, and calls from other
' threads are marshalled onto the form's UI thread.
Imports System.Reflection
Imports System.Windows.Forms

Public Module modEventLogger_Debug
    ''' <summary>
    ''' Sprintfunktion für Informationen, die den Programablauf beziehungsweise das Nachvollziehen von Komponenteninteraktion betrifft.
    ''' </summary>
    ''' <remarks>
    ''' Wenn ich selbst nicht den einflussnehmenden Parameter oder die angrenzende Funktionalität kenne, dann ein Debug-Log
    ''' </remarks>
    Public Sub EventLogger_Debug_Write(ByVal _oMethod As Reflection.MethodBase, ByVal _nGroup As EventLogGroup, ByVal ParamArray _sParams() As String)
        Try

            Dim oNewEvent As clsEventLog = clsEventLogFactory.EventLog _
                (EventLogType.Debug, _nGroup, _oMethod, EventLogParamArray_ToSingleParams(_sParams), "")

            EventLog(oNewEvent)

            ' The target assembly is the one declaring the logged method; its name is the prefix
            ' of the form type searched below.
            WriteDebugViewLog(oNewEvent, Assembly_FromMethod_Get(_oMethod))

        Catch ex As Exception
            OutputDebugString(Reflection.Assembly.GetExecutingAssembly().GetName().Name & ":" & csErrMsg02 & "(EventLogger_Always_Write): " & csErrMsg01 & ".")
        End Try
    End Sub

    Public Sub EventLogger_Debug_Write(ByVal _oMethod As Reflection.MethodBase, ByVal _sExtendedText As String, _
                                       Optional ByVal _sInfoText1 As String = "", Optional ByVal _sInfoText2 As String = "", _
                                       Optional ByVal _nGroup As EventLogGroup = EventLogGroup.Default)
        Try

            Dim oNewEvent As clsEventLog = clsEventLogFactory.EventLog _
                (EventLogType.Debug, _nGroup, _oMethod, _sInfoText1 & " " & _sInfoText2, _sExtendedText)

            EventLog(oNewEvent)

            WriteDebugViewLog(oNewEvent, Assembly_FromMethod_Get(_oMethod))

        Catch ex As Exception
            OutputDebugString(Reflection.Assembly.GetExecutingAssembly().GetName().Name & ":" & csErrMsg02 & "(EventLogger_Debug_Write): " & csErrMsg01 & ".")
        End Try
    End Sub

#Region "DebugView"

    ''' <summary>
    ''' Shape the form's DebugLog method must have: one String parameter and no return value.
    ''' </summary>
    Private Delegate Sub dSubDebugView(ByVal sVal As String)

    ''' <summary>
    ''' Does nothing while oFrmDebug is Nothing. The message is read before the form checks so the
    ''' fallback can still print it.
    ''' </summary>
    Private Sub WriteDebugViewLog(_oEventLog As clsEventLog, _oCallerAssembly As Reflection.Assembly)
        Dim sMessage = String.Empty
        Try
            sMessage = _oEventLog.Message

            If oFrmDebug IsNot Nothing Then

                If oFrmDebug.InvokeRequired Then
                    ' Re-enters this method on the form's UI thread through BeginInvoke; the
                    ' calling thread does not wait for it.
                    oFrmDebug.BeginInvoke(New System.Windows.Forms.MethodInvoker(Sub() modEventLogger_Debug.WriteDebugViewLog(_oEventLog, _oCallerAssembly)))
                Else
                    If Not oFrmDebug.Visible Then
                        oFrmDebug.Show()
                    End If

                    ' Type.GetType with a name that is not assembly-qualified searches the calling
                    ' assembly and mscorlib. throwOnError False returns Nothing for an unknown
                    ' type, and the lookup is case-sensitive.
                    Dim oFormClass As Type = Type.GetType(Assembly_Name_Get(_oCallerAssembly) & oFrmDebug_Name, False, False)
                    If Not oFormClass Is Nothing Then
                        ' DebugLog must be a non-public instance method; a public one is not found
                        ' with these flags.
                        Dim method As MethodInfo = oFormClass.GetMethod("DebugLog", BindingFlags.Instance Or BindingFlags.NonPublic)
                        If Not method Is Nothing Then
                            ' With throwOnBindFailure False, a signature mismatch returns Nothing
                            ' instead of throwing, so nothing is written.
                            Dim oDelegate As [Delegate] = [Delegate].CreateDelegate(GetType(dSubDebugView), oFrmDebug, method, False)
                            If Not oDelegate Is Nothing Then
                                Dim methodInvoker As dSubDebugView = TryCast(oDelegate, dSubDebugView)
                                methodInvoker(sMessage)
                            End If
                        End If
                    End If
                End If

            End If

        Catch ex As Exception
            OutputDebugString(Assembly.GetExecutingAssembly().GetName().Name & ":" & sMessage)
        End Try
    End Sub
#End Region
End Module
