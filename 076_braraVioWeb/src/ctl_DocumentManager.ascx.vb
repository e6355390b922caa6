' A web user control that either sends a document stored in a database field to the browser, or
' stores an uploaded file or a URL link in that field. Page_Load gets the database object and
' checks that TableName, FieldName and RecordOID are set. On the first request it either starts
' the download right away or trims the upload progress display. The upload and URL buttons post
' back to handlers that find the record by OID, write a new document value into the field, then
' reload the opener window and close the popup. ApplicationException messages are shown as they
' are, while other exceptions caught by the handlers show a generic fatal error.
Imports System.IO
Imports log4net
Imports braraVio.Interop.DbServer
Imports braraVio.Web.Utilities

Namespace braraVio.Web
''' <summary>
''' Control gebruikt om documenten upload / download vanuit de
''' database te regelen. Gebruikt door ComboBox en Document managers
''' 
''' </summary>
Partial Public Class ctl_DocumentManager
    Inherits System.Web.UI.UserControl

#Region " Properties "
    Private Shared _logger As ILog = log4net.LogManager.GetLogger(GetType(ctl_DocumentManager))
    Private _server As Object
    ''' <summary>
    ''' Set again on every Load, so the button handlers can use it, since Page_Load runs before
    ''' postback click events.
    ''' </summary>
    Private _database As Interop.DbServer.Database

    ''' <summary>
    ''' The hosting page must set these before Load, because Page_Load rejects empty TableName,
    ''' FieldName or RecordOID. IsDownload picks between the download and upload modes.
    ''' </summary>
    Public Property IsDownload As Boolean = False
    Public Property TableName As String = String.Empty
    Public Property RecordOID As String = String.Empty
    Public Property FieldName As String = String.Empty
#End Region

#Region " Event handlers "
    ''' <summary>
    ''' Afhankelijk van de mode(Download mode / Upload VIew wordt)
    ''' de content van user control aangppast
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Try
            Me._server = WebSupport.GetBraravioServerObject()
            Me._database = WebSupport.GetBraravioDatabaseObject()

            ' Checked before the property checks, so a missing login is reported first.
            If Me._database Is Nothing Then _
                Throw New ApplicationException(Resources.ErrorString.UserNotLoggedIn)
            
            ' Verplichtr properties nagaan.
            If String.IsNullOrEmpty(Me.TableName) Then _
                Throw New NullReferenceException(Resources.ErrorString.NoTableSelected)
            If String.IsNullOrEmpty(Me.FieldName) Then _
                Throw New NullReferenceException(Resources.ErrorString.NoFieldSelected)
            If String.IsNullOrEmpty(Me.RecordOID) Then _
                Throw New NullReferenceException(Resources.ErrorString.NoRecordSelected)

            ' On a postback only the checks above run, and the clicked button's handler then does
            ' the work.
            If Not Page.IsPostBack Then
                ' Twee mogelijkheden :
                ' => Download : starten van download
                ' => Upload
                If Me.IsDownload Then
                    ' The ApplicationExceptions that DoDownload throws for a missing record or
                    ' document are caught below and shown to the user.
                    Me.DoDownload()
                Else
                    ' Van dit moment aan wordt de insteek van deze control
                    ' om upload op te 'triggeren', namelijk de file dialog
                    Me.radProgressArea1.ProgressIndicators = _
                      (Me.radProgressArea1.ProgressIndicators And _
                       (Not Telerik.Web.UI.Upload.ProgressIndicators.SelectedFilesCount) And _
                       (Not Telerik.Web.UI.Upload.ProgressIndicators.FilesCount) And _
                       (Not Telerik.Web.UI.Upload.ProgressIndicators.FilesCountBar) And _
                       (Not Telerik.Web.UI.Upload.ProgressIndicators.FilesCountPercent))
                End If
            End If

        Catch orgEx As ApplicationException
            WebSupport.ShowError(orgEx.Message, Me.Page, False, True)
        Catch otherEx As Exception
            WebSupport.ShowError(Resources.ErrorString.FatalError, Me.Page, False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Starten van de download
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DoDownload()
        Dim table As Table = Me._database.Tables(Me.TableName)
        If _logger.IsDebugEnabled Then
            _logger.DebugFormat("Starting download of document for table: {0} / record: {1}", Me.TableName, Me.RecordOID)
        End If
        ' FindOid positions the table on the record, and the field value read next comes from that
        ' current record.
        If Not table.FindOid(Me.RecordOID, OrgDbNavEnum.dbEqual) Then _
            Throw New ApplicationException(Resources.ErrorString.NoRecordSelected)
        ' A Nothing value means the field holds no document.
        Dim document As Interop.DbServer.Document = CType(table.Fields(Me.FieldName).Value, Interop.DbServer.Document)
        If document Is Nothing Then Throw New ApplicationException(String.Format(Resources.ErrorString.RecordHasNoDocument, Me.FieldName))

        ' Slaag document temporary op disk
        Dim originalFilename As String = document.PackedFileName()
        ' GetTempFileName creates an empty .tmp file, which the packed SaveAs then fills.
        Dim tempFilename As String = Path.GetTempFileName()
        Try
        document.SaveAs(tempFilename, OrgDbDocSaveAsEnum.dbDSAPacked)
        Dim fileInfo As New FileInfo(tempFilename)


        ' When there is no packed file name, a name is built from the temp file. For example,
        ' tmpAB12.tmp becomes tmpAB12 followed by the document's default extension.
        If String.IsNullOrEmpty(originalFilename) Then
            If _logger.IsDebugEnabled Then
                _logger.DebugFormat("Embedded file, creating temp filename with defaultextension")
            End If
            originalFilename = fileInfo.Name.Replace(".tmp", "") & document.DefaultExtension(OrgDbDocSaveAsEnum.dbDSAPacked)
        End If
        If _logger.IsDebugEnabled Then
            _logger.DebugFormat("Sending file to client")
        End If
        ' Verzenden
        System.Web.HttpContext.Current.Response.Clear()
        ' The plain filename parameter has its double quotes turned into apostrophes, so the
        ' header stays well formed. For example, a"b.pdf becomes a'b.pdf. The filename* form
        ' carries the percent-encoded UTF-8 name.
        System.Web.HttpContext.Current.Response.AddHeader("Content-Disposition", String.Format("attachment; filename=""{0}""; filename*=UTF-8''{1}", originalFilename.Replace("""", "'"), Uri.EscapeDataString(originalFilename)))
        System.Web.HttpContext.Current.Response.AddHeader("Content-Length", fileInfo.Length.ToString)
        System.Web.HttpContext.Current.Response.ContentType = "application/octet-stream"
        ' The True argument reads the file into memory, so the Finally block can delete the temp
        ' file after the response is ended.
        System.Web.HttpContext.Current.Response.WriteFile(fileInfo.FullName, True)
        ' Response.End stops the request here, so only the Finally block runs after this line.
        System.Web.HttpContext.Current.Response.End()
        Finally
            ' Runs whether SaveAs fails or Response.End stops the request.
            File.Delete(tempFilename)
        End Try
        table = Nothing
    End Sub
    
    ''' <summary>
    ''' Start de upload naar database toe
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click
        ' The posted file is looked up by the input control's UniqueID.
        Dim file As Telerik.Web.UI.UploadedFile = Telerik.Web.UI.UploadedFile.FromHttpPostedFile(Request.Files(Me.inputFile.UniqueID))

        ' The progress context is only updated when a file was obtained.
        If Not Object.Equals(file, Nothing) Then Me.LooongMethodWhichUpdatesTheProgressContext(file)

        Me.SaveDocLinkToDatabase(file)
    End Sub

    ''' <summary>
    ''' Toevoegen van het geuploade document
    ''' in Database
    ''' </summary>
    ''' <param name="file"></param>
    Private Sub SaveDocLinkToDatabase(ByVal file As Telerik.Web.UI.UploadedFile)
        Try
            Dim table As Table = Me._database.Tables(Me.TableName)
            If _logger.IsDebugEnabled Then
                _logger.DebugFormat("Saving uploaded file to database => table: {0}, Record: {1}", Me.TableName, Me.RecordOID)
            End If
            ' Zoeken van het record waarvoor file wordt toegevoegd
            If Not table.FindOid(Me.RecordOID, OrgDbNavEnum.dbEqual) Then Throw New ApplicationException(Resources.ErrorString.RecordNotFound)
            ' A fresh folder for each upload keeps the client's file name without clashing with
            ' other uploads. GetFileName drops any client path parts.
            Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
            IO.Directory.CreateDirectory(folder)
            Dim p As String = IO.Path.Combine(folder, IO.Path.GetFileName(file.GetName()))
            Try
                ' The True argument overwrites any existing file at that path.
                file.SaveAs(p, True)
                ' The document is created from the saved copy on disk, and Write then stores it in
                ' the current record.
                table.Fields(Me.FieldName).Value = Me._database.Documents.CreateDocumentFromTemplate(p)
                table.Write(OrgDbNavEnum.dbEqual)
            Finally
                ' The folder and its file are removed whether the database calls succeed or throw.
                IO.Directory.Delete(folder, True)
            End Try

            ' Reached only after a successful write, because any exception jumps to a Catch. The
            ' script reloads the opener by reassigning its own href, then closes this window.
            System.Web.UI.ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "CloseWindow", "window.opener.location.href=window.opener.location.href; window.close();", True)
            table = Nothing
        Catch orgExp As ApplicationException
            WebSupport.ShowError(orgExp.Message, Me.Page, False, False)
        Catch otherEx As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while saving url link to database", otherEx)
            WebSupport.ShowError(Resources.ErrorString.FatalError, Me.Page, False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Toevoegen van de link naar een bestaand document
    ''' in Database
    ''' </summary>
    ''' <param name="url"></param>
    Private Sub SaveDocLinkToDatabase(ByVal url As String)
        Try
            If _logger.IsDebugEnabled Then
                _logger.DebugFormat("Saving link in database => table: {0}, Record: {1}", Me.TableName, Me.RecordOID)
            End If

            ' An empty URL is rejected before the database is touched.
            If String.IsNullOrEmpty(url) Then Throw New ApplicationException(Resources.ErrorString.DocumentEmptyUrl)

            Dim table As Table = Me._database.Tables(Me.TableName)
            ' The record must be found first, because the field value is assigned to the current
            ' record.
            If Not table.FindOid(Me.RecordOID, OrgDbNavEnum.dbEqual) Then Throw New ApplicationException(Resources.ErrorString.RecordNotFound)

            ' A link to the URL is stored, not the file content.
            table.Fields(Me.FieldName).Value = Me._database.Documents.CreateLink(url)
            table.Write(OrgDbNavEnum.dbEqual)

            System.Web.UI.ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "CloseWindow", "window.opener.location.href=window.opener.location.href; window.close();", True)
            table = Nothing
        Catch orgExp As ApplicationException
            WebSupport.ShowError(orgExp.Message, Me.Page, False, False)
        Catch otherEx As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while saving url link to database", otherEx)
            WebSupport.ShowError(Resources.ErrorString.FatalError, Me.Page, False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Bijwerken van de voortgang van de upload
    ''' </summary>
    ''' <param name="file">File validated and uploaded by Telerik Upload Hanlder</param>
    Private Sub LooongMethodWhichUpdatesTheProgressContext(ByVal file As Telerik.Web.UI.UploadedFile)
        ' The current progress context is the one the progress area displays during the request.
        Dim progressContext As Telerik.Web.UI.RadProgressContext = Telerik.Web.UI.RadProgressContext.Current
        ' The primary bar stays at 1 of 1 (100%), while the secondary value counts 0 to 99. When
        ' the loop finishes, the secondary shows 99 percent.
        For i As Integer = 0 To 99
            progressContext.PrimaryTotal = 1
            progressContext.PrimaryValue = 1
            progressContext.PrimaryPercent = 100
            progressContext.SecondaryTotal = 100
            progressContext.SecondaryValue = i
            progressContext.SecondaryPercent = i
            progressContext.CurrentOperationText = file.GetName() & " is being processed..."

            ' Stops early if the client disconnects, for example after Cancel or when the browser
            ' closes.
            If Not Response.IsClientConnected Then
                'Cancel button was clicked or the browser was closed, so stop processing
                Exit For
            End If
        Next

    End Sub

    Private Sub btnSubmitUrl_Click(sender As Object, e As EventArgs) Handles btnSubmitUrl.Click
        ' The raw textbox text is passed on, and an empty value is rejected by
        ' SaveDocLinkToDatabase.
        Me.SaveDocLinkToDatabase(txtUrl.Text)
    End Sub

#End Region
End Class
End Namespace
