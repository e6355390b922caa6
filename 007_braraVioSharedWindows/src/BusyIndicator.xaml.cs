/*
 * Busy overlay control that exposes an animation period and a header text as dependency properties
 * and binds its own markup to itself. The default animation period comes from application settings
 * and falls back to 50.
 */
using System.Windows;
using System.Windows.Controls;
using braraVio.Data.Shared;

namespace braraVio.Shared.Windows
{
    public partial class BusyIndicator
    {
        #region Properties and Indexers

        #region AnimationSpeed ...

        /// <summary>
        /// The default is read from AppSettings once, when this static field is initialized, so
        /// later settings changes do not alter it. Each instance can still set its own value.
        /// </summary>
        public static readonly DependencyProperty AnimationSpeedProperty =
            DependencyProperty.Register(
                "AnimationSpeed",
                typeof(int),
                typeof(BusyIndicator),
                new PropertyMetadata(
                    AppSettings.Instance.GetValue(
                        "BusyIndicator_AnimationSpeed", 50)));

        #endregion AnimationSpeed ...

        #region Header ...

        public static readonly DependencyProperty HeaderProperty =
            DependencyProperty.Register(
                "Header",
                typeof(string),
                typeof(BusyIndicator));

        #endregion Header ...

        /// <summary>
        ///     The number of milliseconds during which the indicator will animate one loop.
        /// </summary>
        public int AnimationSpeed
        {
            get => (int)GetValue(AnimationSpeedProperty);
            set => SetValue(AnimationSpeedProperty, value);
        }

        /// <summary>
        ///     The text to display on top next to the busy graphic.
        /// </summary>
        public string Header
        {
            get => (string)GetValue(HeaderProperty);
            set => SetValue(HeaderProperty, value);
        }

        #endregion Properties and Indexers

        public BusyIndicator()
        {
            // Set before InitializeComponent so that bindings created while the markup loads
            // resolve against this control's own properties, such as Header.
            DataContext = this;
            InitializeComponent();
        }
    }
}
