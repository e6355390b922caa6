// Stand-in for Hardcodet's WPF NotifyIcon (Hardcodet.Wpf.TaskbarNotification.TaskbarIcon): a plain
// element for the notification area with the members the task manager calls. A custom balloon is
// shown in a popup; the balloon learns its icon through the attached property ParentTaskbarIcon
// and hears BalloonShowing and BalloonClosing, and a closing that a handler marks as handled leaves
// the popup to the balloon. A balloon with a timeout closes by itself after it.
using System;
using System.Windows;
using System.Windows.Controls.Primitives;
using System.Windows.Markup;
using System.Windows.Threading;

[assembly: XmlnsDefinition("http://www.hardcodet.net/taskbar", "Hardcodet.Wpf.TaskbarNotification")]

namespace Hardcodet.Wpf.TaskbarNotification
{
    public class TaskbarIcon : FrameworkElement, IDisposable
    {
        public static readonly RoutedEvent BalloonShowingEvent = EventManager.RegisterRoutedEvent("BalloonShowing", RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(TaskbarIcon));
        public static readonly RoutedEvent BalloonClosingEvent = EventManager.RegisterRoutedEvent("BalloonClosing", RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(TaskbarIcon));
        public static readonly DependencyProperty ParentTaskbarIconProperty = DependencyProperty.RegisterAttached("ParentTaskbarIcon", typeof(TaskbarIcon), typeof(TaskbarIcon));
        public static readonly DependencyProperty ToolTipTextProperty = DependencyProperty.Register("ToolTipText", typeof(string), typeof(TaskbarIcon));

        private Popup _balloonPopup;
        private DispatcherTimer _balloonTimer;

        public string ToolTipText
        {
            get => (string)GetValue(ToolTipTextProperty);
            set => SetValue(ToolTipTextProperty, value);
        }

        /// <summary>The balloon shown now, if any.</summary>
        public UIElement CustomBalloon => _balloonPopup?.Child;

        public static void AddBalloonShowingHandler(DependencyObject element, RoutedEventHandler handler) => ((UIElement)element).AddHandler(BalloonShowingEvent, handler);
        public static void AddBalloonClosingHandler(DependencyObject element, RoutedEventHandler handler) => ((UIElement)element).AddHandler(BalloonClosingEvent, handler);

        public static TaskbarIcon GetParentTaskbarIcon(DependencyObject element) => (TaskbarIcon)element.GetValue(ParentTaskbarIconProperty);
        public static void SetParentTaskbarIcon(DependencyObject element, TaskbarIcon value) => element.SetValue(ParentTaskbarIconProperty, value);

        public void ShowCustomBalloon(UIElement balloon, PopupAnimation animation, int? timeout)
        {
            CloseBalloon();
            SetParentTaskbarIcon(balloon, this);
            _balloonPopup = new Popup { Child = balloon, PopupAnimation = animation, Placement = PlacementMode.AbsolutePoint, AllowsTransparency = true };
            _balloonPopup.IsOpen = true;
            balloon.RaiseEvent(new RoutedEventArgs(BalloonShowingEvent, this));
            if (timeout.HasValue)
            {
                _balloonTimer = new DispatcherTimer { Interval = TimeSpan.FromMilliseconds(timeout.Value) };
                _balloonTimer.Tick += (sender, e) => CloseBalloon();
                _balloonTimer.Start();
            }
        }

        public void ResetBalloonCloseTimer()
        {
            if (_balloonTimer == null) return;
            _balloonTimer.Stop();
            _balloonTimer.Start();
        }

        public void CloseBalloon()
        {
            _balloonTimer?.Stop();
            _balloonTimer = null;
            var popup = _balloonPopup;
            if (popup == null) return;
            _balloonPopup = null;
            var closing = new RoutedEventArgs(BalloonClosingEvent, this);
            popup.Child?.RaiseEvent(closing);
            if (!closing.Handled) popup.IsOpen = false;
        }

        public void Dispose() => CloseBalloon();
    }
}
