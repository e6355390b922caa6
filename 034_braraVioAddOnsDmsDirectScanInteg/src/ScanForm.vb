' Hosts the scan user control in an interop form and reacts to its events. A save event passes the
' file path and location to the DocumentSaver, marks the form as saved and closes it. A close
' event just closes the form. While closing, the form reads the control's current file name and
' save location, and may ask the user to save, discard or cancel. Once the form has closed, it
' overwrites the shared temp config file with an inactive marker.
Imports System.Windows.Forms

<Microsoft.InteropFormTools.InteropForm()>
Public Class ScanForm
    Private _documentSaver As DocumentSaver
    Private _filename As String
    Private _saved As Boolean
    Private _saveLocation As Integer

    <Obsolete("Constructor only for designer")> Public Sub New()
        InitializeComponent()
    End Sub

    <Obsolete("Use constructor without license parameters")>
    Public Sub New(documentSaver As DocumentSaver)
        InitializeComponent()
        ' Only the constructors that take a DocumentSaver wire up the control's events, so a form
        ' built with the designer constructor never saves or closes on the control's request.
        AttachEventHandler()
        _documentSaver = documentSaver
    End Sub

    Public Sub New(documentSaver As DocumentSaver, bLicOSDDS As Boolean,
                   bLicPdf As Boolean, bLicPdfS As Boolean, bLicPdfA As Boolean)
        InitializeComponent()
        AttachEventHandler()
        _documentSaver = documentSaver
        ' The license flags are pushed into the control after InitializeComponent, because the
        ' control only exists from that point on.
        ScanUserControl1._LicOSDDS = bLicOSDDS
        ScanUserControl1._LicPdf = bLicPdf
        ScanUserControl1._LicPdfS = bLicPdfS
        ScanUserControl1._LicPdfA = bLicPdfA
    End Sub

    Private Sub AttachEventHandler()
        AddHandler ScanUserControl1.Close, AddressOf ScanUserControl1_Close
        AddHandler ScanUserControl1.SaveDocumentToDatabase, AddressOf ScanUserControl1_SaveDocumentToFile
    End Sub

    Private Sub ScanUserControl1_Close(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

    Private Sub ScanUserControl1_SaveDocumentToFile(sender As Object, e As GuiLibrary.SaveDocumentToDatabaseEventArgs)
        _documentSaver.SaveDocumentToDabase(e.FullpathOfFileToSave, e.LocationToSave)
        ' Setting _saved before Close makes FormClosing skip its unsaved-work prompt.
        _saved = True
        Me.Close()
    End Sub

    Private Sub ScanForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' This replaces the "active=True" text that was written when the scan started.
        System.IO.File.WriteAllText(_documentSaver._CfgFilename, "inactive=False")
    End Sub

    Private Sub ScanForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' These values are read at close time because the control may have changed them during the
        ' session.
        _saveLocation = ScanUserControl1._saveLocation
        _filename = ScanUserControl1._fileName

        Try

            ' VB's And does not short-circuit, so FileLen runs even when _saved is True. If it
            ' throws (for example on a missing file), the outer Catch takes it and the close goes
            ' ahead with no prompt.
            If _saved = False And e.CloseReason = CloseReason.UserClosing And FileLen(_filename) > 0 Then
                Dim msgboxresult As MsgBoxResult = MsgBox("Ihr Arbeitsstand wurde noch nicht gespeichert!" + ControlChars.NewLine _
                              + "Möchten Sie Ihre Arbeit vor dem Schließen noch speichern?",
                              MsgBoxStyle.YesNoCancel,
                              "braraVio DMS DirectScan")
                Select Case msgboxresult
                    Case MsgBoxResult.Yes
                        Try
                            ScanUserControl1.Save2Database(_filename, _saveLocation)
                            e.Cancel = False
                        Catch saveEx As Exception
                            MsgBox(saveEx.Message, MsgBoxStyle.OkOnly, "braraVio DMS DirectScan")
                            ' A failed save cancels the close, so the scan file stays open for
                            ' another attempt.
                            e.Cancel = True
                        End Try
                    Case MsgBoxResult.No
                        e.Cancel = False
                    Case MsgBoxResult.Cancel
                        e.Cancel = True
                End Select
            ElseIf _saved = False Then
                ' This runs when an unsaved form is closed for a reason other than the user, or
                ' when the file is empty; it only shows the file path.
                MsgBox("Ihr Arbeitsstand ist möglicherweise:" + ControlChars.NewLine + _filename, MsgBoxStyle.OkOnly, "braraVio DMS DirectScan")
            End If

        Catch ex As Exception

        End Try

    End Sub
End Class
