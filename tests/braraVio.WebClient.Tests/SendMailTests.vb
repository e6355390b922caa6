Imports System.Diagnostics
Imports System.IO
Imports System.Net.Http

''' <summary>
''' SendMailAdressen (the page names the control's address table): the mail goes to the current address
''' through the SMTP server of config.xml, Debian's aiosmtpd on a free port here; a mail without subject is refused.
''' </summary>
<Collection("site")>
Public Class SendMailTests

    ''' <summary>
    ''' The dialog for one address record, with the braces of its oid URL-encoded.
    ''' </summary>
    Private Const Url As String = "Library/Plugin/SendMailAdressen.aspx?table=Adressen&recordoid=%7B6f1c2b3a-0d4e-4f5a-9b6c-7d8e9f0a1b2c%7D"
    Private ReadOnly _site As TestSite

    Public Sub New(site As TestSite)
        _site = site
    End Sub

    Private Function Send(client As HttpClient, subject As String) As String
        Dim page As String = TestSite.GetPage(client, Url)
        Assert.Contains("<td>Angebot Schmidt</td>", page)
        Return TestSite.PostBack(client, Url, page, New Dictionary(Of String, String) From {
            {"sendMail1$txtSubject", subject}, {"sendMail1$txtMessage", "Guten Tag, anbei das Angebot."}, {"sendMail1$btnOk", "OK"}})
    End Function

    <Fact>
    Public Sub SendMailAdressen_MailsTheAddressThroughTheSmtpServer()
        Dim port As Integer = TestSite.FreePort()
        Dim config As String = Path.Combine(_site.Root, "Templates", "CRM", "config.xml")
        ' Points config.xml's mail port at the free port; the file belongs to the shared site, so
        ' the change stays for later tests.
        File.WriteAllText(config, File.ReadAllText(config).Replace("<MailPort>25<", "<MailPort>" & port & "<"))
        Dim received As New Text.StringBuilder
        ' Python's -u keeps the server's output unbuffered, so each line reaches the handler as
        ' soon as it is printed.
        Dim smtp As Process = _site.Start(New ProcessStartInfo("/usr/bin/python3", "-u -m aiosmtpd -n -l 127.0.0.1:" & port), port)
        AddHandler smtp.OutputDataReceived, Sub(sender, e)
                                                ' Output arrives on another thread, which is why the
                                                ' shared builder is locked.
                                                SyncLock received
                                                    received.AppendLine(e.Data)
                                                End SyncLock
                                            End Sub

        Assert.Contains("window.close();", Send(_site.LoggedInClient(), "Ihr Angebot"))

        ' Waits up to 50 × 100 ms, about five seconds, for the end-of-message line; the asserts
        ' then check whatever has arrived by that point.
        For attempt As Integer = 1 To 50
            SyncLock received
                If received.ToString().Contains("END MESSAGE") Then Exit For
            End SyncLock
            Threading.Thread.Sleep(100)
        Next
        Dim mail As String = received.ToString()
        Assert.Contains("From: vertrieb@example.test", mail)
        Assert.Contains("To: peter.schmidt@example.test", mail)
        Assert.Contains("Subject: Ihr Angebot", mail)
    End Sub

    <Fact>
    Public Sub SendMailAdressen_WithoutSubject_IsRefused()
        Dim page As String = Send(_site.LoggedInClient(), "")

        ' Without a subject, the dialog alerts and does not close itself.
        Assert.Contains("alert(""no subject"");", page)
        Assert.DoesNotContain("window.close();", page)
    End Sub

End Class
