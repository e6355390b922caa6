/*
 * Drives the mail component end to end against a local SMTP server, both through the external host
 * process and directly through Mailer, MailController and Account. Each test copies the sample
 * database into its own temporary folder and edits the user's SMTP properties in that XML file
 * before opening it. It then checks the messages the server wrote to disk and the send log table.
 * Mailer calls follow one order: Init with database and user, OpenSmtpConnection, CreateNewMail,
 * one send, then CloseSmtpConnection.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using braraVio.Components.HTMLEMails;
using braraVio.Components.HTMLEMails.Setting;
using braraVio.Interop.DbServer;
using MimeKit;
using Xunit;

public sealed class HtmlEMailsTests : IDisposable
{
    private static readonly string Data = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data");
    private readonly string _dir = Path.Combine(Path.GetTempPath(), "osfm-" + Guid.NewGuid().ToString("N"));
    private readonly string _dbFile;

    public HtmlEMailsTests()
    {
        Directory.CreateDirectory(_dir);
        _dbFile = Path.Combine(_dir, "crm.odb");
        File.Copy(Path.Combine(Data, "crm.odb"), _dbFile);
    }

    public void Dispose() => Directory.Delete(_dir, true);

    // Sets (or with null removes) a property of the user's SMTP account in the database file.
    private void SetAccount(string name, object value)
    {
        var doc = XDocument.Load(_dbFile);
        // Single throws unless the file holds exactly one user and exactly one property of that
        // name, so a missing or duplicated property fails the test here rather than later.
        var property = doc.Descendants("user").Single().Element("properties").Elements("property").Single(p => (string)p.Attribute("name") == name);
        if (value == null) property.Remove();
        else property.Value = Convert.ToString(value);
        // Saved before any Open, so the database opened afterwards reads the edited value.
        doc.Save(_dbFile);
    }

    private Database Open() => new ServerClass().Open(_dbFile, "ADMIN", "secret");

    /// <summary>
    /// Runs CrmHost.exe under mono with the database path and credentials first, then the test's
    /// arguments, each wrapped in quotes so values with spaces stay whole; both output streams are
    /// read and joined into one text that serves as the failure message.
    /// </summary>
    private (int ExitCode, string Output) Host(params string[] args)
    {
        string host = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CrmHost.exe");
        var arguments = new[] { host, _dbFile, "ADMIN", "secret" }.Concat(args).Select(a => "\"" + a + "\"");
        var start = new ProcessStartInfo("mono", string.Join(" ", arguments)) { RedirectStandardOutput = true, RedirectStandardError = true, UseShellExecute = false };
        using var process = Process.Start(start);
        string output = process.StandardOutput.ReadToEnd() + process.StandardError.ReadToEnd();
        process.WaitForExit();
        return (process.ExitCode, output);
    }

    [Fact]
    public void Host_Mailer_SendsATextMail_AndWritesTheSendEntry()
    {
        using var smtp = new SmtpServer();
        // The account's port is pointed at the server's free port before opening, so sends reach
        // this server.
        SetAccount("OSFM_Port", smtp.Port);

        // After the class name, "+" separates the calls and their arguments, mirroring the direct
        // Mailer sequence used in the tests below.
        var (exitCode, output) = Host("braraVio.Components.HTMLEMails.Mailer", "Init", "@db", "@user", "+", "OpenSmtpConnection", "SMTP", "@user",
            "+", "CreateNewMail", "+", "SendTextMail", "kunde@example.test", "Angebot 4711", "Guten Tag.", "True", "+", "CloseSmtpConnection");

        Assert.True(exitCode == 0, output);
        Assert.Equal("Result: False", output.Split('\n')[0].Trim());   // no Limilabs licence: Init says so, and the mail goes out behind it
        var mail = Assert.Single(smtp.Received);
        Assert.Equal("Angebot 4711", mail.Subject);
        Assert.Equal("crm@example.test", mail.From.Mailboxes.Single().Address);
        Assert.Equal("kunde@example.test", mail.To.Mailboxes.Single().Address);
        Assert.Equal("Guten Tag.", mail.TextBody.Trim());

        // The send log gets one row per send, carrying the subject, success flag, current address
        // and contact, kind of mail and the SMTP dialogue, whose text includes the server's 250
        // reply.
        var sent = Open().Tables["OSFM_GesendeteEmails"];
        sent.GoTop();
        Assert.Equal(1, sent.RecCount);
        Assert.Equal("Angebot 4711", sent.Fields["Betreff"].Value);
        Assert.Equal(true, sent.Fields["Erfolgreich"].Value);
        Assert.Equal("Muster GmbH", sent.Fields["Adresse"].Value);       // PostAnschrift() of the current address
        Assert.Equal("Erika Muster", sent.Fields["Ansprechpartner"].Value);
        Assert.Equal("03 Text", sent.Fields["Art"].Value);
        Assert.Contains("250", (string)sent.Fields["SMTPLogFull"].Value);
    }

    [Fact]
    public void Mailer_AFailedSend_WritesTheSendEntryWithItsOwnError()
    {
        using var smtp = new SmtpServer();
        SetAccount("OSFM_Port", smtp.Port);
        var db = Open();
        var mailer = new Mailer();
        mailer.Init(db, db.Users.CurrentUser);
        mailer.OpenSmtpConnection("SMTP", db.Users.CurrentUser);
        mailer.CreateNewMail();

        // Sending a Word HTML file that does not exist fails before any SMTP traffic; the error
        // text is kept in ErrorDescription and the log row is still written, marked unsuccessful
        // and carrying that same text.
        mailer.SendWordHTML("kunde@example.test", "Angebot 4711", Path.Combine(_dir, "Angebot.htm"));
        mailer.CloseSmtpConnection();

        Assert.Contains("Angebot.htm' konnte nicht gefunden werden", mailer.ErrorDescription);
        Assert.Empty(smtp.Received);
        var sent = db.Tables["OSFM_GesendeteEmails"];
        sent.GoTop();
        Assert.Equal(1, sent.RecCount);
        Assert.Equal("Angebot 4711", sent.Fields["Betreff"].Value);
        Assert.Equal(false, sent.Fields["Erfolgreich"].Value);
        Assert.Equal(mailer.ErrorDescription, sent.Fields["Fehlerbeschreibung"].Value);
    }

    [Fact]
    public void Mailer_LogsIn_AndSendsAnHtmlMailWithAnAttachment()
    {
        // This server requires a login, so the account is switched to LOGIN authentication with
        // the matching password stored in encrypted form.
        using var smtp = new SmtpServer("crm", "geheim");
        SetAccount("OSFM_Port", smtp.Port);
        SetAccount("OSFM_SmtpAuthMethod", "LOGIN");
        SetAccount("OSFM_PasswordHash", StringCipher.Encrypt("geheim"));
        var db = Open();
        var mailer = new Mailer();

        mailer.Init(db, db.Users.CurrentUser);
        mailer.OpenSmtpConnection("SMTP", db.Users.CurrentUser);
        mailer.CreateNewMail();
        mailer.AddAttachment(Path.Combine(Data, "Bilder und Anhänge", "Angebot-4711.txt"));
        // The attachment added after CreateNewMail goes out with this send.
        mailer.SendHTMLMail("kunde@example.test", "Angebot 4711", "<p>Guten Tag,<br/>anbei das Angebot.</p>", false);
        mailer.CloseSmtpConnection();

        // An empty ErrorDescription, not null, marks success.
        Assert.Equal("", mailer.ErrorDescription);
        var mail = Assert.Single(smtp.Received);
        Assert.Equal("Angebot 4711", mail.Subject);
        Assert.Equal("kunde@example.test", mail.To.Mailboxes.Single().Address);
        Assert.Contains("<br/>anbei das Angebot.", mail.HtmlBody);
        var attachment = Assert.Single(mail.Attachments.OfType<MimePart>());
        Assert.Equal("Angebot-4711.txt", attachment.FileName);
    }

    [Fact]
    public void Mailer_SendsAWordHtmlMail_WhoseHttpsImageStaysRemote()
    {
        using var smtp = new SmtpServer();
        SetAccount("OSFM_Port", smtp.Port);
        var db = Open();
        var mailer = new Mailer();
        string htm = Path.Combine(_dir, "Angebot.htm");
        // The image's https source must be left as a link in the HTML body rather than embedded.
        File.WriteAllText(htm, "<html><body><p>Guten Tag,</p><img width=120 src=\"https://www.example.test/logo.png\"></body></html>");

        mailer.Init(db, db.Users.CurrentUser);
        mailer.OpenSmtpConnection("SMTP", db.Users.CurrentUser);
        mailer.CreateNewMail();
        mailer.SendWordHTML("kunde@example.test", "Angebot 4711", htm, false);
        mailer.CloseSmtpConnection();

        Assert.Equal("", mailer.ErrorDescription);
        var mail = Assert.Single(smtp.Received);
        Assert.Contains("src=\"https://www.example.test/logo.png\"", mail.HtmlBody);
    }

    [Fact]
    public void SendTestMail_SendsWithTheGivenAccount()
    {
        using var smtp = new SmtpServer();
        SetAccount("OSFM_Port", smtp.Port);
        var db = Open();
        // SendTestMail needs no Init or open connection; the given Account supplies the server
        // settings.
        var account = new Account("User", db, db.Users.CurrentUser);

        new Mailer().SendTestMail(account, "admin@example.test");

        var mail = Assert.Single(smtp.Received);
        Assert.EndsWith("braraVio HTML-E-Mails", mail.Subject);
        Assert.Equal("admin@example.test", mail.To.Mailboxes.Single().Address);
        Assert.Contains("Testnachricht gesendet", mail.HtmlBody);
    }

    [Fact]
    public void MailController_FillsTheTemplateFromTheCurrentRecords()
    {
        var path = Path.Combine(Data, "Angebot.osm");
        var template = Common.GetTemplate(path);
        template.Path = Path.GetDirectoryName(path);

        // CreateMail evaluates the template against the records current in the opened database,
        // filling sender, subject, recipients, copies, body and attachments.
        var mail = new MailController(Open()).CreateMail(template);

        Assert.Equal("crm@example.test", mail.Sender);
        Assert.Equal("Angebot 4711 für Muster GmbH", mail.Subject);
        Assert.Equal(new[] { "info@muster.example" }, mail.Recipients);
        Assert.Equal(new[] { "vertrieb@example.test" }, mail.CCs);
        Assert.Equal(BodyType.HTML, mail.BodyType);
        Assert.Equal("Guten Tag Erika Muster,<BR/>anbei erhalten Sie unser Angebot.<P/>Mit freundlichen Grüßen, braraVio CRM", mail.BodyHtmlText);
        var attachment = Assert.Single(mail.Attachments);
        Assert.True(attachment.AttachmentInfo.Exists);
        Assert.Equal("Angebot-4711.txt", attachment.FileName);
    }

    [Fact]
    public void MailController_StoresTheMailAsEmlInTheRecordsDocumentField()
    {
        var mail = new Mail("crm@example.test", "info@muster.example", "Angebot 4711", "<p>Guten Tag</p>", "Guten Tag");

        // PutMailIntoDb writes the plain text into the record's Memo field and the whole message
        // as an EML document into the named field of the record with object id a1.
        new MailController(Open()).PutMailIntoDb(mail, "Adressen", "Mail", "a1");

        var addresses = Open().Tables["Adressen"];
        Assert.True(addresses.FindOid("a1"));
        Assert.Equal("Guten Tag", addresses.Fields["Memo"].Value);
        var eml = Path.Combine(_dir, "stored.eml");
        addresses.Fields["Mail"].Document.SaveAs(eml);
        var stored = MimeMessage.Load(eml);
        Assert.Equal("Angebot 4711", stored.Subject);
        Assert.Equal("info@muster.example", stored.To.Mailboxes.Single().Address);
        Assert.Equal("<p>Guten Tag</p>", stored.HtmlBody);
    }

    [Fact]
    public void AddressList_IsSplit_AndAMalformedAddressIsRefused()
    {
        // Entries are split at semicolons, and both a bare address and a display name with an
        // address in square brackets are accepted. An entry with no address is dropped by
        // GetMailAddresses but makes GetMailAddressObjects throw FormatException.
        Assert.Equal(new[] { "a@muster.example", "erika@muster.example" },
            MailController.GetMailAddresses("a@muster.example; Erika Muster [erika@muster.example]; kein Empfänger"));
        Assert.Equal("Erika Muster", MailController.GetMailAddressObjects("a@muster.example;Erika Muster [erika@muster.example]")[1].DisplayName);
        Assert.Throws<FormatException>(() => MailController.GetMailAddressObjects("a@muster.example;kein Empfänger"));
    }

    [Fact]
    public void Mailer_RefusesToSendBeforeInit_AndWithoutAnAccount()
    {
        var mailer = new Mailer();
        // Sending before Init does not throw; it records a not-initialized error instead.
        mailer.SendTextMail("kunde@example.test", "Angebot", "Text");
        Assert.Contains("not initialized", mailer.ErrorDescription);
        Assert.False(mailer.Init(null, null));
        Assert.False(mailer.IsInitialized);

        // Init returns false and reports the licence error while still marking the mailer
        // initialized; with the address property removed, OpenSmtpConnection then throws for the
        // missing configuration.
        SetAccount("OSFM_EMail", null);
        var db = Open();
        Assert.False(mailer.Init(db, db.Users.CurrentUser));
        Assert.Contains("NoLicenseFile", mailer.ErrorDescription);
        Assert.True(mailer.IsInitialized);
        var error = Assert.Throws<ApplicationException>(() => mailer.OpenSmtpConnection("SMTP", db.Users.CurrentUser));
        Assert.Contains("keine HTML-E-Mails-Konfiguration", error.Message);
    }
}
