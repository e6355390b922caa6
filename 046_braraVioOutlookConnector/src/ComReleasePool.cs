using System;
using System.Collections.Generic;
using System.Reflection;
using log4net;
using System.Runtime.InteropServices;

namespace braraVio.Outlook.Connector
{
    public sealed class ComReleasePool : IDisposable
    {
        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        private static readonly HashSet<object> ProtectedObjects = new HashSet<object>();

        private readonly Stack<object> _comObjects = new Stack<object>();

        public void Dispose()
        {
            Drain();
        }

        public static void Protect<T>(T obj)
        {
            if (ProtectedObjects.Contains(obj))
                return;
            ProtectedObjects.Add(obj);
        }

        public static bool IsProtected(object obj)
        {
            return ProtectedObjects.Contains(obj);
        }

        public static void RecindProtectionAndRelease<T>(T obj)
        {
            ProtectedObjects.Remove(obj);
            if (System.Runtime.InteropServices.Marshal.IsComObject(obj))
            {
                System.Runtime.InteropServices.Marshal.ReleaseComObject(obj);
            }
        }

        public T Infuse<T>(T obj)
        {
            object o = obj;
            if (o == null)
                return default(T);
            _comObjects.Push(obj);
            return obj;
        }

        public void Drain()
        {
            while (_comObjects.Count > 0)
            {
                var comObject = _comObjects.Pop();
                if (ProtectedObjects.Contains(comObject))
                {
                    var message = string.Format("Attempted to release protected object {0}", comObject);
                    Log.Error(message);
                    throw new InvalidOperationException(message);
                }

                if (Marshal.IsComObject(comObject))
                {
                    Marshal.ReleaseComObject(comObject);
                }
            }
        }
    }
}
