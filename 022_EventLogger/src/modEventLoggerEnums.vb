''' <summary>
''' Kinds and groups of logged events. Error and Always events are always written; Debug and
''' Warning only when their registry switch is on (see clsEventLoggerSettings).
''' </summary>
Public Module modEventLoggerEnums
    Public Enum EventLogType
        [Error]
        Always
        Debug
        Warning
    End Enum

    ''' <summary>
    ''' Default means no group: with a group filter set in the registry, such an event is not logged.
    ''' </summary>
    Public Enum EventLogGroup
        [Default]
    End Enum
End Module
