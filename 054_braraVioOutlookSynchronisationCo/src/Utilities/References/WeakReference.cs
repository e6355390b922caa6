/*
 * Typed wrapper around System.WeakReference. Its constructors pass the target to the base class,
 * and the new Target property casts the base target to T, so it returns null once the object is
 * collected.
 */
using System;
using System.Runtime.Serialization;

namespace braraVio.Outlook.Synchronisation.Common.Utilities.References
{
    [Serializable]
    public class WeakReference<T> : WeakReference where T : class
    {
        public WeakReference(T target) : base(target) { }
        public WeakReference(T target, bool trackResurrection) : base(target, trackResurrection) { }

        protected WeakReference(SerializationInfo info, StreamingContext context) : base(info, context) { }

        public new T Target
        {
            get { return (T)base.Target; }
            set { base.Target = value; }
        }
    }
}
