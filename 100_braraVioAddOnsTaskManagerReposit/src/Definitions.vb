''' <summary>
''' Fixed names of database objects. If TaskTemplatesTableName does not match the database, the
''' DbTaskTemplateRepository constructor throws.
''' </summary>
Module Definitions

    ' Name der Tabelle für die Tasks
    Public ReadOnly Property TableName As String
        Get
            Return "OSTM_Tasks"
        End Get
    End Property

    ' Name der Tabelle für die Vorlagen
    Public ReadOnly Property TaskTemplatesTableName As String
        Get
            Return "OSTM_TaskTemplates"
        End Get
    End Property

    ' Name der Persistenten Variable für die Kategorien
    Public ReadOnly Property PersistVarCategories As String
        Get
            Return "OSTM_lt_Kategorien"
        End Get
    End Property
End Module
