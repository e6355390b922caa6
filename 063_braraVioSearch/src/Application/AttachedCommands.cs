/*
 * Attached properties that let XAML bind an ICommand and its parameter to any UIElement, so that a
 * left mouse press runs the command. Setting ClickCommand enables or disables the element through
 * CanExecute and hooks the preview mouse handler. The click handler reads both properties again on
 * each press.
 */
using System.Windows;
using System.Windows.Data;
using System.Windows.Input;

namespace braraVio.Search.Application
{
    public class AttachedCommands : DependencyObject
    {
        /// <summary>
        /// Holds the value passed to both CanExecute and Execute. It defaults to null.
        /// </summary>
        public static readonly DependencyProperty CommandParameterProperty =
            DependencyProperty.RegisterAttached(
                "CommandParameter",
                typeof(object),
                typeof(AttachedCommands),
                new UIPropertyMetadata(null, OnCommandParameterChanged));

        public static void SetCommandParameter(DependencyObject obj, object value)
        {
            obj.SetValue(CommandParameterProperty, value);
        }

        public static object GetCommandParameter(DependencyObject obj)
        {
            return obj.GetValue(CommandParameterProperty);
        }

        public static void OnCommandParameterChanged(DependencyObject obj, DependencyPropertyChangedEventArgs args)
        {
        }

        public static void SetClickCommand(DependencyObject target, ICommand value)
        {
            target.SetValue(ClickCommandProperty, value);
        }

        public static ICommand GetClickCommand(DependencyObject target)
        {
            return (ICommand)target.GetValue(ClickCommandProperty);
        }

        /// <summary>
        /// Changing this value calls ClickChanged. That is the only place where the element's
        /// IsEnabled is updated and the mouse handler is attached or detached.
        /// </summary>
        public static DependencyProperty ClickCommandProperty
            = DependencyProperty.RegisterAttached("ClickCommand", typeof(ICommand), typeof(AttachedCommands), new FrameworkPropertyMetadata(null, ClickChanged));

        private static void ClickChanged(DependencyObject target, DependencyPropertyChangedEventArgs e)
        {
            if (target is UIElement element)
            {
                if (element.GetValue(ClickCommandProperty) is ICommand command)
                {
                    var parameter = GetCommandParameter(element);
                    // The parameter's binding may not have produced a value yet when ClickCommand
                    // is set. A null parameter therefore forces a re-read from that binding before
                    // CanExecute is asked.
                    if (parameter == null)
                    {
                        // the bindings may have been processed already
                        var binding = BindingOperations.GetBindingExpressionBase(element, CommandParameterProperty);
                        if (binding != null)
                        {
                            // and if so, force an update
                            binding.UpdateTarget();
                            parameter = GetCommandParameter(element);
                        }
                    }

                    element.IsEnabled = command.CanExecute(parameter);
                }

                // The handler is attached only when the value goes from null to a command, and
                // removed only when it goes from a command to null. Swapping one command for
                // another keeps exactly one subscription.
                if (e.NewValue != null && e.OldValue == null)
                {
                    element.PreviewMouseLeftButtonDown += OnElementClicked;
                }
                else if (e.NewValue == null && e.OldValue != null)
                {
                    element.PreviewMouseLeftButtonDown -= OnElementClicked;
                }
            }
        }

        /// <summary>
        /// The preview event tunnels, so this runs on press before descendants of the element
        /// handle the button. Command and parameter are read at press time, so later changes to
        /// either take effect.
        /// </summary>
        private static void OnElementClicked(object sender, MouseButtonEventArgs e)
        {
            ICommand command = (ICommand)(sender as UIElement).GetValue(ClickCommandProperty);
            var commandParameter = GetCommandParameter(sender as DependencyObject);
            command.Execute(commandParameter);
        }
    }
}
