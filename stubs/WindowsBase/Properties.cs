// Stand-in for WPF's property system and weak events (WindowsBase): a dependency object keeps its
// values by property, metadata holds a default and a change callback; a weak event manager hands
// the events of a source to its listeners.
using System.Collections.Generic;

namespace System.Windows
{
    public delegate void PropertyChangedCallback(DependencyObject d, DependencyPropertyChangedEventArgs e);

    public delegate void DependencyPropertyChangedEventHandler(object sender, DependencyPropertyChangedEventArgs e);

    public struct DependencyPropertyChangedEventArgs
    {
        public DependencyPropertyChangedEventArgs(DependencyProperty property, object oldValue, object newValue)
        {
            Property = property;
            OldValue = oldValue;
            NewValue = newValue;
        }

        public DependencyProperty Property { get; }
        public object OldValue { get; }
        public object NewValue { get; }
    }

    public class PropertyMetadata
    {
        public PropertyMetadata() { }
        public PropertyMetadata(object defaultValue) { DefaultValue = defaultValue; }
        public PropertyMetadata(PropertyChangedCallback propertyChangedCallback) { PropertyChangedCallback = propertyChangedCallback; }
        public PropertyMetadata(object defaultValue, PropertyChangedCallback propertyChangedCallback) { DefaultValue = defaultValue; PropertyChangedCallback = propertyChangedCallback; }
        public object DefaultValue { get; set; }
        public PropertyChangedCallback PropertyChangedCallback { get; set; }
    }

    public sealed class DependencyProperty
    {
        public static readonly object UnsetValue = new object();

        private DependencyProperty(string name, Type propertyType, PropertyMetadata metadata)
        {
            Name = name;
            PropertyType = propertyType;
            DefaultMetadata = metadata ?? new PropertyMetadata();
            // As in WPF, a property registered without a default holds its type's default (false, 0).
            if (DefaultMetadata.DefaultValue == null && propertyType.IsValueType) DefaultMetadata.DefaultValue = Activator.CreateInstance(propertyType);
        }

        public string Name { get; }
        public Type PropertyType { get; }
        public PropertyMetadata DefaultMetadata { get; private set; }

        /// <summary>
        /// WPF's Register rejects a second property of the same name on the same owner type and
        /// checks the default value against the property type. This stub ignores ownerType and
        /// keeps no registry, so neither check happens.
        /// </summary>
        public static DependencyProperty Register(string name, Type propertyType, Type ownerType) => new DependencyProperty(name, propertyType, null);
        public static DependencyProperty Register(string name, Type propertyType, Type ownerType, PropertyMetadata typeMetadata) => new DependencyProperty(name, propertyType, typeMetadata);
        public static DependencyProperty RegisterAttached(string name, Type propertyType, Type ownerType, PropertyMetadata defaultMetadata) => new DependencyProperty(name, propertyType, defaultMetadata);
        /// <summary>
        /// WPF applies overridden metadata only to forType and its subclasses, merged with the base
        /// metadata. This stub ignores forType and replaces the metadata for every object.
        /// </summary>
        public void OverrideMetadata(Type forType, PropertyMetadata typeMetadata) => DefaultMetadata = typeMetadata;
    }

    public class DependencyObject : Threading.DispatcherObject
    {
        private readonly Dictionary<DependencyProperty, object> _values = new Dictionary<DependencyProperty, object>();

        public object GetValue(DependencyProperty dp) => _values.TryGetValue(dp, out var value) ? value : dp.DefaultMetadata.DefaultValue;

        public void SetValue(DependencyProperty dp, object value)
        {
            var old = GetValue(dp);
            _values[dp] = value;
            // WPF throws when the value does not fit the property type, or when the object is a
            // frozen Freezable. This stub stores any value, frozen or not.
            if (!Equals(old, value)) OnPropertyChanged(new DependencyPropertyChangedEventArgs(dp, old, value));
        }

        protected virtual void OnPropertyChanged(DependencyPropertyChangedEventArgs e) => e.Property.DefaultMetadata.PropertyChangedCallback?.Invoke(this, e);
    }

    public abstract class Freezable : DependencyObject
    {
        public bool CanFreeze => true;
        public bool IsFrozen { get; private set; }
        public void Freeze() => IsFrozen = true;
    }

    public struct Int32Rect
    {
        public static Int32Rect Empty => default(Int32Rect);
        public int X { get; set; }
        public int Y { get; set; }
        public int Width { get; set; }
        public int Height { get; set; }
    }

    public interface IWeakEventListener
    {
        bool ReceiveWeakEvent(Type managerType, object sender, EventArgs e);
    }

    public abstract class WeakEventManager : Threading.DispatcherObject
    {
        private static readonly Dictionary<Type, WeakEventManager> Managers = new Dictionary<Type, WeakEventManager>();
        private readonly Dictionary<object, List<WeakReference>> _listeners = new Dictionary<object, List<WeakReference>>();

        protected WeakEventManager() { }

        protected static WeakEventManager GetCurrentManager(Type managerType) => Managers.TryGetValue(managerType, out var manager) ? manager : null;
        protected static void SetCurrentManager(Type managerType, WeakEventManager manager) => Managers[managerType] = manager;
        protected abstract void StartListening(object source);
        protected abstract void StopListening(object source);

        protected void ProtectedAddListener(object source, IWeakEventListener listener)
        {
            if (!_listeners.TryGetValue(source, out var list)) { _listeners[source] = list = new List<WeakReference>(); StartListening(source); }
            list.Add(new WeakReference(listener));
        }

        protected void ProtectedRemoveListener(object source, IWeakEventListener listener)
        {
            if (!_listeners.TryGetValue(source, out var list)) return;
            list.RemoveAll(r => !r.IsAlive || ReferenceEquals(r.Target, listener));
            if (list.Count == 0) { _listeners.Remove(source); StopListening(source); }
        }

        protected void DeliverEvent(object sender, EventArgs args)
        {
            if (!_listeners.TryGetValue(sender, out var list)) return;
            foreach (var reference in list.ToArray())
                (reference.Target as IWeakEventListener)?.ReceiveWeakEvent(GetType(), sender, args);
        }
    }
}

namespace System.Windows.Input
{
    public enum Key { None = 0, Enter = 6, Escape = 13, Space = 18, Delete = 32 }
}
