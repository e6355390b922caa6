Imports ADODB
Imports braraVio.Interop.DbServer

Namespace braraVio.Web
Public Class ctl_CopyAddressToClipboard
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Holds the COM server object that owns _database. Both are per-request copies of objects that
    ''' live in the session, so every request of one session works on the same open database.
    ''' </summary>
    Private _server As Object
    Private _database As Database
    Private Shared _logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(ctl_CopyAddressToClipboard))

    ''' <summary>
    ''' Either reuses the session's database or opens it, then rebuilds the copy text on every load.
    ''' Any exception is logged and replaced by the generic fatal error on the page, so no text is
    ''' shown.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Session gefüllt?
            If Session("mServer") Is Nothing Then

                ' nein, neu initialisieren
                Call InitDatabase()
            Else

                ' ja, wieder auslesen
                SyncLock Session
                    ' InitDatabase writes both keys together, so only mServer is checked and
                    ' mDatabase is assumed to be present with it.
                    _server = Session("mServer")
                    _database = CType(Session("mDatabase"), Database)
                End SyncLock
            End If

            Call ShowCopy()
        Catch ex As Exception
            If (_logger.IsErrorEnabled) Then _logger.Error("Exception while loading page", ex)
            WebSupport.ShowError(Resources.ErrorString.FatalError, Me.Page, False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs only when the session has no server yet. The objects are stored in the session only
    ''' after opening, indexing and positioning all succeed, so a failure leaves the session empty
    ''' and the next load tries again.
    ''' </summary>
    Private Sub InitDatabase()
        Try

            ' Server erzeugen
            _server = New ServerClass()

            ' Datenbank öffnen
            _database = CType(_server.Open("C:\orgdb50\braraVioCRM2010-Professional.odb", "ADMIN"), Database)

            ' Indizierung aktivieren und an den Anfang
            _database.Tables("Adressen").Indexes.ActivateDefault()
            ' The table is moved to its first record only when the database is first opened. Later
            ' loads keep whatever record the shared table is positioned on, and the text describes
            ' that record.
            _database.Tables("Adressen").GoTop()

            ' Datenbank in der Session ablegen
            SyncLock Session
                Session("mServer") = _server
                Session("mDatabase") = _database
            End SyncLock
        Catch ex As Exception

            ' Fehler beim Initialisieren
            Throw
        End Try
    End Sub

    Private Sub ShowCopy()

        Dim adr As String
        Dim anspr As String
        ' Each value is the trimmed result of a parser expression evaluated against the current
        ' record. The postal address always comes first, followed by CRLF.
        Dim textToCopy As String = Trim(_database.Parser.CreateRequest("Postanschrift()").Evaluate()) & vbCrLf


        ' Telefon..
        adr = Trim(_database.Parser.CreateRequest("Telefon1()").Evaluate())
        ' A line is added only for non-empty values, so a missing number leaves no bare label.
        ' Phone and fax lines start with a lone CR, while e-mail lines start with CRLF. For
        ' example, address "A" and phone "1" give "A" CRLF CR "Tel.: " TAB "1".
        If Len(adr) > 0 Then
            textToCopy = textToCopy & vbCr & "Tel.: " & vbTab & adr
        End If

        ' Telefax..
        adr = Trim(_database.Parser.CreateRequest("Telefax()").Evaluate())
        If Len(adr) > 0 Then
            textToCopy = textToCopy & vbCr & "Fax : " & vbTab & adr
        End If

        ' EMails..
        adr = Trim(_database.Parser.CreateRequest("EMail()").Evaluate())
        If Len(adr) > 0 Then
            textToCopy = textToCopy & vbCrLf & "E-Mail: " & vbTab & adr
        End If

        ' Homepage..
        Dim mDocument As braraVio.Interop.DbServer.Document = _database.Tables("Adressen").Fields("URL").Value
        ' The URL field holds a Document object. Its LinkName is appended as it is, without
        ' trimming or an empty check.
        If Not mDocument Is Nothing Then
            adr = mDocument.LinkName
            textToCopy = textToCopy & vbCr & "Web: " & vbTab & adr
        End If

        ' Leerzeile einfügen..
        textToCopy = textToCopy & vbCr

        ' Ansprechpartner hinzufügen..
        anspr = Trim(_database.Parser.CreateRequest("Ansprechpartner->FrauHerr & "" """ & " & NamePerson()").Evaluate())
        If Len(anspr) > 0 Then
            textToCopy = textToCopy & vbCr & anspr
        End If

        ' Telefon..
        adr = Trim(_database.Parser.CreateRequest("TelefonPerson()").Evaluate())
        If Len(adr) > 0 Then
            textToCopy = textToCopy & vbCr & "Tel.: " & vbTab & adr
        End If

        ' Mobil
        adr = Trim(_database.Parser.CreateRequest("TelefonMobilPerson()").Evaluate())
        If Len(adr) > 0 Then
            textToCopy = textToCopy & vbCr & "Mobil.: " & vbTab & adr
        End If

        ' Telefax..
        adr = Trim(_database.Parser.CreateRequest("TelefaxPerson()").Evaluate())
        If Len(adr) > 0 Then
            textToCopy = textToCopy & vbCr & "Fax : " & vbTab & adr
        End If

        ' EMails..
        adr = Trim(_database.Parser.CreateRequest("EMailPerson()").Evaluate())
        If Len(adr) > 0 Then
            textToCopy = textToCopy & vbCrLf & "E-Mail: " & vbTab & adr
        End If

        txtCopy.Text = textToCopy
    End Sub
End Class
End Namespace
