/*
 * Declares local, type-equivalent copies of a database server's COM interfaces and one enum, so
 * the program can call the server through interop. A Field sits in a Fields collection, whose
 * Parent is its Table. Properties hands out Property objects by a VARIANT key. Field and Property
 * both expose their contents through Value. Member calls go to the COM object by the DispIds given
 * here.
 */
using System;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;


namespace braraVio.Interop.DbServer
{
  [Guid("0A1EFF58-9555-4836-B323-FD4DC4F7D57D")]
  [ComImport]
  [DefaultMember("Value")]
  [TypeIdentifier]
  public interface Field
  {
    [DispId(1610743810)]
    Fields Parent
    {
      [DispId(1610743810)]
      [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
      [return: MarshalAs(UnmanagedType.Interface)]
      get;
    }

    /// <summary>
    /// DispId 0 is the COM default member, matching DefaultMember("Value"), so late-bound callers
    /// that read or assign the field itself reach this property; UnmanagedType.Struct marshals the
    /// object as a VARIANT.
    /// </summary>
    [DispId(0)]
    object Value
    {
      [DispId(0)]
      [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
      [return: MarshalAs(UnmanagedType.Struct)]
      get;

      [param: In]
      [param: MarshalAs(UnmanagedType.Struct)]
      [DispId(0)]
      [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
      set;
    }
  }

  [Guid("46C95C62-99C1-4220-9C91-A197DEC7D2E1")]
  [ComImport]
  [DefaultMember("Item")]
  [TypeIdentifier]
  public interface Fields : OrgDbCollection
  {
    /// <summary>
    /// Together with Field.Parent this lets code climb from a single field to its collection and
    /// then to the owning Table.
    /// </summary>
    [DispId(1610874880)]
    Table Parent
    {
      [DispId(1610874880)]
      [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
      [return: MarshalAs(UnmanagedType.Interface)]
      get;
    }
  }

  /// <summary>
  /// Apart from NORMAL at 0, the values are distinct powers of two, so they can be OR-combined. For
  /// example, NOEOF | FORCEREAD gives 3. Without a Flags attribute, ToString on such a combination
  /// prints the number.
  /// </summary>
  [TypeIdentifier("B0A04808-C47F-462E-84F3-00636D889E24", "braraVio.Interop.DbServer.OrgDbNavEnum")]
  public enum OrgDbNavEnum
  {
    ORGDB_NAV_NORMAL = 0,
    ORGDB_NAV_NOEOF = 1,
    ORGDB_NAV_FORCEREAD = 2,
    ORGDB_NAV_DETAILEOF = 8,
    ORGDB_NAV_NORELATIONS = 16,
    ORGDB_NAV_NOFIXRELATIONS = 32,
    ORGDB_NAV_NOREPOSITION = 64,
    ORGDB_NAV_NOSKIPCACHE = 128,
    ORGDB_NAV_NOEVENTS = 256,
    ORGDB_NAV_NOBEFOREEVENTS = 512
  }

  [Guid("BE88E9BD-CB18-417B-AAF8-93852EAD40BA")]
  [ComImport]
  [TypeIdentifier]
  public interface Properties : OrgDbCollection
  {
    [DispId(0)]
    Property this[
                 [In]
                 [MarshalAs(UnmanagedType.Struct)]
                 object varItem]
    {
      [DispId(0)]
      [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
      [return: MarshalAs(UnmanagedType.Interface)]
      get;
    }

    /// <summary>
    /// Takes the same VARIANT key as the indexer, so a caller can test a key before indexing with
    /// it.
    /// </summary>
    [DispId(1610874883)]
    [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
    bool IsItem([In] [MarshalAs(UnmanagedType.Struct)] object varItem);
  }

  [Guid("8625DEA7-F6EF-45BB-8AAC-29899E80BF39")]
  [ComImport]
  [DefaultMember("Value")]
  [TypeIdentifier]
  public interface Property
  {
    [DispId(0)]
    object Value
    {
      [DispId(0)]
      [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
      [return: MarshalAs(UnmanagedType.Struct)]
      get;

      [param: In]
      [param: MarshalAs(UnmanagedType.Struct)]
      [DispId(0)]
      [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
      set;
    }
  }
}
