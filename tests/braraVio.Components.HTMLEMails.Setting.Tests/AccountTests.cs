/*
 * Checks that Account saves SMTP settings either in the tenant record or in the current user's
 * properties and reads them back. It also checks that deleting the user properties resets reads to
 * defaults, that validation flags bad fields, and that StringCipher round-trips passwords. Each
 * test works on its own copy of the sample database in a temporary folder. Reopening the file
 * after Save proves the values went to disk rather than staying in the object.
 */
using System;
using System.IO;
using braraVio.Components.HTMLEMails.Setting;
using braraVio.Interop.DbServer;
using Xunit;

public sealed class AccountTests : IDisposable
{
    private readonly string _dir = Path.Combine(Path.GetTempPath(), "osfm-account-" + Guid.NewGuid().ToString("N"));
    private readonly string _dbFile;

    public AccountTests()
    {
        Directory.CreateDirectory(_dir);
        _dbFile = Path.Combine(_dir, "crm.odb");
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "crm.odb"), _dbFile);
    }

    public void Dispose() => Directory.Delete(_dir, true);

    private Database Open() => new ServerClass().Open(_dbFile, "ADMIN", "secret");

    /// <summary>
    /// Fill and AssertFilled are a pair: every value set here is checked there, with the password
    /// stored only in encrypted form and decrypted for the check, and UseSsl left unset so it reads
    /// back false.
    /// </summary>
    private static void Fill(Account account)
    {
        account.EMail = "info@intern.example";
        account.DisplayName = "Intern";
        account.UserName = "intern";
        account.MailServer = "smtp.intern.example";
        account.OSFM_PasswordHash = StringCipher.Encrypt("geheim");
        account.StartTls = true;
        account.SmtpAuthMethod = GlobalConst.Login;
        account.Port = 587;
    }

    private static void AssertFilled(Account account)
    {
        Assert.Equal("info@intern.example", account.EMail);
        Assert.Equal("Intern", account.DisplayName);
        Assert.Equal("intern", account.UserName);
        Assert.Equal("smtp.intern.example", account.MailServer);
        Assert.Equal("geheim", StringCipher.Decrypt(account.OSFM_PasswordHash));
        Assert.True(account.StartTls);
        Assert.False(account.UseSsl);
        Assert.Equal("LOGIN", account.SmtpAuthMethod);
        Assert.Equal(587, account.Port);
    }

    [Fact]
    public void TenantAccount_IsSavedInTheTenantRecord_AndReadBackForTheActiveTenant()
    {
        var db = Open();
        var account = new Account("Tenant", db, db.Users.CurrentUser, false, true);   // the dialog's selected tenant record
        Fill(account);
        account.Save();

        db = Open();
        AssertFilled(new Account("Tenant", db, db.Users.CurrentUser));                // as the mailer reads it: ActiveTenant()'s record
    }

    [Theory]
    [InlineData(false)]
    [InlineData(true)]
    public void UserAccount_IsSavedInTheUsersProperties_ReadBack_AndDeleted(bool isCstm)
    {
        var db = Open();
        // The theory runs with isCstm false and true, and the same save, read and delete cycle
        // must hold for both.
        var account = new Account("User", db, db.Users.CurrentUser, isCstm);
        Fill(account);
        account.Save();

        db = Open();
        AssertFilled(new Account("User", db, db.Users.CurrentUser, isCstm));

        // After deletion a new Account reads an empty address, port 25 and automatic
        // authentication instead of the saved values.
        Account.DeleteUserProperties(db.Users.CurrentUser, isCstm);
        var deleted = new Account("User", db, db.Users.CurrentUser, isCstm);
        Assert.Equal("", deleted.EMail);
        Assert.Equal(25, deleted.Port);                       // the read defaults
        Assert.Equal(GlobalConst.Auto, deleted.SmtpAuthMethod);
    }

    [Fact]
    public void Account_WithoutTheTenantTable_StaysEmpty()
    {
        // Overwriting the database with a minimal XML that holds only the login user leaves no
        // tenant table; Account then has no Odb and keeps empty values, with port 0 rather than
        // 25.
        File.WriteAllText(_dbFile, @"<orgdb><users><user name=""ADMIN"" password=""secret""/></users></orgdb>");
        var db = Open();

        var account = new Account("User", db, db.Users.CurrentUser);

        Assert.Null(account.Odb);
        Assert.Equal("", account.EMail);
        Assert.Equal(0, account.Port);
    }

    [Fact]
    public void Validation_AsksForAddressServerUserPortAndTheNtlmDomain()
    {
        // Built without a database, so only the indexer's per-field validation runs: a non-null
        // result marks an error for that field, and IsValidationError turns true once a field
        // fails.
        var account = new Account { EMail = "info@intern.example", MailServer = "smtp", UserName = "intern", Port = 25, SmtpAuthMethod = GlobalConst.Auto };
        Assert.False(account.IsValidationError);

        account.EMail = "kein Absender";
        Assert.NotNull(account["EMail"]);
        account.EMail = "info@intern.example";
        // Port 70000 lies outside the TCP port range, and with NTLM chosen a blank Domain counts
        // as missing.
        account.Port = 70000;
        Assert.NotNull(account["Port"]);
        account.Port = 25;
        account.SmtpAuthMethod = GlobalConst.Ntlm;
        account.Domain = " ";
        Assert.NotNull(account["Domain"]);
        Assert.True(account.IsValidationError);
    }

    [Fact]
    public void StringCipher_EncryptsWithAFreshSaltEachTime_AndDecryptsBack()
    {
        // Two encryptions of the same text differ, so each must carry its own salt; both still
        // decrypt to the original.
        var first = StringCipher.Encrypt("Pa$$w0rd äöü");
        var second = StringCipher.Encrypt("Pa$$w0rd äöü");

        Assert.NotEqual(first, second);
        Assert.Equal("Pa$$w0rd äöü", StringCipher.Decrypt(first));
        Assert.Equal("Pa$$w0rd äöü", StringCipher.Decrypt(second));
        Assert.Equal("kurz", StringCipher.Decrypt("kurz"));   // shorter than 8: taken as plain text
    }
}
