Namespace braraVio.Web
''' <summary>
''' Shows audit data and document timestamps for the current record of one table, using a database
''' connection that is kept in session state.
''' </summary>
Public Class ctl_TechInfo
    Inherits System.Web.UI.UserControl

#Region "Variablen"

    Private Shared _logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(ctl_TechInfo))
    ''' <summary>
    ''' These point at the objects stored in session under mServer and mDatabase, or InitDatabase
    ''' creates them on the first load of a session.
    ''' </summary>
    Private _server As Object
    Private _database As Interop.DbServer.Database

#End Region

#Region "Page Load"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Only mServer is checked, because InitDatabase stores both objects together under the
            ' same lock.
            If (Session.Item("mServer") IsNot Nothing) Then
                SyncLock Session
                    _server = Session.Item("mServer")
                    _database = DirectCast(Session.Item("mDatabase"), Interop.DbServer.Database)
                End SyncLock
            Else
                InitDatabase()
            End If
            ' The Adressen table is the default, and the table query parameter can name a
            ' different table instead.
            Dim tblName As String = "Adressen"
            If (Request.QueryString("table") IsNot Nothing) Then
                tblName = Request.QueryString("table")
            End If
            FillInfo(tblName)
        Catch ex As Exception
            ' Any failure, such as an unknown table name, is logged and shown as a fatal error
            ' page instead of being rethrown.
            If (_logger.IsErrorEnabled) Then _logger.Error("Exception while loading page", ex)
            WebSupport.ShowError(Resources.ErrorString.FatalError, Me.Page, False, False)
        End Try
    End Sub

#End Region

#Region "SubRoutines"
    Private Sub FillInfo(ByVal tblName As String)
        Try
            Dim tblLeads As Interop.DbServer.Table = _database.Tables(tblName)
            ' Labels are filled only when the table has a current record; otherwise they keep the
            ' text they already have.
            If Not tblLeads.Eof Then
                Dim idValue As String = "Keine Master-Tabelle gefunden"
                If tblLeads.MasterRelations.Count > 0 Then
                    ' Only the first master relation is used, and its value is the ID of that
                    ' master table's current record.
                    idValue = tblLeads.MasterRelations.Item(0).MasterTable.Fields.Item("ID").Value.ToString()
                End If

                ' These texts stay in place when the table has no document field.
                lblDocCreatedDateValue.Text = "Kein Dokumentfeld vorhanden"
                lblDocModifyDateValue.Text = "Kein Dokumentfeld vorhanden"
                Dim strToEval As String = String.Empty
                Dim curFld As Object
                ' Each document field overwrites both date labels, so when there are several, the
                ' last one found decides the shown values.
                For Each curFld In tblLeads.Fields
                    If curFld.Type = Interop.DbServer.OrgDbFieldTypesEnum.orgDbFieldTypeDocument Then
                        If curFld.Value IsNot Nothing Then
                            ' The expression is built from the table and field names and evaluated
                            ' by the database parser, which returns the document's timestamp as
                            ' formatted text.
                            strToEval = "FormatDatumZeitStandard(DocModificationTime(""" & tblLeads.Name & """,""" & curFld.Name & """))"
                            lblDocModifyDateValue.Text = _database.Parser.CreateRequest(strToEval, Interop.DbServer.OrgDbCreateRequestEnum.orgDbCreateMinimalReq).Evaluate().ToString()

                            ' This exact formatted value is replaced by the no-data text.
                            If lblDocModifyDateValue.Text = "1601-01-01 01:00:00" Then
                                lblDocModifyDateValue.Text = "<keine Angabe>"
                            End If

                            strToEval = "FormatDatumZeitStandard(DocCreationTime(""" & tblLeads.Name & """,""" & curFld.Name & """))"
                            lblDocCreatedDateValue.Text = _database.Parser.CreateRequest(strToEval, Interop.DbServer.OrgDbCreateRequestEnum.orgDbCreateMinimalReq).Evaluate().ToString()
                            If lblDocCreatedDateValue.Text = "1601-01-01 01:00:00" Then
                                lblDocCreatedDateValue.Text = "<keine Angabe>"
                            End If
                        Else
                            ' A field value of Nothing means no document is stored in this field.
                            lblDocModifyDateValue.Text = "Kein Dokument gespeichert"
                            lblDocCreatedDateValue.Text = "Kein Dokument gespeichert"
                        End If
                    End If
                Next

                lblCreatedByValue.Text = tblLeads.Fields("AngelegtDurch").Value.ToString()
                lblCreatedDateValue.Text = tblLeads.Fields("AngelegtAm").Value.ToString()
                lblIDValue.Text = CStr(tblLeads.Fields("ID").Value)
                lblMasterIDValue.Text = idValue
                lblModifyByValue.Text = tblLeads.Fields("ModifiziertDurch").Value.ToString()
                lblModifyDateValue.Text = tblLeads.Fields("ModifiziertAm").Value.ToString()
            End If
            tblLeads = Nothing
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub InitDatabase()
        Try
            _server = New Interop.DbServer.Server()
            ' The database is opened read-write, and both handles go into session so later loads
            ' in the same session reuse them.
            _database = _server.Open("C:\orgdb50\braraVioCRM2010-Professional.odb", "ADMIN", "", Interop.DbServer.OrgDbOpenEnum.orgDbOpenReadwrite)
            SyncLock Session
                Session.Item("mServer") = _server
                Session.Item("mDatabase") = _database
            End SyncLock
            Dim tblLeads As Interop.DbServer.Table = _database.Tables("Adressen")
            ' The default index is activated and Adressen moves to its first record; a table
            ' chosen through the query string is not positioned here.
            tblLeads.Indexes.ActivateDefault()
            tblLeads.GoTop()
            tblLeads = Nothing
        Catch ex As Exception
            Throw
        End Try

    End Sub
#End Region

End Class
End Namespace
