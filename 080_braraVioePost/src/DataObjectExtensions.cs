/*
 * Uses reflection to read the nonpublic _innerData field of a WPF DataObject, then the _innerData
 * field of the object stored there, and returns that inner value. It returns null when the first
 * field cannot be found or when the second field is absent.
 */
using System.Reflection;
using System.Runtime.InteropServices.ComTypes;
using System.Windows;

namespace braraVio.ePost;

public static class DataObjectExtensions
{
    public static object GetManagedDataObject(this DataObject dataObject)
    {
        FieldInfo fi = typeof(DataObject).GetField("_innerData", BindingFlags.Instance | BindingFlags.NonPublic);
        if (null != fi)
        {
            object oleConverter = fi.GetValue(dataObject);
            FieldInfo fi2 = oleConverter.GetType().GetField("_innerData", BindingFlags.Instance | BindingFlags.NonPublic);
            if (null != fi2)
            {
                return fi2.GetValue(oleConverter);
            }
        }

        return null;
    }
}
