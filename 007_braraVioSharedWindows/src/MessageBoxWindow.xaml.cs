/*
 * Message box window whose content is driven by dependency properties bound to the window itself.
 * Setting Buttons translates a MessageBoxButton into the WindowButtons flags the markup shows.
 * Setting Image turns a MessageBoxImage into a system icon bitmap in ImageSource.
 * ShowButtonsAsText switches the four buttons between text labels and empty content. A single
 * ButtonCommand, given a MessageBoxWindowButton, records it in ButtonPressed, sets DialogResult
 * and closes the window.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Windows;
using System.Windows.Input;
using System.Windows.Interop;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using braraVio.Common.Windows.Input;
using braraVio.Data.Shared;
using braraVio.Shared.Windows.Behaviors;
using braraVio.Shared.Windows.Properties;

namespace braraVio.Shared.Windows
{
    public partial class MessageBoxWindow
    {
        #region Properties and Indexers
        #region Buttons ...
        /// <summary>
        /// The default OKCancel matches the WindowButtons default of Ok | Cancel. This matters
        /// because a property changed callback runs only when the value actually changes, so a
        /// window left at the default never passes through this mapping.
        /// </summary>
        public static readonly DependencyProperty ButtonsProperty =
            DependencyProperty.Register("Buttons", typeof(MessageBoxButton), typeof(MessageBoxWindow),
                new PropertyMetadata(MessageBoxButton.OKCancel, delegate(DependencyObject sender, DependencyPropertyChangedEventArgs args)
                {
                    if (!(sender is MessageBoxWindow viewModel) || !(args.NewValue is MessageBoxButton value))
                        return;

                    // Each case yields a combination of flag values, so the markup can test each
                    // button on its own. For example, YesNoCancel gives Yes | No | Cancel.
                    switch (value)
                    {
                        case MessageBoxButton.OK:
                            viewModel.WindowButtons = MessageBoxWindowButton.Ok;
                            break;
                        case MessageBoxButton.OKCancel:
                            viewModel.WindowButtons = MessageBoxWindowButton.Ok | MessageBoxWindowButton.Cancel;
                            break;
                        case MessageBoxButton.YesNo:
                            viewModel.WindowButtons = MessageBoxWindowButton.Yes | MessageBoxWindowButton.No;
                            break;
                        case MessageBoxButton.YesNoCancel:
                            viewModel.WindowButtons = MessageBoxWindowButton.Yes | MessageBoxWindowButton.No | MessageBoxWindowButton.Cancel;
                            break;
                        // Any other numeric value cast to MessageBoxButton goes to ThrowHelper
                        // rather than leaving WindowButtons as it was.
                        default:
                            ThrowHelper.ThrowInvalidOperationException();
                            break;
                    }
                }));

        public MessageBoxButton Buttons
        {
            get => (MessageBoxButton)GetValue(ButtonsProperty);
            set => SetValue(ButtonsProperty, value);
        }
        #endregion Buttons ...

        #region Image ...

        public static readonly DependencyProperty ImageProperty =
            DependencyProperty.Register("Image", typeof(MessageBoxImage), typeof(MessageBoxWindow),
                new PropertyMetadata(delegate(DependencyObject sender, DependencyPropertyChangedEventArgs args)
                {
                    if (!(sender is MessageBoxWindow viewModel))
                        return;

                    if (!(args.NewValue is MessageBoxImage newImage))
                        return;

                    // Dispatcher.Invoke runs SetImageSource synchronously on the window's thread.
                    // An unlisted image value makes SetImageSource throw
                    // ArgumentOutOfRangeException, and that exception reaches the code that set
                    // Image.
                    viewModel.Dispatcher.Invoke(
                        delegate
                        {
                            viewModel.SetImageSource(newImage);
                        });
                }));

        public MessageBoxImage Image
        {
            get => (MessageBoxImage)GetValue(ImageProperty);
            set => SetValue(ImageProperty, value);
        }

        #endregion Image ...

        #region ImageSource ...

        public static readonly DependencyProperty ImageSourceProperty =
            DependencyProperty.Register("ImageSource", typeof(ImageSource), typeof(MessageBoxWindow),
                new PropertyMetadata(delegate(DependencyObject sender, DependencyPropertyChangedEventArgs args)
                {
                }));

        public ImageSource ImageSource
        {
            get => (ImageSource)GetValue(ImageSourceProperty);
            set => SetValue(ImageSourceProperty, value);
        }
        #endregion ImageSource ...

        #region IsSuppressMessage ...
        public static readonly DependencyProperty IsSuppressMessageProperty =
            DependencyProperty.Register("IsSuppressMessage", typeof(bool), typeof(MessageBoxWindow), new PropertyMetadata(false));

        public bool IsSuppressMessage
        {
            get => (bool)GetValue(IsSuppressMessageProperty);
            set => SetValue(IsSuppressMessageProperty, value);
        }
        #endregion IsSuppressMessage ...

        #region Message ...
        public static readonly DependencyProperty MessageProperty =
            DependencyProperty.Register("Message", typeof(string), typeof(MessageBoxWindow),
                new PropertyMetadata(delegate(DependencyObject sender, DependencyPropertyChangedEventArgs args)
                {
                    if (!(sender is MessageBoxWindow viewModel))
                        return;

                    if (!(args.NewValue is string text))
                        return;

                    viewModel.MeasureString(text);
                }));

        public string Message
        {
            get => (string)GetValue(MessageProperty);
            set => SetValue(MessageProperty, value);
        }
        #region Private functions ...
        /// <summary>
        /// Lays the text out in the font family, style, weight, stretch and size of the MessageText
        /// element, at that element's DPI and with no width limit, and returns the resulting width
        /// and height.
        /// </summary>
        private System.Windows.Size MeasureString(string text)
        {
            var formattedText = new FormattedText(
                text,
                CultureInfo.CurrentCulture,
                FlowDirection.LeftToRight,
                new Typeface(MessageText.FontFamily, MessageText.FontStyle, MessageText.FontWeight, MessageText.FontStretch),
                MessageText.FontSize,
                System.Windows.Media.Brushes.Black,new NumberSubstitution(),VisualTreeHelper.GetDpi(MessageText).PixelsPerDip
            );

            return new System.Windows.Size(formattedText.Width, formattedText.Height);
        }
        #endregion Private functions ...
        #endregion Message ...

        #region PlaySound ...
        public static readonly DependencyProperty PlaySoundProperty =
            DependencyProperty.Register("PlaySound", typeof(bool), typeof(MessageBoxWindow), new PropertyMetadata(false));

        public bool PlaySound
        {
            get => (bool)GetValue(PlaySoundProperty);
            set => SetValue(PlaySoundProperty, value);
        }
        #endregion PlaySound ...

        #region ShowButtonsAsText ...
        /// <summary>
        /// The default is read once from AppSettings under the System.Windows namespace, when this
        /// static field is initialized. The callback runs only when the value changes, so this
        /// default on its own sets no button content here.
        /// </summary>
        public static readonly DependencyProperty ShowButtonsAsTextProperty =
            DependencyProperty.Register("ShowButtonsAsText", typeof(bool), typeof(MessageBoxWindow), new PropertyMetadata(AppSettings.Instance.GetValue("MessageWindowButtonStyle", false, nspace:typeof(System.Windows.Application).Namespace), delegate (DependencyObject sender, DependencyPropertyChangedEventArgs args)
            {
                if (!(sender is MessageBoxWindow viewModel) || !(args.NewValue is bool value))
                    return;
                if (value)
                {
                    // Text mode gives each button its label from the project resources;
                    // SetButtonAppearance supplies the padding and minimum width.
                    viewModel.SetButtonAppearance(viewModel.CancelButton, Properties.Resources.Button_Cancel);
                    viewModel.SetButtonAppearance(viewModel.NoButton, Properties.Resources.Button_No);
                    viewModel.SetButtonAppearance(viewModel.OkButton, Properties.Resources.Button_OK);
                    viewModel.SetButtonAppearance(viewModel.YesButton, Properties.Resources.Button_Yes);
                }
                else
                {
                    // Passing null takes the empty branch of SetButtonAppearance, which removes
                    // the content, the padding and the minimum width.
                    viewModel.SetButtonAppearance(viewModel.CancelButton,null);
                    viewModel.SetButtonAppearance(viewModel.NoButton, null);
                    viewModel.SetButtonAppearance(viewModel.OkButton, null);
                    viewModel.SetButtonAppearance(viewModel.YesButton, null);
                }
            }));

        public bool ShowButtonsAsText
        {
            get => (bool)GetValue(ShowButtonsAsTextProperty);
            set => SetValue(ShowButtonsAsTextProperty, value);
        }
        #endregion ShowButtonsAsText ...

        #region ShowSuppressMessage ...
        public static readonly DependencyProperty ShowSuppressMessageProperty =
            DependencyProperty.Register("ShowSuppressMessage", typeof(bool), typeof(MessageBoxWindow),
                new PropertyMetadata(false));

        public bool ShowSuppressMessage
        {
            get => (bool)GetValue(ShowSuppressMessageProperty);
            set => SetValue(ShowSuppressMessageProperty, value);
        }
        #endregion ShowSuppressMessage ...

        #region SuppressMessageText ...
        public static readonly DependencyProperty SuppressMessageTextProperty =
            DependencyProperty.Register("SuppressMessageText", typeof(string), typeof(MessageBoxWindow),
                new PropertyMetadata(Properties.Resources.Text_DontShowAgain));

        public string SuppressMessageText
        {
            get => (string)GetValue(SuppressMessageTextProperty);
            set => SetValue(SuppressMessageTextProperty, value);
        }
        #endregion SuppressMessageText ...
        #region WindowButtons ...
        public static readonly DependencyProperty WindowButtonsProperty =
            DependencyProperty.Register("WindowButtons", typeof(MessageBoxWindowButton), typeof(MessageBoxWindow), new PropertyMetadata(MessageBoxWindowButton.Ok | MessageBoxWindowButton.Cancel));

        /// <summary>
        ///     The buttons that are shown on the message box.
        /// </summary>
        public MessageBoxWindowButton WindowButtons
        {
            get => (MessageBoxWindowButton)GetValue(WindowButtonsProperty);
            set => SetValue(WindowButtonsProperty, value);
        }
        #endregion WindowButtons ...
        #endregion Properties and Indexers

        public MessageBoxWindow()
        {
            WindowBehaviors.HideSystemMenu(this);
            DataContext = this;
            // ButtonCommand raises no change notification, so it must exist before
            // InitializeComponent builds the bindings that read it. The predicate lets every
            // button execute at all times.
            ButtonCommand = new RelayCommand(Execute_ButtonCommand, o => true);
            InitializeComponent();
        }

        public MessageBoxWindow(Window owner)
            : this()
        {
            // An owner that is not yet loaded is replaced with null, so Owner is only ever
            // assigned a loaded window or nothing.
            if (owner != null && !owner.IsLoaded)
                owner = null;
            Owner = owner;
        }

        public MessageBoxWindowButton ButtonPressed { get; private set; }
        public ICommand ButtonCommand { get; }

        private void Execute_ButtonCommand(object args)
        {
            // A parameter that is not a MessageBoxWindowButton, including null, leaves
            // ButtonPressed, DialogResult and the window untouched.
            if (!(args is MessageBoxWindowButton windowButton))
                return;

            ButtonPressed = windowButton;

            // Ok and Yes give true, No gives false, and Cancel or any other flag gives null.
            // Assigning DialogResult requires the window to have been opened with ShowDialog.
            DialogResult = windowButton switch
            {
                MessageBoxWindowButton.Ok => true,
                MessageBoxWindowButton.Yes => true,
                MessageBoxWindowButton.No => false,
                _ => null
            };

            Dispatcher.Invoke(Close);
        }

        private void MessageBoxWindow_OnInitialized(object sender, EventArgs e)
        {
            try
            {
                // Reads Image while the window initializes, so only a value already present at
                // that point is converted here, such as one set in markup or the default None.
                // Later changes go through the Image callback instead. Asterisk maps to the
                // Asterisk system icon.
                Icon icon = Image switch
                {
                    MessageBoxImage.Question => SystemIcons.Question,
                    MessageBoxImage.Hand => SystemIcons.Error,
                    MessageBoxImage.None => null,
                    MessageBoxImage.Exclamation => SystemIcons.Exclamation,
                    MessageBoxImage.Asterisk => SystemIcons.Asterisk,
                    _ => throw new ArgumentOutOfRangeException()
                };
                // CreateBitmapSourceFromHIcon turns the icon handle into a WPF bitmap, and None
                // gives a null ImageSource. Any exception, including the out-of-range case above,
                // is swallowed, so initialization continues with ImageSource unchanged.
                ImageSource = icon == null ? null : Imaging.CreateBitmapSourceFromHIcon(icon.Handle, Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions());
            }
            catch { /* ignore the exception */ }
        }
        private void SetButtonAppearance(System.Windows.Controls.Button button, string text)
        {
            // Null or empty text clears Content and sets padding and minimum width to zero.
            // Otherwise the text is shown with 10 units of left and right padding and a minimum
            // width of 60.
            if (string.IsNullOrEmpty(text))
            {
                button.Content = null;
                button.Padding = new Thickness(0);
                button.MinWidth = 0;
            }
            else
            {
                button.Content = text;
                button.Padding = new Thickness(10,0,10,0);
                button.MinWidth = 60;
            }
        }
        private void SetImageSource(MessageBoxImage image)
        {
            // Asterisk shares its value with Information and here gets the Information icon. Error
            // and Stop share the value of Hand, so they get the Error icon, and Warning shares the
            // value of Exclamation.
            Icon icon = image switch
            {
                MessageBoxImage.Question => SystemIcons.Question,
                MessageBoxImage.Hand => SystemIcons.Error,
                MessageBoxImage.None => null,
                MessageBoxImage.Exclamation => SystemIcons.Exclamation,
                MessageBoxImage.Asterisk => SystemIcons.Information,
                _ => throw new ArgumentOutOfRangeException()
            };
            // None gives null. Exceptions here are not caught and propagate to the caller.
            ImageSource = icon == null ? null : Imaging.CreateBitmapSourceFromHIcon(icon.Handle, Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions());
        }
    }
}
