/*
 * Holds one window's position, size and state, and copies them from and to the application's user
 * settings. It matches settings named after the window class, an underscore and a field name. A
 * window creates one per load or save: it either calls ReadLocationAndSize and applies the values,
 * or fills the properties and calls SaveLocationAndSize. SizeToFit and MoveIntoView clamp the
 * values to the virtual screen.
 */
using braraVio.Components.MailViewer.Properties;
using System;
using System.Windows;

namespace braraVio.Components.MailViewer
{
    public class UserPreferences
    {
        public string ClassName { get; } = string.Empty;
        /// <summary>
        /// Used as the size when no setting is read, for example when the settings have no
        /// properties.
        /// </summary>
        public double WinWidth { get; set; } = 100;
        public double WinHeight { get; set; } = 100;
        public UserPreferences(string windowClassName)
        {
            ClassName= windowClassName; 
        }
        public double WinTop {  get; set; }
        public double WinLeft { get; set; }
        private WindowState _winState;
        public WindowState WinState
        {
            get
            {
                return _winState;
            }
            set
            {
                _winState = value;
            }
        }

        public void ReadLocationAndSize()
        {
            if (Settings.Default.Properties.Count == 0) return;
            // Needed to read latest settings.
            Settings.Default.SettingReload = Settings.Default.SettingReload;
            foreach (System.Configuration.SettingsPropertyValue prop in Settings.Default.PropertyValues)
            {
                string s = $"{ClassName}_";
                // For ClassName "LimiMailPreview" the prefix is "LimiMailPreview_", so
                // "LimiMailPreview_WindowTop" yields the key "WindowTop". Settings without the
                // prefix, such as SettingReload, are skipped.
                if (prop.Name.Length > s.Length && prop.Name.Substring(0, s.Length) == s)
                {
                    switch (prop.Name.Substring(s.Length))
                    {
                        case "WindowTop": WinTop = (double)prop.PropertyValue; break;
                        case "WindowLeft": WinLeft = (double)prop.PropertyValue; break;
                        case "WindowWidth": WinWidth = (double)prop.PropertyValue; break;
                        case "WindowHeight": WinHeight = (double)prop.PropertyValue; break;
                        case "WindowState":
                            // An unparsable string leaves _winState at Normal, the enum's default
                            // value.
                            Enum.TryParse<WindowState>((string)prop.PropertyValue, out _winState);
                            break;
                    }
                }
            }
        }
        public void SaveLocationAndSize()
        {
            // A minimized state writes nothing, so the values stored at the last non-minimized
            // close stay.
            if (_winState != WindowState.Minimized)
            {
                foreach (System.Configuration.SettingsPropertyValue prop in Settings.Default.PropertyValues)
                {
                    string s = $"{ClassName}_";
                    if (prop.Name.Length > s.Length && prop.Name.Substring(0, s.Length) == s)
                    {
                        switch (prop.Name.Substring(s.Length))
                        {
                            case "WindowTop": prop.PropertyValue = WinTop; break;
                            case "WindowLeft": prop.PropertyValue = WinLeft; break;
                            case "WindowWidth": prop.PropertyValue = WinWidth; break;
                            case "WindowHeight": prop.PropertyValue = WinHeight; break;
                            case "WindowState": prop.PropertyValue = _winState.ToString(); break;
                        }
                    }
                }
                // Persists the user-scoped values so the next ReadLocationAndSize sees them.
                Settings.Default.Save();
            }
        }
        public void SizeToFit()
        {
            if (WinWidth > SystemParameters.VirtualScreenWidth)
                WinWidth = SystemParameters.VirtualScreenWidth;
            if (WinHeight > SystemParameters.VirtualScreenHeight)
                WinHeight = SystemParameters.VirtualScreenHeight;
        }

        public void MoveIntoView()
        {
            // Pulls the window back when more than half of it lies past the bottom or right edge.
            // For example, with screen height 1080, WinHeight 400 and WinTop 900, 900 + 200 >
            // 1080, so WinTop becomes 680. Negative values are then clamped to 0.
            if (WinTop + WinHeight / 2 > SystemParameters.VirtualScreenHeight)
                WinTop = SystemParameters.VirtualScreenHeight - WinHeight;
            if (WinLeft + WinWidth / 2 > SystemParameters.VirtualScreenWidth)
                WinLeft = SystemParameters.VirtualScreenWidth - WinWidth;
            if (WinTop < 0)
                WinTop = 0;
            if (WinLeft < 0)
                WinLeft = 0;

        }
    }
}
