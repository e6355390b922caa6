/*
 * Wraps a list of child objects so that it can serve as a COM IDataObject. Typed lookups search
 * Children directly. The read-only COM calls are forwarded to the first child that itself
 * implements IDataObject. Advise and SetData calls throw NotSupportedException. When no child
 * implements IDataObject, the forwarding methods return Convert.ToInt32(false), which is 0, with
 * default out values, and EnumFormatEtc returns null.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices.ComTypes;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Components.DragDrop;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Components.DragDrop
{
  public sealed class ReadOnlyCompositeDataType : IReadOnlyCompositeDataType, IDataObject
  {
    public ReadOnlyCompositeDataType()
    {
      // Children starts empty and its setter is private, so the list instance stays fixed while
      // callers can still add or remove entries.
      Children = new List<object>();
    }

    public IList<object> Children { get; private set; }

    /// <summary>
    /// Prefers children that are themselves T. Only if there are none does it take the first child
    /// that is a whole IEnumerable&lt;T&gt;, and it returns null when neither exists. For example,
    /// with Children ["a", ["b", "c"]] and T = string, the result is ["a"] alone; with only the
    /// inner list present, the result is ["b", "c"].
    /// </summary>
    public IEnumerable<T> FindDataObjects<T>()
    {
      return Children.OfType<T>().Any() ? Children.OfType<T>() : Children.FirstOrDefault(x => x is IEnumerable<T>) as IEnumerable<T>;
    }

    /// <summary>
    /// Returns the first child assignable to T, or default(T), which is null for reference types,
    /// when nothing matches.
    /// </summary>
    public T FindDataObject<T>()
    {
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
      IDataObject dataObject = this.Children.FirstOrDefault(x => x is IDataObject) as IDataObject;
      if (dataObject == null)
      {
        enumAdvise = null;
        return Convert.ToInt32(false);
      }

      return dataObject.EnumDAdvise(out enumAdvise);
    }

    public IEnumFORMATETC EnumFormatEtc(DATADIR direction)
    {
      IDataObject dataObject = this.Children.FirstOrDefault(x => x is IDataObject) as IDataObject;
      if (dataObject == null)
        return null;
      return dataObject.EnumFormatEtc(direction);
    }

    public int GetCanonicalFormatEtc(ref FORMATETC formatIn, out FORMATETC formatOut)
    {
      IDataObject dataObject = this.Children.FirstOrDefault(x => x is IDataObject) as IDataObject;
      if (dataObject == null)
      {
        formatOut = default(FORMATETC);
        return Convert.ToInt32(false);
      }
      // Passes a local copy, so any change the child makes to the format never flows back into the
      // caller's formatIn.
      FORMATETC format = formatIn;
      return dataObject.GetCanonicalFormatEtc(ref format, out formatOut);
    }

    public void GetData(ref FORMATETC format, out STGMEDIUM medium)
    {
      IDataObject dataObject = Children.FirstOrDefault(x => x is IDataObject) as IDataObject;
      if (dataObject == null)
      {
        medium = default(STGMEDIUM);
        return;
      }
      dataObject.GetData(ref format, out medium);
    }

    public void GetDataHere(ref FORMATETC format, ref STGMEDIUM medium)
    {
      IDataObject dataObject = this.Children.FirstOrDefault(x => x is IDataObject) as IDataObject;
      if (dataObject == null)
      {
        medium = default(STGMEDIUM);
        return;
      }

      dataObject.GetDataHere(ref format, ref medium);
    }

    public int QueryGetData(ref FORMATETC format)
    {
      IDataObject dataObject = this.Children.FirstOrDefault(x => x is IDataObject) as IDataObject;
      if (dataObject == null)
      {
        // With no child to ask, the caller's format is cleared to its default as well as getting a
        // 0 result.
        format = default(FORMATETC);
        return Convert.ToInt32(false);
      }

      return dataObject.QueryGetData(ref format);
    }

    public void SetData(ref FORMATETC formatIn, ref STGMEDIUM medium, bool release)
    {
      throw new NotSupportedException("Data must be contained within children.");
    }
  }
}
