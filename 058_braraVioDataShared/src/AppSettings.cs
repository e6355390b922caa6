/*
 * Keeps a process-wide list of settings in memory, keyed by namespace and name, and loads and
 * saves it through two JSON files named after the entry assembly: one for application scope and
 * one for the local user. The first read of Instance builds the object and loads both files. After
 * that, GetValue and SetValue work only on the in-memory list, and nothing reaches disk until Save
 * or SaveAsync runs. When no namespace is passed, the calling class's full name is taken from the
 * stack trace. Values are kept as text and converted with the de-DE culture in both directions.
 */
namespace braraVio.Data.Shared {
    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Reflection;
    using System.Text;
    using System.Threading.Tasks;

    using log4net;

    using Newtonsoft.Json;

    using braraVio.Common.Diagnostics;

    using braraVio.Data.Contracts;

    using TB.ComponentModel;

    #region Type: AppSettings

    public class AppSettings : IAppSettings {
        private static readonly ILog _logger = typeof(AppSettings).Logger();
        /// <inheritdoc />
        public ICollection<IAppSetting> Settings { get; } = new List<IAppSetting>();
        /// <summary>
        /// Resolves to &lt;application data folder&gt;/Settings/&lt;entry assembly
        /// name&gt;.settings, for example ...\Settings\MyTool.settings. This file receives only the
        /// settings whose Scope is Application.
        /// </summary>
        public string ApplicationScopeFilename { get { return Path.Combine(SystemConstants.ApplicationScopeDataFolder, "Settings", Assembly.GetEntryAssembly()?.GetName().Name) + ".settings"; } }
        /// <summary>
        /// Same layout under the local user data folder; this file receives the User-scope
        /// settings.
        /// </summary>
        public string UserScopeFilename { get { return Path.Combine(SystemConstants.LocalUserScopeDataFolder, "Settings", Assembly.GetEntryAssembly()?.GetName().Name) + ".settings"; } }

        private static AppSettings _instance;
        /// <summary>
        /// Gets the instance.
        /// </summary>
        /// <value>The instance.</value>
        public static AppSettings Instance {
            get {
                if (_instance != null) { return _instance; }
                // _instance is assigned before Load runs because LoadSettings adds entries through
                // Instance.Settings. Reading Instance during the load therefore returns this same
                // object instead of building another one.
                _instance = new AppSettings();
                _instance.Load();
                return _instance;
            }
        }

        /// <inheritdoc />
        public T GetValue<T>(String name, String nspace = null) {
            if (String.IsNullOrEmpty(nspace)) {
                // Frame 1 is the method that called GetValue, so a call from class Grid in
                // namespace My.Ui looks up "My.Ui.Grid". A call routed through a helper method
                // gets the helper's class instead.
                var caller = new StackTrace().GetFrame(1).GetMethod();
                nspace = caller?.DeclaringType?.Namespace + "." + caller?.DeclaringType?.Name;
            }
            // The namespace is compared ignoring case but the name exactly, and scope is not
            // checked, so the first entry of any scope in list order wins.
            var setting = Settings.FirstOrDefault(p => p.NameSpace.Equals(nspace, StringComparison.InvariantCultureIgnoreCase) && p.Name == name);
            // The stored text is converted with de-DE, the same culture used when writing, so a
            // number this class wrote as "1,5" reads back as 1.5. A missing setting gives
            // default(T), such as 0 or null.
            if (setting != null) { return setting.Value.To<T>(new CultureInfo("de-DE")); }
            return default(T);
        }

        /// <inheritdoc />
        public T GetValue<T>(String name, T fallback, Boolean autosave = false, String nspace = null, AppSettingsScope scope = AppSettingsScope.User) {
            if (String.IsNullOrEmpty(nspace)) {
                var caller = new StackTrace().GetFrame(1).GetMethod();
                nspace = caller?.DeclaringType?.Namespace + "." + caller?.DeclaringType?.Name;
            }
            // Unlike the first overload, this lookup also requires the scope to match. A User
            // request therefore does not see an Application entry with the same name and adds its
            // own entry next to it.
            var setting = Settings.FirstOrDefault(p => p.NameSpace.Equals(nspace, StringComparison.InvariantCultureIgnoreCase) && p.Scope == scope && p.Name == name);
            if (setting == null) {
                var created = new AppSetting {
                                                 Name = name,
                                                 NameSpace = nspace,
                                                 Scope = scope
                                             };
                // A null fallback still adds the entry, with Value and ValueType left null.
                // Otherwise the value is stored as de-DE text and ValueType gets the runtime
                // type's short name, such as Int32.
                if (fallback != null) {
                    created.Value = ((Object)fallback).To<String>(new CultureInfo("de-DE"));
                    created.ValueType = fallback.GetType().Name;
                }
                Settings.Add(created);
                // Without autosave, the new entry exists only in memory until Save is called.
                if (autosave) { Save(); }
                // The caller gets the fallback object itself, not the result of a round trip
                // through the stored text.
                return fallback;
            }
            return setting.Value.To<T>(new CultureInfo("de-DE"));
        }

