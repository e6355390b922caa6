using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Threading;

namespace braraVio.AddOns.TaskManager.Gui.Library
{
    /// <summary>
    /// Interaction logic for ProgressIndicator.xaml
    /// </summary>
    public partial class ProgressIndicator
    {
        public ProgressIndicator()
        {
            this.InitializeComponent();

            //Collapse the control
            this.Visibility = Visibility.Collapsed;
        }

        public string Message
        {
            get
            {
                return (string)GetValue(MessageProperty);
            }
            set
            {
                SetValue(MessageProperty, value);
            }
        }

        public static readonly DependencyProperty MessageProperty =
            DependencyProperty.Register("Message", typeof(string), typeof(ProgressIndicator), new UIPropertyMetadata(string.Empty));

        /// <summary>
        /// Displays the message and show Busy indicator.
        /// </summary>
        /// <param name="message">Message to be displayed</param>
        public void ShowHandlerDialog(string message)
        {
            //Check if this needs to be dispatched to main Dispatcher.
            if (this.MessageTextBlock.Dispatcher.CheckAccess())
            {
                //Set Wait cursor
                this.Cursor = Cursors.Wait;
                this.MessageTextBlock.Text = message;
                this.Visibility = Visibility.Visible;

                //Invalidate Visual, to prompt UI to re-draw, if container control is not redrawing.
                this.InvalidateVisual();
            }
            else
            {
                // Invoke is synchronous, so a background caller waits until the message is shown;
                // the redispatched call takes the CheckAccess branch, so the recursion ends after
                // one step.
                this.MessageTextBlock.Dispatcher.Invoke(DispatcherPriority.Normal,
                    new System.Action(() => { this.ShowHandlerDialog(message); }));
            }
        }

        /// <summary>
        /// Hide busy indicator.
        /// </summary>
        public void HideHandlerDialog()
        {
            //Check if this needs to be dispatched to main Dispatcher.
            if (this.Dispatcher.CheckAccess())
            {
                this.Visibility = Visibility.Collapsed;
                //Invalidate Visual, to prompt UI to re-draw, if container control is not redrawing.
                this.InvalidateVisual();
                //Reset Cursor.
                this.Cursor = Cursors.Arrow;
            }
            else
            {
                // Synchronous like the show path, so the overlay is collapsed before this method
                // returns.
                this.Dispatcher.Invoke(DispatcherPriority.Normal, new System.Action(() => { this.HideHandlerDialog(); }));
            }
        }
    }
}
