// Members of the client's form control that the callers of this part read and write and that
// _FormControl lacked; the FormControl coclass interface and the .NET event interfaces of its
// source interfaces with their Doc*Selected delegates.
namespace braraVio.Interop.Data
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using braraVio.Interop.DbServer;

    /// <summary>
    /// Combines the control properties of _FormControl with the events of the Disp source interface
    /// only. FormControlEventsDual_Event is not inherited, so a FormControl variable offers no Dual
    /// events. Because of the CoClass attribute, C# compiles new FormControl() into creating a
    /// FormControlClass and returning it as this interface.
    /// </summary>
    [ComImport, Guid("6D65B412-0BB6-443E-98B9-A0996F630523"), CoClass(typeof(FormControlClass))]
    public interface FormControl : _FormControl, FormControlEventsDisp_Event
    {
    }

    public partial interface _FormControl
    {
        /// <summary>
        /// DispId 0 is the default member, so a late-bound read of the control itself yields Value.
        /// It travels as a VARIANT in both directions. The object read back therefore has whatever
        /// runtime type the application put into it, and a value set must be one the interop
        /// marshaler can turn into a VARIANT.
        /// </summary>
        [DispId(0)]
        object Value { [MethodImpl(MethodImplOptions.InternalCall), DispId(0)] [return: MarshalAs(UnmanagedType.Struct)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0)] [param: In, MarshalAs(UnmanagedType.Struct)] set; }
        /// <summary>
        /// These ids run one apart, from 0x60030061 up to 0x60030077, one for each of the 23
        /// properties, and a getter and its setter share one id. FormControlClass repeats each id,
        /// so any change here must also be made there.
        /// </summary>
        [DispId(0x60030061)]
        string _Oid { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030061)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x60030062)]
        string Name { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030062)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030062)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        /// <summary>
        /// OrgDataControlTypesEnum gives several names to many of its values, so calling ToString
        /// on the result may print any name of that number. Compare against the number instead.
        /// </summary>
        [DispId(0x60030063)]
        OrgDataControlTypesEnum Type { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030063)] get; }
        [DispId(0x60030064)]
        string Text { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030064)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030064)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        /// <summary>
        /// Position and size are four separate properties, so moving and resizing a control takes
        /// up to four set calls, each its own COM call. No member here sets them together.
        /// </summary>
        [DispId(0x60030065)]
        int Left { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030065)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030065)] [param: In] set; }
        [DispId(0x60030066)]
        int Top { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030066)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030066)] [param: In] set; }
        [DispId(0x60030067)]
        int Width { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030067)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030067)] [param: In] set; }
        [DispId(0x60030068)]
        int Height { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030068)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030068)] [param: In] set; }
        [DispId(0x60030069)]
        int ItemIndex { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030069)] get; }
        [DispId(0x6003006A)]
        OrgDataAlignEnum Align { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003006A)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003006A)] [param: In] set; }
        [DispId(0x6003006B)]
        OrgDataStretchModeEnum StretchMode { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003006B)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003006B)] [param: In] set; }
        [DispId(0x6003006C)]
        bool Flat { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003006C)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003006C)] [param: In] set; }
        [DispId(0x6003006D)]
        bool Shortcut { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003006D)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003006D)] [param: In] set; }
        [DispId(0x6003006E)]
        bool HasIcon { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003006E)] get; }
        [DispId(0x6003006F)]
        bool DefaultFont { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003006F)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003006F)] [param: In] set; }
        /// <summary>
        /// Font has only a getter, so the font cannot be replaced by assignment. DefaultFont above
        /// is the writable setting beside it.
        /// </summary>
        [DispId(0x60030070)]
        Font Font { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030070)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60030071)]
        ImageList ImageList { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030071)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60030072)]
        string MacroName { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030072)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030072)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(0x60030073)]
        int StringLength { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030073)] get; }
        [DispId(0x60030074)]
        int Decimals { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030074)] get; }
        [DispId(0x60030075)]
        Field Field { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030075)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60030076)]
        Properties Properties { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030076)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60030077)]
        SubForms SubForms { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030077)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    /// <summary>
    /// ComEventInterface ties these events to the FormControlEventsDisp source interface. Adding a
    /// handler goes through FormControlEventsDisp_EventProvider, which connects to the COM object's
    /// connection point, and the handler then runs when the application raises the event.
    /// ComVisible(false) and FHidden keep this managed-only interface out of COM and the type
    /// library.
    /// </summary>
    [ComVisible(false), ComEventInterface(typeof(FormControlEventsDisp), typeof(FormControlEventsDisp_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface FormControlEventsDisp_Event
    {
        /// <summary>
        /// Both arguments are ref, so whatever a handler writes into the string or the bool is
        /// passed back to the application when the handler returns. What is done with those values
        /// is up to the application.
        /// </summary>
        event FormControlEventsDisp_DocTemplateSelectedEventHandler DocTemplateSelected;
        event FormControlEventsDisp_DocTypeSelectedEventHandler DocTypeSelected;
        event FormControlEventsDisp_DocSourceSelectedEventHandler DocSourceSelected;
        event FormControlEventsDisp_ChangedEventHandler Changed;
    }

    /// <summary>
    /// The same four events, bound to the FormControlEventsDual source interface through its own
    /// event provider. Its delegate types are distinct from the Disp ones.
    /// </summary>
    [ComVisible(false), ComEventInterface(typeof(FormControlEventsDual), typeof(FormControlEventsDual_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface FormControlEventsDual_Event
    {
        event FormControlEventsDual_DocTemplateSelectedEventHandler DocTemplateSelected;
        event FormControlEventsDual_DocTypeSelectedEventHandler DocTypeSelected;
        event FormControlEventsDual_DocSourceSelectedEventHandler DocSourceSelected;
        event FormControlEventsDual_ChangedEventHandler Changed;
    }

    /// <summary>
    /// The Disp and Dual delegates come in pairs with identical signatures but are distinct types.
    /// A method can be attached to an event of either kind, but a delegate instance of one kind
    /// cannot be passed to an event of the other. BStr marshals each string as a COM BSTR in both
    /// directions.
    /// </summary>
    [ComVisible(false)]
    public delegate void FormControlEventsDisp_DocTemplateSelectedEventHandler([In, Out, MarshalAs(UnmanagedType.BStr)] ref string pbstrDocTemplate, [In, Out] ref bool pbProceed);
    [ComVisible(false)]
    public delegate void FormControlEventsDisp_DocTypeSelectedEventHandler([In, Out, MarshalAs(UnmanagedType.BStr)] ref string pbstrClsId, [In, Out] ref bool pbProceed);
    [ComVisible(false)]
    public delegate void FormControlEventsDisp_DocSourceSelectedEventHandler([In, Out, MarshalAs(UnmanagedType.BStr)] ref string pbstrDocSource, [In, Out] ref bool pbProceed);
    [ComVisible(false)]
    public delegate void FormControlEventsDual_DocTemplateSelectedEventHandler([In, Out, MarshalAs(UnmanagedType.BStr)] ref string pbstrDocTemplate, [In, Out] ref bool pbProceed);
    [ComVisible(false)]
    public delegate void FormControlEventsDual_DocTypeSelectedEventHandler([In, Out, MarshalAs(UnmanagedType.BStr)] ref string pbstrClsId, [In, Out] ref bool pbProceed);
    [ComVisible(false)]
    public delegate void FormControlEventsDual_DocSourceSelectedEventHandler([In, Out, MarshalAs(UnmanagedType.BStr)] ref string pbstrDocSource, [In, Out] ref bool pbProceed);
}
