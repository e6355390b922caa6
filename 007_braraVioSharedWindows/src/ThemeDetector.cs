using Microsoft.Win32;

namespace braraVio.Common.Themes
{
    /// <summary>
    /// Reads whether Windows shows its apps in the light or the dark theme (HKCU Personalize,
    /// AppsUseLightTheme), so a program can start with the matching theme.
    /// </summary>
    public static class ThemeDetector
    {
        private const string PersonalizeKey = @"Software\Microsoft\Windows\CurrentVersion\Themes\Personalize";

        public enum WindowsTheme
        {
            Light,
            Dark
        }

        /// <summary>
        /// Dark when AppsUseLightTheme is 0; Light otherwise, as Windows is when the value is missing.
        /// </summary>
        public static WindowsTheme GetWindowsTheme()
        {
            using (var key = Registry.CurrentUser.OpenSubKey(PersonalizeKey))
            {
                return key?.GetValue("AppsUseLightTheme") is int value && value == 0
                    ? WindowsTheme.Dark
                    : WindowsTheme.Light;
            }
        }
    }
}
