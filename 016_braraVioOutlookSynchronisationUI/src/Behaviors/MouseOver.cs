/*
 * Attached behavior that runs a command each time the mouse enters or leaves a FrameworkElement.
 * Setting Command on an element subscribes its MouseEnter and MouseLeave events to one shared
 * static handler, and clearing Command removes them again. At event time the handler reads the
 * element's current Command and CommandParameter and executes the command with that parameter.
 * Enter and leave both call the same handler, so the command cannot tell them apart from the call
 * alone.
 */
using System;
using System.Windows;
using System.Windows.Input;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Behaviors {
    public sealed class MouseOver {

        #region [Properties]

        #region [public static DependencyProperty CommandProperty]
        /// <summary>
        /// Its change callback is what adds or removes the mouse event handlers, so this property
        /// must be set before the element reacts to the mouse at all.
        /// </summary>
        public static DependencyProperty CommandProperty =
            DependencyProperty.RegisterAttached("Command",
            typeof(ICommand),
            typeof(MouseOver),
            new UIPropertyMetadata(MouseOver.CommandChanged));
        #endregion


        #region [public static DependencyProperty CommandParameterProperty]
        /// <summary>
        /// Has no change callback. It is read only when a mouse event fires, so a change takes
        /// effect on the next enter or leave.
        /// </summary>
        public static DependencyProperty CommandParameterProperty =
            DependencyProperty.RegisterAttached(
            "CommandParameter",
            typeof(object),
            typeof(MouseOver),
            new UIPropertyMetadata(null));
        #endregion

        #endregion [Properties]

        #region [Methods]

        #region [Setter]
        #region [public static void SetCommand(DependencyObject target, ICommand value)]
        public static void SetCommand(DependencyObject target, ICommand value) {
            target.SetValue(MouseOver.CommandProperty, value);
        }
        #endregion

        #region [public static void SetCommandParameter(DependencyObject target, object value)]
        public static void SetCommandParameter(DependencyObject target, object value) {
            target.SetValue(MouseOver.CommandParameterProperty, value);
        }
        #endregion
        #endregion 

        #region [Getter]
        #region [public static object GetCommandParameter(DependencyObject target)]
        public static object GetCommandParameter(DependencyObject target) {
            return target.GetValue(MouseOver.CommandParameterProperty);
        }
        #endregion
        #endregion

        #region [EventHandler]
        #region [private static void CommandChanged(DependencyObject target, DependencyPropertyChangedEventArgs e)]
        /// <summary>
        /// Handlers are added only on a null to non-null change and removed only on a non-null to
        /// null change. Swapping one command for another leaves the existing subscription alone,
        /// and the handler then picks up the new command. Targets that are not FrameworkElements
        /// are ignored.
        /// </summary>
        private static void CommandChanged(DependencyObject target, DependencyPropertyChangedEventArgs e) {
            FrameworkElement element = target as FrameworkElement;

            if (element != null) {
                if ((e.NewValue != null) && (e.OldValue == null)) {
                    element.MouseEnter += OnMouseOverChanged;
                    element.MouseLeave += OnMouseOverChanged;
                }
                else if ((e.NewValue == null) && (e.OldValue != null)) {
                    element.MouseEnter -= OnMouseOverChanged;
                    element.MouseLeave -= OnMouseOverChanged;
                }
            }
        }
        #endregion

        #region [private static void OnMouseOverChanged(object sender, RoutedEventArgs e)]
        /// <summary>
        /// Marks the event handled before running the command. The sender cast holds because only
        /// FrameworkElements get subscribed, and Command is non-null here because the handlers are
        /// removed as soon as it becomes null. Execute is called without asking CanExecute first.
        /// </summary>
        private static void OnMouseOverChanged(object sender, RoutedEventArgs e) {
            e.Handled = true;
            FrameworkElement element = (FrameworkElement)sender;
           
            ICommand command = (ICommand)element.GetValue(MouseOver.CommandProperty);
            object commandParameter = element.GetValue(MouseOver.CommandParameterProperty);
            command.Execute(commandParameter);
               
        }
        #endregion
        #endregion

        #endregion
    }
}
