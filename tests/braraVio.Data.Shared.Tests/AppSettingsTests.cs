/*
 * Exercises the shared AppSettings singleton against a throwaway folder: the constructor points
 * XDG_DATA_HOME at a fresh temp directory, and Dispose restores the old value and deletes the
 * folder. One test saves user-scope values as JSON, clears the in-memory list and reloads twice
 * through a subclass that reaches the protected Load. The other checks that a user-scope read with
 * a fallback leaves an application-scope entry of the same name untouched.
 */
using System;
using System.IO;
using System.Linq;
using braraVio.Data.Contracts;
using braraVio.Data.Shared;
using Xunit;

namespace braraVio.Data.Shared.Tests
{
    public sealed class AppSettingsTests : IDisposable
    {
        /// <summary>
        /// Every setting the tests write uses this namespace, so lookups and the Single checks see
        /// only these entries.
        /// </summary>
        private const string Space = "braraVio.Data.Shared.Tests.AppSettingsTests";

        // AppSettings files live under the user's local data folder, here pointed at a temp folder.
        private readonly string _folder = Path.Combine(Path.GetTempPath(), "appsettings-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Captured at construction so Dispose can put the variable back, even when it was unset
        /// and this is null.
        /// </summary>
        private readonly string _previous = Environment.GetEnvironmentVariable("XDG_DATA_HOME");

        public AppSettingsTests()
        {
            Directory.CreateDirectory(_folder);
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", _folder);
        }

        public void Dispose()
        {
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", _previous);
            Directory.Delete(_folder, true);
        }

        /// <summary>Reaches the protected Load, which fills <see cref="AppSettings.Instance"/> from its files.</summary>
        private sealed class Loader : AppSettings
        {
            public void LoadFiles() => Load();
        }

        [Fact]
        public void UserSettings_AreSavedAsJsonAndLoadedBackOnce()
        {
            var settings = AppSettings.Instance;
            // Confirms the redirected variable took effect before anything is written.
            Assert.StartsWith(_folder, settings.UserScopeFilename);
            settings.SetValue("Ratio", 1.5, AppSettingsScope.User, Space);
            settings.SetValue("Title", "Kunden", AppSettingsScope.User, Space);
            settings.Save();
            Assert.Contains("\"Kunden\"", File.ReadAllText(settings.UserScopeFilename));

            // Empties the in-memory list so the values read next can only come from the saved
            // file.
            settings.Settings.Clear();
            new Loader().LoadFiles();
            // A second load must not duplicate entries; the Single check below expects Ratio
            // exactly once.
            new Loader().LoadFiles();

            Assert.Equal(1.5, settings.GetValue<double>("Ratio", Space));
            Assert.Equal("Kunden", settings.GetValue<string>("Title", Space));
            Assert.Single(settings.Settings, p => p.NameSpace == Space && p.Name == "Ratio");
            // An absent name returns the supplied default, 7.
            Assert.Equal(7, settings.GetValue("Missing", 7, nspace: Space));
        }

        [Fact]
        public void ReadingAUserSettingWithFallback_KeepsTheApplicationSettingOfTheSameName()
        {
            var settings = AppSettings.Instance;
            settings.SetValue("Server", "crm01", AppSettingsScope.Application, Space);

            // No user-scope Server exists, so the fallback "localhost" comes back even though an
            // application-scope entry of that name holds "crm01".
            Assert.Equal("localhost", settings.GetValue("Server", "localhost", nspace: Space, scope: AppSettingsScope.User));

            Assert.Equal("crm01", settings.Settings.Single(p => p.NameSpace == Space && p.Name == "Server" && p.Scope == AppSettingsScope.Application).Value);
            // Instance is shared across tests, so its entries are cleared before leaving.
            settings.Settings.Clear();
        }
    }
}
