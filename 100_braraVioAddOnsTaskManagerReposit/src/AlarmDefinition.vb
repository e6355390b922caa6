''' <summary>
''' Holds settings as auto-implemented read-write properties, with no logic or validation: a
''' database table and index, five expression strings, flags for user update and delegation, one
''' enable flag per task attribute, the field names for those attributes, two persist variable names
''' and a TableWithEvents reference. Until assigned, strings and references are Nothing and flags
''' are False. Friend limits its use to this assembly.
''' </summary>
Friend Class AlarmDefinition
    Public Property Table As Interop.DbServer.Table
    Public Property Index As Interop.DbServer.Index
    Public Property MessageExp As String
    Public Property ResponsibleExp As String
    Public Property CompleteExp As String
    Public Property DueDateExp As String
    Public Property PreAlarmExp As String
    Public Property CanUserUpdate As Boolean
    Public Property CanUserDelegate As Boolean
    Public Property IsResponsibleUserEnabled As Boolean
    Public Property IsCategoryEnabled As Boolean
    Public Property IsEndDateEnabled As Boolean
    Public Property IsDurationEnabled As Boolean
    Public Property IsRemindDateEnabled As Boolean
    Public Property IsDescriptionEnabled As Boolean
    Public Property IsSubjectEnabled As Boolean
    Public Property IsStatusEnabled As Boolean
    Public Property IsCompleteEnabled As Boolean
    Public Property IsImportanceEnabled As Boolean
    Public Property IsRecordLinkEnabled As Boolean
    Public Property ResponsibleUserField As String
    Public Property CategoryField As String
    Public Property EndDateField As String
    Public Property PreAlarmField As String
    Public Property DescriptionField As String
    Public Property SubjectField As String
    Public Property StatusField As String
    Public Property CompleteField As String
    Public Property ImportanceField As String
    Public Property DurationField As String
    Public Property ImportancePersistVarName As String
    Public Property StatusPersistVarName As String
    Public Property TableWithEvents As TableWithEvents
End Class
