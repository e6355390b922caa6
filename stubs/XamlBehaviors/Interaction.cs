// Stand-in for Microsoft.Xaml.Behaviors.Wpf (Interaction, EventTrigger, InvokeCommandAction; the
// package is not served): an element's Interaction.Triggers hold event triggers; when the element
// raises the named event, each trigger's actions run, and InvokeCommandAction executes its command
// with its parameter. Triggers and actions are freezables in the element's collection, so their
// bindings see the element's data context.
using System;
using System.Collections.Specialized;
using System.Reflection;
using System.Windows;
using System.Windows.Input;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.microsoft.com/xaml/behaviors", "Microsoft.Xaml.Behaviors")]

namespace Microsoft.Xaml.Behaviors
{
    public static class Interaction
    {
        public static readonly DependencyProperty TriggersProperty =
            DependencyProperty.RegisterAttached("ShadowTriggers", typeof(TriggerCollection), typeof(Interaction));

        public static TriggerCollection GetTriggers(DependencyObject obj)
        {
            var triggers = (TriggerCollection)obj.GetValue(TriggersProperty);
            if (triggers == null)
            {
                triggers = new TriggerCollection(obj);
                obj.SetValue(TriggersProperty, triggers);
            }
            return triggers;
        }
    }

    public sealed class TriggerCollection : FreezableCollection<TriggerBase>
    {
        private readonly DependencyObject _owner;

        internal TriggerCollection(DependencyObject owner)
        {
            _owner = owner;
            ((INotifyCollectionChanged)this).CollectionChanged += (s, e) =>
            {
                // Only added triggers are attached. In the library, a trigger removed from the
                // collection is also detached, which this stub never does.
                if (e.NewItems != null)
                    foreach (TriggerBase trigger in e.NewItems) trigger.Attach(_owner);
            };
        }

        /// <summary>
        /// The library's collection clones itself by creating a new TriggerCollection. Here cloning
        /// throws.
        /// </summary>
        protected override Freezable CreateInstanceCore() => throw new NotSupportedException();
    }

    [ContentProperty("Actions")]
    public abstract class TriggerBase : Freezable
    {
        protected TriggerBase() { Actions = new FreezableCollection<TriggerAction>(); }

        public FreezableCollection<TriggerAction> Actions { get; }
        protected DependencyObject AssociatedObject { get; private set; }

        internal void Attach(DependencyObject obj)
        {
            AssociatedObject = obj;
            OnAttached();
        }

        protected abstract void OnAttached();

        protected void InvokeActions(object parameter)
        {
            foreach (var action in Actions) action.Invoke(parameter);
        }
    }

    public class EventTrigger : TriggerBase
    {
        public string EventName { get; set; } = "Loaded";

        protected override void OnAttached()
        {
            EventInfo info = AssociatedObject.GetType().GetEvent(EventName)
                ?? throw new ArgumentException("The element has no event " + EventName);
            var handler = typeof(EventTrigger).GetMethod(nameof(OnEvent), BindingFlags.NonPublic | BindingFlags.Instance);
            info.AddEventHandler(AssociatedObject, Delegate.CreateDelegate(info.EventHandlerType, this, handler));
        }

        private void OnEvent(object sender, EventArgs e) => InvokeActions(e);

        protected override Freezable CreateInstanceCore() => new EventTrigger();
    }

    public abstract class TriggerAction : Freezable
    {
        internal void Invoke(object parameter) => InvokeCore(parameter);
        protected abstract void InvokeCore(object parameter);
    }

    public sealed class InvokeCommandAction : TriggerAction
    {
        public static readonly DependencyProperty CommandProperty =
            DependencyProperty.Register(nameof(Command), typeof(ICommand), typeof(InvokeCommandAction));
        public static readonly DependencyProperty CommandParameterProperty =
            DependencyProperty.Register(nameof(CommandParameter), typeof(object), typeof(InvokeCommandAction));

        public ICommand Command { get => (ICommand)GetValue(CommandProperty); set => SetValue(CommandProperty, value); }
        public object CommandParameter { get => GetValue(CommandParameterProperty); set => SetValue(CommandParameterProperty, value); }

        protected override void InvokeCore(object parameter)
        {
            // The library passes the event arguments to the command only when
            // PassEventArgsToCommand is set, and otherwise null. This stub passes them whenever
            // CommandParameter is null.
            var argument = CommandParameter ?? parameter;
            if (Command != null && Command.CanExecute(argument)) Command.Execute(argument);
        }

        protected override Freezable CreateInstanceCore() => new InvokeCommandAction();
    }
}
