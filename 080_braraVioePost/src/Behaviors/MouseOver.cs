/*
 * Runs a bound ICommand each time the mouse enters or leaves a FrameworkElement, as a WPF attached
 * behavior. Setting Command to a non-null value hooks the element's MouseEnter and MouseLeave to
 * one shared static handler, and setting it back to null unhooks them. The handler reads Command
 * and CommandParameter from the element when the event fires, so the parameter may be set in any
 * order.
 */
using System.Windows;
using System.Windows.Input;

namespace braraVio.ePost.Behaviors
{
    public sealed class MouseOver
    {
        public static System.Windows.DependencyProperty CommandProperty = System.Windows.DependencyProperty.RegisterAttached("Command", typeof(ICommand), typeof(braraVio.ePost.Behaviors.MouseOver), new System.Windows.UIPropertyMetadata(new System.Windows.PropertyChangedCallback(CommandChanged)));
        public static System.Windows.DependencyProperty CommandParameterProperty = System.Windows.DependencyProperty.RegisterAttached("CommandParameter", typeof(object), typeof(braraVio.ePost.Behaviors.MouseOver), new System.Windows.UIPropertyMetadata(null));

        public static void SetCommand(DependencyObject target, ICommand value)
        {
            target.SetValue(braraVio.ePost.Behaviors.MouseOver.CommandProperty, value);
        }
        public static void SetCommandParameter(DependencyObject target, object value)
        {
            target.SetValue(braraVio.ePost.Behaviors.MouseOver.CommandParameterProperty, value);
        }

        public static object GetCommandParameter(DependencyObject target)
        {
            return target.GetValue(braraVio.ePost.Behaviors.MouseOver.CommandParameterProperty);
        }
        private static void CommandChanged(DependencyObject target, DependencyPropertyChangedEventArgs e)
        {
            if (target is System.Windows.FrameworkElement control)
            {
                // Hooks only on a null-to-non-null change, so replacing one command with another
                // keeps a single subscription and the handler picks up the new command.
                if (e.NewValue != null && e.OldValue == null)
                {
                    control.MouseEnter += OnMouseOverChanged;
                    control.MouseLeave += OnMouseOverChanged;
                }
                else if (e.NewValue == null && e.OldValue != null)
                {
                    control.MouseEnter -= OnMouseOverChanged;
                    control.MouseLeave -= OnMouseOverChanged;
                }
            }
        }
        /// <summary>
        /// Entering and leaving run the same command with the same parameter, and nothing here
        /// tells them apart.
        /// </summary>
        private static void OnMouseOverChanged(object sender, RoutedEventArgs e)
        {
            e.Handled = true;
            FrameworkElement control = (FrameworkElement)sender;

            // Values are read from the sender element, so each element uses its own command and
            // parameter even though the handler is shared.
            ICommand command = (ICommand)control.GetValue(CommandProperty);
            object commandParameter = control.GetValue(CommandParameterProperty);
            command.Execute(commandParameter);
        }
    }
}
