/*
 * Acts as a COM IDataObject that is only a container for arbitrary child objects. Typed lookups
 * search Children, and data queries are forwarded to the first child that implements the COM
 * IDataObject. Advise registration and SetData throw NotSupportedException. When there is no COM
 * child, the queries return default structures, null or 0 instead of forwarding.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices.ComTypes;
using System.Windows;
using IDataObject = System.Runtime.InteropServices.ComTypes.IDataObject;

namespace braraVio.ePost;

public sealed class ReadOnlyCompositeDataType : IDataObject
{
    public ReadOnlyCompositeDataType()
    {
        Children = new List<object>();
    }

    public IList<object> Children { get; private set; }

    /// <summary>
    /// Prefers children that are T themselves. Failing that, it returns the first child that is an
    /// IEnumerable&lt;T&gt;, and null if there is none. For example, with Children ["a",
    /// List&lt;int&gt;] and T = int, no child is an int, so the list is returned.
    /// </summary>
    public IEnumerable<T> FindDataObjects<T>()
    {
        bool found = Children.OfType<T>().Any();
        if (found)
        {
            return Children.OfType<T>();
        }

        return Children.FirstOrDefault(x => x is IEnumerable<T>) as IEnumerable<T>;
    }

    public T FindDataObject<T>()
    {
        // Returns default(T) when no child is of type T.
        return Children.OfType<T>().FirstOrDefault();
    }

    public int DAdvise(ref FORMATETC pFormatetc, ADVF advf, IAdviseSink adviseSink, out int connection)
    {
        throw new NotSupportedException("Data must be contained within children.");
    }

    public void DUnadvise(int connection)
    {
        throw new NotSupportedException("Data must be contained within children.");
    }

    public int EnumDAdvise(out IEnumSTATDATA enumAdvise)
    {
        // Every forwarding method repeats this lookup, so all of them target the same first COM
        // child as long as Children is unchanged.
        IDataObject childObject = Children.FirstOrDefault(x => x is IDataObject) as IDataObject;
        if (null == childObject)
        {
            enumAdvise = null;
            // Convert.ToInt32(false) is 0, and enumAdvise is set to null.
            return Convert.ToInt32(false);
        }
        else return childObject.EnumDAdvise(out enumAdvise);
    }

    public IEnumFORMATETC EnumFormatEtc(DATADIR direction)
    {
        IDataObject childObject = Children.FirstOrDefault(x => x is IDataObject) as IDataObject;
        if (null == childObject)
        {
            return null;
        }
        else return childObject.EnumFormatEtc(direction);
    }

    public int GetCanonicalFormatEtc(ref FORMATETC formatIn, out FORMATETC formatOut)
    {
        IDataObject childObject = Children.FirstOrDefault(x => x is IDataObject) as IDataObject;
        if (null == childObject)
        {
            formatOut = new FORMATETC();
            return Convert.ToInt32(false);
        }
        // The child receives a local copy, so the caller's formatIn is not changed through the
        // ref.
        var format = formatIn;
        return childObject.GetCanonicalFormatEtc(ref format, out formatOut);
    }

    public void GetData(ref FORMATETC format, out STGMEDIUM medium)
    {
        IDataObject childObject = Children.FirstOrDefault(x => x is IDataObject) as IDataObject;
        if (null == childObject)
        {
            // Without a child, the caller gets a default STGMEDIUM with all fields zero instead of
            // an exception.
            medium = new STGMEDIUM();
        }
        else childObject.GetData(ref format, out medium);
    }

    public void GetDataHere(ref FORMATETC format, ref STGMEDIUM medium)
    {
        IDataObject childObject = Children.FirstOrDefault(x => x is IDataObject) as IDataObject;
        if (null == childObject)
        {
            medium = new STGMEDIUM();
        }
        if (childObject != null) childObject.GetDataHere(ref format, ref medium);
    }

    public int QueryGetData(ref FORMATETC format)
    {
        IDataObject childObject = Children.FirstOrDefault(x => x is IDataObject) as IDataObject;
        if (null == childObject)
        {
            // Without a child, this also resets the caller's FORMATETC to its default and returns
            // 0.
            format = new FORMATETC();
            return Convert.ToInt32(false);
        }
        else return childObject.QueryGetData(ref format);
    }

    public void SetData(ref FORMATETC formatIn, ref STGMEDIUM medium, bool release)
    {
        // Can't set data on children.

        throw new NotSupportedException("Data must be contained within children.");
    }
}
