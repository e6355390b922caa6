/*
 * Finds theme assemblies named braraVio.ThemePack.<name> next to the executing assembly and
 * installs the Theme.xaml resource dictionary of a chosen theme. Each read of AvailableThemes
 * rescans the folder and fills a static name-to-path cache. Initialize and the name-based
 * InstallTheme overloads read AvailableThemes before indexing that cache. Initialize tries the
 * requested theme, then DefaultThemeName, then the first cached name. Every successful install
 * clears the target's merged dictionaries, inserts the theme and records it in CurrentTheme, which
 * is shared by application and control targets.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Shared.Windows.Properties;
using Application = System.Windows.Application;
using Thumb = System.Windows.Controls.Primitives.Thumb;


namespace braraVio.Shared.Windows
{
    public static class ThemesManager
    {
        #region constants as defined by convention

        public const string ThemesMoniker = "braraVio.ThemePack";

        #endregion

        #region public members

        /// <summary>
        /// Collection of all available/discovered themes
        /// </summary>
        public static IEnumerable<string> AvailableThemes
        {
            get
            {
                var themesFolder = ThemesFolder;
                // The placeholder key maps to a null path, so a later LoadTheme on it fails inside
                // the try, is logged, and yields null.
                if (!Directory.Exists(themesFolder))
                {
                    // add user info: "no themes installed"
                    _availableThemes.Add(Resources.Text_NoThemesInstalled, null);
                    return _availableThemes.Keys;
                }

                // The pattern matches every file with the moniker prefix, so symbol files come
                // back too and are filtered below.
                var themes = Directory.GetFiles(themesFolder, ThemesMoniker + ".*");
                foreach (var theme in themes)
                {
                    if (String.IsNullOrEmpty(theme)) continue;
                    var name = theme.Replace(ThemesMoniker + ".", "");
                    // Takes the text between the last path separator and the last dot, e.g.
                    // "...\braraVio.ThemePack.Dark.dll" gives "Dark".
                    int startPos = name.LastIndexOf('\\') + 1;
                    var endPos = name.LastIndexOf('.');
                    var currentTheme = name.Substring(startPos, endPos - startPos);
                    if (String.IsNullOrWhiteSpace(currentTheme)) continue;
                    // A .pdb yields the same name as its .dll, so skipping it keeps the cache
                    // pointing at the assembly.
                    var isPdb = Path.GetExtension(theme).Equals(".pdb", StringComparison.OrdinalIgnoreCase);
                    if (isPdb) continue;
                    // Entries are only added or updated and never removed, so the latest scanned
                    // path wins for a repeated name.
                    if (!_availableThemes.ContainsKey(currentTheme))
                    {
                        _availableThemes.Add(currentTheme, theme);
                        continue;
                    }
                    _availableThemes[currentTheme] = theme;
                }

                return _availableThemes.Keys;
            }
        }

        /// <summary>
        /// Folder where themes are available - 
        /// Convention: within folder where assemblies are 
        /// </summary>
        public static string ThemesFolder => GetThemesFolderAbsolute();
        /// <summary>
        /// Location is empty for an assembly without a file path, and the current directory is then
        /// used instead.
        /// </summary>
        public static string GetThemesFolderAbsolute()
        {
            var commandCenterCoreLocation = Assembly.GetExecutingAssembly()?.Location;
            var exePath = String.IsNullOrWhiteSpace(commandCenterCoreLocation)
                ? Environment.CurrentDirectory
                : Path.GetDirectoryName(commandCenterCoreLocation);
            // Both arguments are the same absolute path, so Path.Combine returns it unchanged and
            // themes are looked up in that folder itself.
            return Path.Combine(exePath ?? throw new Exception("Could not retrieve application folder."), exePath);
        }

        /// <summary>
        /// Initializes the ThemesManager and loads a custom theme with the given name 
        /// </summary>
        public static void Initialize(string themeName)
        {
            // use default if no theme was supplied
            if (string.IsNullOrEmpty(themeName)) themeName = DefaultThemeName;
            // throw if specified theme is not available
            if (AvailableThemes.All(p => p != themeName))
                throw new ArgumentException("Name '" + themeName + "' is not a valid theme name");
            // try to load user'd selected theme
            var theme = LoadTheme(themeName, _availableThemes[themeName]);
            // The cache indexing just above is valid because the AvailableThemes read refreshed
            // the cache. A null theme means loading failed and was logged.
            if (theme != null)
            {
                InstallTheme(Application.Current, theme);
                return;
            }

            // default to default theme, if available
            theme = _availableThemes.TryGetValue(DefaultThemeName, out var defaultThemePath) ? LoadTheme(DefaultThemeName, defaultThemePath) : null;
            // For example, if "Blue" is requested and its assembly fails to load, "Dark" is
            // installed when it is cached.
            if (theme != null)
            {
                InstallTheme(Application.Current, theme);
                return;
            }

            // else use first themeName
            var first = _availableThemes.Keys.FirstOrDefault();
            // This guard only returns on an empty cache. A placeholder entry passes it and then
            // fails to load.
            if (string.IsNullOrEmpty(first)) return;
            theme = LoadTheme(first, _availableThemes[first]);
            if (theme != null)
            {
                InstallTheme(Application.Current, theme);
            }
        }

        /// <summary>
        /// Installs the current theme into the Application given an existing theme name 
        /// </summary>
        /// <param name="app">Application to which the theme shall be registered</param>
        /// <param name="themeName">theme name relating to theme discoverd under ThemesFolder</param>
        public static void InstallTheme(this Application app, string themeName)
        {
            // Unlike Initialize, an unknown name is ignored silently here rather than throwing.
            if (AvailableThemes.All(p => p != themeName)) return;
            var theme = LoadTheme(themeName, _availableThemes[themeName]);
            if (theme == null) return;

            // Clear drops every merged dictionary, not just the previous theme, so any other
            // merged resources on the target are lost.
            app.Resources.MergedDictionaries.Clear();
            app.Resources.MergedDictionaries.Insert(0, theme);
            CurrentTheme = theme;
        }

        public static void InstallTheme(this Application app, ResourceDictionary theme)
        {
            if (theme == null) return;

            app.Resources.MergedDictionaries.Clear();
            app.Resources.MergedDictionaries.Insert(0, theme);
            CurrentTheme = theme;
        }

        /// <summary>
        /// Control targets also overwrite CurrentTheme, so it reflects the last install on any
        /// target.
        /// </summary>
        public static void InstallTheme(this System.Windows.Controls.ContentControl control, string themeName)
        {
            if (AvailableThemes.All(p => p != themeName)) return;
            var theme = LoadTheme(themeName, _availableThemes[themeName]);
            if (theme == null) return;

            control.Resources.MergedDictionaries.Clear();
            control.Resources.MergedDictionaries.Insert(0, theme);
            CurrentTheme = theme;
        }

        public static void InstallTheme(this System.Windows.Controls.ContentControl control, ResourceDictionary theme)
        {
            if (theme == null) return;

            control.Resources.MergedDictionaries.Clear();
            control.Resources.MergedDictionaries.Insert(0, theme);
            CurrentTheme = theme;
        }

        public static ResourceDictionary CurrentTheme { get; private set; }

        #endregion // public members

        #region private members

        private static ResourceDictionary LoadTheme(string themeName, string themePath)
        {
            try
            {
                // Loading the assembly lets the pack URI resolve, and the theme name must match
                // the assembly name, as in "braraVio.ThemePack.Dark;component/Theme.xaml".
                Assembly.LoadFrom(themePath);
                var res = Application.LoadComponent(new Uri(ThemesMoniker + "." + themeName + ";component/Theme.xaml",
                    UriKind.Relative)) as ResourceDictionary;
                return res;
            }
            catch (Exception ex)
            {
                _logger.Error(ex);
                // Null is returned after logging, so Initialize can try its fallbacks when
                // loading fails.
                return null;
            }
        }

        #endregion // private members

        private static readonly ILog _logger = typeof(ThemesManager).Logger();

        /// <summary>
        /// This is a mutable public field, so changing it before Initialize changes both the
        /// empty-name default and the fallback.
        /// </summary>
        public static string DefaultThemeName = "Dark";

        /// <summary>
        /// The default comparer is case-sensitive, so "dark" and "Dark" are different keys.
        /// </summary>
        private static readonly IDictionary<string, string> _availableThemes = new Dictionary<string, string>();
    }
}
