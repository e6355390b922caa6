/*
 * Spinner control that places nine ellipses evenly around a circle when loaded and rotates them in
 * 36 degree steps on a UI-thread timer. Becoming visible starts the timer and sets the
 * application-wide wait cursor. Becoming hidden, or being unloaded, stops the timer, detaches its
 * tick handler and clears the cursor.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Threading;

namespace braraVio.Shared.Windows
{
    public partial class CircularProgress
    {

        #region Member Variables
        readonly DispatcherTimer _animationTimer;
        #endregion Member Variables

        #region Constructors
        public CircularProgress()
        {
            InitializeComponent();

            // Bound to this control's Dispatcher so ticks run on the UI thread and may change
            // SpinnerRotate. At 75 ms per 36 degree step, one full turn takes 10 ticks, or 750 ms.
            _animationTimer = new DispatcherTimer(DispatcherPriority.Normal, Dispatcher) { Interval = new TimeSpan(0, 0, 0, 0, 75) };
        }
        #endregion Constructors

        private void CircularProgress_AnimationTick(object sender, EventArgs e)
        {
            // The modulo keeps the angle between 0 and 359, so the tick after 324 gives 0 instead
            // of 360.
            SpinnerRotate.Angle = (SpinnerRotate.Angle + 36) % 360;
        }

        private void CircularProgress_Loaded(object sender, RoutedEventArgs e)
        {
            SetPosition(C0, Math.PI, 0, .2 * Math.PI);
            SetPosition(C1, Math.PI, 1, .2 * Math.PI);
            SetPosition(C2, Math.PI, 2, .2 * Math.PI);
            SetPosition(C3, Math.PI, 3, .2 * Math.PI);

            SetPosition(C4, Math.PI, 4, .2 * Math.PI);
            SetPosition(C5, Math.PI, 5, .2 * Math.PI);
            SetPosition(C6, Math.PI, 6, .2 * Math.PI);
            SetPosition(C7, Math.PI, 7, .2 * Math.PI);

            SetPosition(C8, Math.PI, 8, .2 * Math.PI);
        }

        private void CircularProgress_Unloaded(object sender, RoutedEventArgs e)
        {
            Stop();
        }

        private void CircularProgress_VisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            if ((bool) e.NewValue)
                Start();
            else
            {
                Stop();
            }
        }

        private void SetPosition(UIElement ellipse, double offset, double posOffSet, double step)
        {
            // Places the element on a circle of radius 50 centred at (50, 50). With offset π and
            // step 0.2π, C0 gets angle π, giving Left 50 and Top 0, and C5 gets 2π, giving Left 50
            // and Top 100.
            ellipse.SetValue(Canvas.LeftProperty, 50 + Math.Sin(offset + (posOffSet * step)) * 50);
            ellipse.SetValue(Canvas.TopProperty, 50 + Math.Cos(offset + (posOffSet * step)) * 50);
        }

        private void Start()
        {
            Mouse.OverrideCursor = Cursors.Wait;
            // The tick handler is attached here and detached in Stop, so Start and Stop must
            // alternate; two Starts in a row would run the handler twice per tick.
            _animationTimer.Tick += CircularProgress_AnimationTick;
            _animationTimer.Start();
        }

        private void Stop()
        {
            _animationTimer.Stop();
            _animationTimer.Tick -= CircularProgress_AnimationTick;
            // Clears the global cursor override, even if another indicator is still visible.
            Mouse.OverrideCursor = null;
        }
    }
}
