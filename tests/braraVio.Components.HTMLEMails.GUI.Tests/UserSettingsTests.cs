/*
 * Checks how UserSettings picks the mail account from the user's private property and writes that
 * choice back. Each test instance copies the sample database into its own temporary folder, and
 * Dispose deletes that folder, so writes never reach the shipped file.
 */
using System;
using System.IO;
using braraVio.Components.HTMLEMails.GUI;
using braraVio.Interop.DbServer;
using Xunit;

public sealed class UserSettingsTests : IDisposable
{
    private readonly string _dir = Path.Combine(Path.GetTempPath(), "osfm-settings-" + Guid.NewGuid().ToString("N"));
    private readonly string _dbFile;

    public UserSettingsTests()
    {
        Directory.CreateDirectory(_dir);
        _dbFile = Path.Combine(_dir, "crm.odb");
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "crm.odb"), _dbFile);
    }

    public void Dispose() => Directory.Delete(_dir, true);

    private Database Open() => new ServerClass().Open(_dbFile, "ADMIN", "secret");

    [Fact]
    public void UserSettings_ChooseTheAccountBySource_AndStoreTheChoice()
    {
        var db = Open();
        var settings = new UserSettings(db, db.Users.CurrentUser);
        Assert.Equal(AccountTypes.User, settings.AccountType);           // OSFM_AdressSource 1
        Assert.Equal("crm@example.test", settings.EMail);

        settings.AccountType = AccountTypes.Tenant;
        // ChangeAccount switches Account to the chosen account and WriteAdressSource persists the
        // choice; reopening the file shows the stored value, which for the tenant choice is "3".
        settings.ChangeAccount();
        settings.WriteAdressSource();
        Assert.True(settings.IsAccountChanged);
        Assert.Same(settings.TenantAccount, settings.Account);

        db = Open();
        Assert.Equal("3", db.Users.CurrentUser.PrivateProperties["OSFM_AdressSource"].Value);
        Assert.Equal(AccountTypes.Tenant, new UserSettings(db, db.Users.CurrentUser).AccountType);
    }

    [Fact]
    public void UserSettings_WithoutASource_TakeTheTenantAccount_AndWriteIt()
    {
        var db = Open();
        // An unrecognised source value makes the constructor fall back to the tenant account and
        // store that choice at once, as the fresh Open below shows without any explicit write
        // call.
        db.Users.CurrentUser.PrivateProperties["OSFM_AdressSource"].Value = "kein";

        var settings = new UserSettings(db, db.Users.CurrentUser);

        Assert.Equal(AccountTypes.Tenant, settings.AccountType);
        Assert.Equal("3", Open().Users.CurrentUser.PrivateProperties["OSFM_AdressSource"].Value);
    }
}
