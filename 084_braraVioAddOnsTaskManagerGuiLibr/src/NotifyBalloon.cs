/*
 * Custom balloon content for a Hardcodet TaskbarIcon, showing a title and a text. When the icon
 * starts closing the balloon, OnBalloonClosing marks the event handled and records _isClosing. The
 * hosting Popup is then closed by OnFadeOutCompleted once the fade-out finishes. The close image
 * asks the icon to close the balloon. Moving the mouse over the grid restarts the icon's close
 * timer unless closing has already begun.
 */
using System.Windows;
using System.Windows.Input;
using System.Windows.Media.Animation;
using Hardcodet.Wpf.TaskbarNotification;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace braraVio.AddOns.TaskManager.Gui.Library
{
    /// <summary>
    /// Interaction logic for NotifyBalloon.xaml
    /// </summary>
    public partial class NotifyBalloon
    {

        /// <summary>
        /// Both properties default to an empty string rather than null.
        /// </summary>
        public static readonly DependencyProperty BalloonTextProperty = DependencyProperty.Register("BalloonText", typeof(string), typeof(NotifyBalloon), new FrameworkPropertyMetadata(""));
        public static readonly DependencyProperty BalloonTitleProperty = DependencyProperty.Register("BalloonTitle", typeof(string), typeof(NotifyBalloon), new FrameworkPropertyMetadata(""));
        /// <summary>
        /// Set once the balloon starts closing and never reset, so later mouse-enter events no
        /// longer restart the close timer.
        /// </summary>
        private bool _isClosing;

        public string BalloonText
        {
            get { return (string)GetValue(BalloonTextProperty); }
            set { SetValue(BalloonTextProperty, value); }
        }

        public string BalloonTitle
        {
            get { return (string)GetValue(BalloonTitleProperty); }
            set { SetValue(BalloonTitleProperty, value); }
        }

        public NotifyBalloon()
        {
            this.InitializeComponent();

            // Subscribes this element to the icon's balloon-closing routed event.
            TaskbarIcon.AddBalloonClosingHandler(this, OnBalloonClosing);
        }

        private void OnBalloonClosing(object sender, RoutedEventArgs e)
        {
            // Handling the event keeps the TaskbarIcon from closing the popup itself, so it stays
            // open until the fade-out completes.
            e.Handled = true;
            _isClosing = true;
        }

        private void imgClose_MouseDown(object sender, MouseButtonEventArgs e)
        {
            //the tray icon assigned this attached property to simplify access
            TaskbarIcon taskbarIcon = TaskbarIcon.GetParentTaskbarIcon(this);
            // CloseBalloon raises the closing event handled above, so the popup actually closes
            // only after the fade-out.
            taskbarIcon.CloseBalloon();
        }

        private void grid_MouseEnter(object sender, MouseEventArgs e)
        {
            if (_isClosing) return;

            //if the timer proceeds to close the balloon, reset the closing timer
            TaskbarIcon taskbarIcon = TaskbarIcon.GetParentTaskbarIcon(this);
            taskbarIcon.ResetBalloonCloseTimer();
        }

        /// <summary>
        /// Casts Parent to Popup, so this control must be hosted directly in a Popup or the cast
        /// throws.
        /// </summary>
        private void OnFadeOutCompleted(object sender, System.EventArgs e)
        {
            ((Popup)this.Parent).IsOpen = false;
        }

    }
}
