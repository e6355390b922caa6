/*
 * Binds the COM form-control coclass to managed code: creating an instance through this class
 * activates the COM object with this Guid, and every extern member forwards to it through runtime
 * interop. The null-separated, double-null-ended ComSourceInterfaces string lists the two event
 * interfaces the object raises events through. DefaultMember names Value for calls that give no
 * member name. Several properties are split into a typed getter that returns a ParserRequest or
 * PersistVar interface and a separate set_ method that takes any object marshaled as a VARIANT
 * under the same DispId.
 */
namespace braraVio.Interop.Data;

using System;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using braraVio.Interop.DbServer;

[ComImport()]
[ClassInterface(ClassInterfaceType.None)]
[ComSourceInterfaces("braraVio.Interop.Data.FormControlEventsDisp\0braraVio.Interop.Data.FormControlEventsDual\0\0")]
[Guid("6f1b1215-f614-461d-aecb-8fd75c1dacae")]
[DefaultMember("Value")]
public partial class FormControlClass : _FormControl, FormControl, FormControlEventsDisp_Event
{
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1610743811)]
    public virtual extern void Drop();

    [DispId(1610743815)]
    public virtual extern braraVio.Interop.DbServer.ParserRequest ParserRequest { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }

    /// <summary>
    /// C# callers may omit lIndex and bLargeIcon, which then default to 0 and false.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1610743821)]
    public virtual extern void SetIcon([In][MarshalAs(UnmanagedType.BStr)] string bstrFileName, [In][Optional][DefaultParameterValue(0)] int lIndex, [In][Optional][DefaultParameterValue(false)] bool bLargeIcon);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1610743842)]
    public virtual extern void SetFocus();

    /// <summary>
    /// Returns the name as a BSTR and reports through the optional out flag whether it is a user
    /// macro.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1610743843)]
    [return: MarshalAs(UnmanagedType.BStr)]
    public virtual extern string GetMacroName([Optional][Out] out bool pbUserMacro);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1610743844)]
    public virtual extern void SetMacroName([In][MarshalAs(UnmanagedType.BStr)] string bstrMacroName, [In][Optional] bool bUserMacro);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1610743850)]
    public virtual extern void SaveIcon([In][MarshalAs(UnmanagedType.BStr)] string bstrFileName);

    [DispId(1610743857)]
    public virtual extern System.Array CustomProps { [MethodImpl(MethodImplOptions.InternalCall)] get; }

    /// <summary>
    /// Shares the getter's DispId, but the CustomProps property has no setter, so callers call this
    /// method directly and pass the array by reference.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1610743857)]
    [SpecialName]
    public virtual extern void set_CustomProps([In] ref System.Array ppsaData);

    [DispId(1610743861)]
    public virtual extern braraVio.Interop.DbServer.ParserRequest ToolTipParserRequest { [MethodImpl(MethodImplOptions.InternalCall), TypeLibFunc(TypeLibFuncFlags.FHidden)] [return: MarshalAs(UnmanagedType.Interface)] get; }

    /// <summary>
    /// Only a get_ method exists, hidden in the type library, so ViewStateParserRequest is reached
    /// by a method call rather than property syntax.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1610743863)]
    [TypeLibFunc(TypeLibFuncFlags.FHidden)]
    [SpecialName]
    [return: MarshalAs(UnmanagedType.Interface)]
    public virtual extern braraVio.Interop.DbServer.ParserRequest get_ViewStateParserRequest();

    /// <summary>
    /// The value crosses as a VARIANT, so any object can be passed; nothing on the managed side
    /// checks that it is a ParserRequest before the call.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1610743815)]
    [SpecialName]
    public virtual extern void set_ParserRequest([In][MarshalAs(UnmanagedType.Struct)] object ppParserRequest);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1610743861)]
    [TypeLibFunc(TypeLibFuncFlags.FHidden)]
    [SpecialName]
    public virtual extern void set_ToolTipParserRequest([In][MarshalAs(UnmanagedType.Struct)] object ppParserRequest);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1610743863)]
    [TypeLibFunc(TypeLibFuncFlags.FHidden)]
    [SpecialName]
    public virtual extern void set_ViewStateParserRequest([In][MarshalAs(UnmanagedType.Struct)] object ppParserRequest);

    [DispId(1610743874)]
    public virtual extern braraVio.Interop.DbServer.ParserRequest FontPrq { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1610743874)]
    [SpecialName]
    public virtual extern void set_FontPrq([In][MarshalAs(UnmanagedType.Struct)] object ppFontPrq);

    [DispId(1610743877)]
    public virtual extern braraVio.Interop.DbServer.PersistVar LookupValues { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1610743877)]
    [SpecialName]
    public virtual extern void set_LookupValues([In][MarshalAs(UnmanagedType.Struct)] object ppPersistVar);

    /// <summary>
    /// varValue crosses as a VARIANT, and leaving Options out passes
    /// ORGDATA_SETCONTROLVALUE_NORMAL.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1610743883)]
    public virtual extern void SetValue([In][MarshalAs(UnmanagedType.Struct)] object varValue, [In] OrgDataSetControlValueOptionsEnum Options = OrgDataSetControlValueOptionsEnum.ORGDATA_SETCONTROLVALUE_NORMAL);

    /// <summary>
    /// ToolTipPrq and ToolTipParserRequest have different DispIds, so they are separate members on
    /// the COM side even though both return a ParserRequest.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1610743885)]
    [SpecialName]
    [return: MarshalAs(UnmanagedType.Interface)]
    public virtual extern braraVio.Interop.DbServer.ParserRequest get_ToolTipPrq();

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1610743885)]
    [SpecialName]
    public virtual extern void set_ToolTipPrq([In][MarshalAs(UnmanagedType.Struct)] object ppPrq);

    [DispId(1610743887)]
    public virtual extern braraVio.Interop.DbServer.ParserRequest ViewStatePrq { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1610743887)]
    [SpecialName]
    public virtual extern void set_ViewStatePrq([In][MarshalAs(UnmanagedType.Struct)] object ppPrq);
}