        /// <summary>
        /// Loads this instance.
        /// </summary>
        protected void Load() {
            // Without an entry assembly name there are no file paths to build, so nothing loads.
            // The application file is read first, and LoadSettings skips names already present, so
            // its entries take precedence over user entries with the same namespace and name.
            if (String.IsNullOrEmpty(Assembly.GetEntryAssembly()?.GetName().Name)) { return; }
            LoadSettings(ApplicationScopeFilename);
            LoadSettings(UserScopeFilename);
        }

        /// <summary>
        /// Loads this instance asynchronous.
        /// </summary>
        protected async Task LoadAsync() {
            // Same order and precedence as Load, awaiting each file in turn.
            if (String.IsNullOrEmpty(Assembly.GetEntryAssembly()?.GetName().Name)) { return; }
            await LoadSettingsAsync(ApplicationScopeFilename);
            await LoadSettingsAsync(UserScopeFilename);
        }

        /// <summary>
        /// Loads the settings.
        /// </summary>
        /// <param name="filename">The filename.</param>
        private static void LoadSettings(String filename) {
            try {
                // A missing file is not an error; that scope simply starts empty.
                if (!File.Exists(filename)) { return; }
                using (System.IO.Stream opt = new FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.Read)) {
                    // The whole file is read in a single call, with its length cast to Int32. A
                    // short read is logged and the file is ignored.
                    var bytesToRead = (Int32)opt.Length;
                    var data = new Byte[bytesToRead];
                    var bytesRead = opt.Read(data, 0, bytesToRead);
                    opt.Close();
                    if (bytesRead != bytesToRead) {
                        _logger.Error("FAILED reading application scope settings from '" + filename + "'");
                        return;
                    }
                    var jsonData = Encoding.UTF8.GetString(data);
                    // The JSON is an array of AppSetting objects. A document that is just null
                    // deserializes to null and is logged as a warning, while malformed JSON throws
                    // into the catch below.
                    var settings = JsonConvert.DeserializeObject<ICollection<AppSetting>>(jsonData);
                    if (settings == null) {
                        _logger.Warn("Application scoped settings file is empty");
                        return;
                    }
                    foreach (var setting in settings) {
                        // Entries go into the shared Instance, not into the object running Load.
                        // An entry is added only when no entry with the same namespace and name
                        // exists, both compared ignoring case. Scope is not part of the match, and
                        // within one file the first of two such entries wins.
                        if (Instance.Settings.FirstOrDefault(p => p.NameSpace.Equals(setting.NameSpace, StringComparison.InvariantCultureIgnoreCase) && p.Name.Equals(setting.Name, StringComparison.InvariantCultureIgnoreCase)) == null) { Instance.Settings.Add(setting); }
                    }
                }
            }
            catch (Exception e) {
                // Errors are logged and swallowed, so callers of Load never see a failed file;
                // they just get fewer settings.
                _logger.Error(e);
            }
        }

