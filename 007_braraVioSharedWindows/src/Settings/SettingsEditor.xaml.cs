/*
 * Hosts a settings editor that binds to itself and exposes SelectedDockMode together with four
 * labelled dock choices for selection. The default dock mode is read once from user-scoped
 * AppSettings under the key "SelectedDockMode", falling back to "Bottom", in the namespace held by
 * a static field. Setting SettingsNamespace overwrites that static field, so every instance shares
 * it.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using braraVio.Data.Contracts;
using braraVio.Data.Shared;
using braraVio.Shared.Windows.ComponentModel;
using braraVio.Shared.Windows.Properties;


namespace braraVio.Shared.Windows.Settings
{
    /// <summary>
    /// Interaction logic for SettingsEditor.xaml
    /// </summary>
    public partial class SettingsEditor
    {
        #region constructor

        public SettingsEditor()
        {
            DataContext = this;

            InitializeComponent();
        }

        #endregion

        /// <summary>
        /// Static initializers run in textual order, so this field must stay above the
        /// registrations that read it or they would see null.
        /// </summary>
        private static string _appSettingsNamespace = "braraVio.Shared.Windows";

        #region dependency properties

        public Dock SelectedDockMode
        {
            get => (Dock)GetValue(SelectedDockModeProperty);
            set => SetValue(SelectedDockModeProperty, value);
        }
        /// <summary>
        /// The default is computed once, when the type is initialized. Enum.Parse is case-sensitive
        /// here and throws for a stored value that is not a Dock name, while "Left" gives
        /// Dock.Left.
        /// </summary>
        public static readonly DependencyProperty SelectedDockModeProperty = DependencyProperty.Register(
            "SelectedDockMode", typeof(Dock), typeof(SettingsEditor),
            new PropertyMetadata((Dock)System.Enum.Parse(typeof(Dock),
                AppSettings.Instance.GetValue<string>("SelectedDockMode", "Bottom", false, _appSettingsNamespace,
                AppSettingsScope.User))));

        public string SettingsNamespace
        {
            get => (string)GetValue(SettingsNamespaceProperty);
            set => SetValue(SettingsNamespaceProperty, value);
        }
        public static readonly DependencyProperty SettingsNamespaceProperty = DependencyProperty.Register(
            "SettingsNamespace", typeof(string), typeof(SettingsEditor),
            new PropertyMetadata(_appSettingsNamespace, (sender, args) =>
            {
                // The write goes to the static field, so it affects all editors and later settings
                // lookups, but not the dock default that was already computed.
                if (sender is SettingsEditor && args.NewValue is string settingsNamespace)
                {
                    _appSettingsNamespace = settingsNamespace;
                }
            }));

        #endregion

        /// <summary>
        /// The list order Top, Bottom, Left, Right is the order in which the choices are offered,
        /// with labels taken from the resources.
        /// </summary>
        public IEnumerable<DockModeSelectorItem> DockModes { get; } = new List<DockModeSelectorItem>
        {
            new DockModeSelectorItem(Properties.Resources.Text_Top, Dock.Top),
            new DockModeSelectorItem(Properties.Resources.Text_Bottom, Dock.Bottom),
            new DockModeSelectorItem(Properties.Resources.Text_Left, Dock.Left),
            new DockModeSelectorItem(Properties.Resources.Text_Right, Dock.Right)
        };
    }
}
