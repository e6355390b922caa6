''' <summary>
''' One event to log, made by clsEventLogFactory. ToString gives its line in the log file:
''' "timestamp; prefix; module function; info; extended".
''' </summary>
Public Class clsEventLog
    Public Property MessageType As EventLogType
    ''' <summary>Group name, empty for EventLogGroup.Default.</summary>
    Public Property MessageGroup As String = String.Empty
    ''' <summary>Short method name, as the function filters in the registry name it.</summary>
    Public Property Message_Method_Short As String = String.Empty
    Public Property Message_AssemblyName As String = String.Empty
    ''' <summary>True keeps the event from modEventLogger.EventCallback.</summary>
    Public Property CallbackDisabled As Boolean = False

    Friend Message_Assembly As Reflection.Assembly = Nothing
    Friend TimeStamp As Date = Date.Now
    Friend Prefix, ModuleName, FunctionName, InfoText, ExtendedText As String

    ''' <summary>Info and extended text without timestamp and origin.</summary>
    Public ReadOnly Property Message As String
        Get
            Return (InfoText & " " & ExtendedText).Trim
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return TimeStamp.ToString("yyyy.MM.dd HH:mm:ss:fff") & "; " & Prefix & "; " & ModuleName & " " & FunctionName & "; " & InfoText & "; " & ExtendedText & vbNewLine
    End Function
End Class