        /// <summary>
        /// Loads the settings asynchronous.
        /// </summary>
        /// <param name="filename">The filename.</param>
        private static async Task LoadSettingsAsync(String filename) {
            try {
                if (!File.Exists(filename)) { return; }
                using (System.IO.Stream opt = new FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.Read)) {
                    var bytesToRead = (Int32)opt.Length;
                    var data = new Byte[bytesToRead];
                    // Same steps as LoadSettings, with an asynchronous read.
                    var bytesRead = await opt.ReadAsync(data, 0, bytesToRead);
                    opt.Close();
                    if (bytesRead != bytesToRead) {
                        _logger.Error("FAILED reading application scope settings from '" + filename + "'");
                        return;
                    }
                    var jsonData = Encoding.UTF8.GetString(data);
                    var settings = JsonConvert.DeserializeObject<ICollection<AppSetting>>(jsonData);
                    if (settings == null) {
                        _logger.Warn("Application scoped settings file is empty");
                        return;
                    }
                    foreach (var setting in settings) {
                        if (Instance.Settings.FirstOrDefault(p => p.NameSpace.Equals(setting.NameSpace, StringComparison.InvariantCultureIgnoreCase) && p.Name.Equals(setting.Name, StringComparison.InvariantCultureIgnoreCase)) == null) { Instance.Settings.Add(setting); }
                    }
                }
            }
            catch (Exception e) {
                _logger.Error(e);
            }
        }

        /// <summary>
        /// Sets the value of a setting.
        /// </summary>
        /// <param name="name">The name.</param>
        /// <param name="value">The value.</param>
        /// <param name="scope">The scope.</param>
        /// <param name="nspace">The namespace.</param>
        public void SetValue(String name, Object value, AppSettingsScope scope = AppSettingsScope.User, String nspace = null) {
            if (String.IsNullOrEmpty(nspace)) {
                var caller = new StackTrace().GetFrame(1).GetMethod();
                nspace = caller?.DeclaringType?.Namespace + "." + caller?.DeclaringType?.Name;
            }
            // The lookup ignores scope, like GetValue without a fallback. The scope argument is
            // used only when a new entry is created, so an existing entry keeps its scope.
            var setting = Settings.FirstOrDefault(p => p.NameSpace.Equals(nspace, StringComparison.InvariantCultureIgnoreCase) && p.Name == name);
            var create = false;
            if (setting == null) {
                setting = new AppSetting {
                                             Name = name,
                                             NameSpace = nspace,
                                             Scope = scope
                                         };
                create = true;
            }
            // A null value on a new entry adds it with Value null. On an existing entry it clears
            // Value but leaves the old ValueType. Nothing is written to disk here.
            if (value != null) {
                setting.Value = value.To<String>(new CultureInfo("de-DE"));
                setting.ValueType = value.GetType().Name;
            }
            else if (!create) { setting.Value = null; }
            if (create) { Settings.Add(setting); }
        }

        public void Save() {
            try {
                if (String.IsNullOrEmpty(Assembly.GetEntryAssembly()?.GetName().Name)) { return; }
                // Each scope goes to its own file, application first. Both calls act on
                // Instance.Settings, whichever object Save is called on.
                SaveSettings(AppSettingsScope.Application, ApplicationScopeFilename);
                SaveSettings(AppSettingsScope.User, UserScopeFilename);
            }
            catch (Exception e) {
                _logger.Error(e);
            }
        }

        public async Task SaveAsync() {
            try {
                if (String.IsNullOrEmpty(Assembly.GetEntryAssembly()?.GetName().Name)) { return; }
                // ConfigureAwait(false) lets the second write and what follows continue on any
                // thread instead of the caller's context.
                await SaveSettingsAsync(AppSettingsScope.Application, ApplicationScopeFilename).ConfigureAwait(false);
                await SaveSettingsAsync(AppSettingsScope.User, UserScopeFilename).ConfigureAwait(false);
            }
            catch (Exception e) {
                _logger.Error(e);
            }
        }

        /// <summary>
        /// Saves the settings.
        /// </summary>
        /// <param name="scope">The scope.</param>
        /// <param name="filename">The filename.</param>
        private static void SaveSettings(AppSettingsScope scope, String filename) {
            try {
                // The Where query is lazy, so Any and SerializeObject each enumerate the list as
                // it is at that moment.
                var settings = Instance.Settings.Where(p => p.Scope == scope);
                if (!settings.Any()) {
                    // With no entries for this scope the file is deleted, so emptying a scope in
                    // memory and saving removes its file.
                    if (File.Exists(filename)) { File.Delete(filename); }
                    return;
                }
                var jsonData = JsonConvert.SerializeObject(settings, Formatting.Indented);
                var data = Encoding.UTF8.GetBytes(jsonData);
                var folder = Path.GetDirectoryName(filename);
                // The Settings folder is created on the first save.
                if (!String.IsNullOrEmpty(folder) && !Directory.Exists(folder)) { Directory.CreateDirectory(folder); }
                // FileMode.Create truncates an existing file, so a shorter JSON text leaves no old
                // bytes behind. FileShare.None keeps other handles from opening the file while it
                // is written.
                using (System.IO.Stream opt = new FileStream(filename, FileMode.Create, FileAccess.Write, FileShare.None)) {
                    opt.Write(data, 0, data.Length);
                    opt.Close();
                }
            }
            catch (Exception e) {
                // Failures are logged and swallowed here, so one scope failing does not stop the
                // other from being saved.
                _logger.Error(e);
            }
        }

        /// <summary>
        /// Saves the settings asynchronous.
        /// </summary>
        /// <param name="scope">The scope.</param>
        /// <param name="filename">The filename.</param>
        private static async Task SaveSettingsAsync(AppSettingsScope scope, String filename) {
            try {
                var settings = Instance.Settings.Where(p => p.Scope == scope);
                if (!settings.Any()) {
                    if (File.Exists(filename)) { File.Delete(filename); }
                    return;
                }
                var jsonData = JsonConvert.SerializeObject(settings, Formatting.Indented);
                var data = Encoding.UTF8.GetBytes(jsonData);
                var folder = Path.GetDirectoryName(filename);
                if (!String.IsNullOrEmpty(folder) && !Directory.Exists(folder)) { Directory.CreateDirectory(folder); }
                using (System.IO.Stream opt = new FileStream(filename, FileMode.Create, FileAccess.Write, FileShare.None)) {
                    // Same steps as SaveSettings, with an asynchronous write.
                    await opt.WriteAsync(data, 0, data.Length);
                    opt.Close();
                }
            }
            catch (Exception e) {
                _logger.Error(e);
            }
        }

        #region Overrides

        /// <inheritdoc />
        public override string ToString() {
            return String.Format("AppSettings: count={0}", Settings.Count);
        }

        #endregion
    }

    #endregion
}
