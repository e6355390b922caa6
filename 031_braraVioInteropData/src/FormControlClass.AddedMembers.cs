// Members of the FormControl coclass for the members that FormControl.cs adds to _FormControl.
namespace braraVio.Interop.Data
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using braraVio.Interop.DbServer;

    public partial class FormControlClass
    {
        /// <summary>
        /// Extern events and properties have no C# body, and the runtime supplies them from the COM
        /// object. The event types are the Disp delegates that FormControlEventsDisp_Event also
        /// declares, so a handler added through a FormControlClass and one added through a
        /// FormControl variable use the same delegate type.
        /// </summary>
        public virtual extern event FormControlEventsDisp_DocTemplateSelectedEventHandler DocTemplateSelected;
        public virtual extern event FormControlEventsDisp_DocTypeSelectedEventHandler DocTypeSelected;
        public virtual extern event FormControlEventsDisp_DocSourceSelectedEventHandler DocSourceSelected;
        public virtual extern event FormControlEventsDisp_ChangedEventHandler Changed;
        /// <summary>
        /// Each property repeats the DispId and MarshalAs of the _FormControl member with the same
        /// name. For example, Value uses 0 and a VARIANT in both directions, as in the interface.
        /// The accessors here carry no DispId of their own and take the property's.
        /// </summary>
        [DispId(0)]
        public virtual extern object Value { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Struct)] get; [MethodImpl(MethodImplOptions.InternalCall)] [param: In, MarshalAs(UnmanagedType.Struct)] set; }
        [DispId(0x60030061)]
        public virtual extern string _Oid { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x60030062)]
        public virtual extern string Name { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        /// <summary>
        /// Getters without a setter, such as Type, match the read-only members of _FormControl.
        /// Adding a setter on only one side would make the class and the interface differ.
        /// </summary>
        [DispId(0x60030063)]
        public virtual extern OrgDataControlTypesEnum Type { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(0x60030064)]
        public virtual extern string Text { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        /// <summary>
        /// Left, Top, Width and Height keep the interface's order and its ids, 0x60030065 to
        /// 0x60030068, one apart.
        /// </summary>
        [DispId(0x60030065)]
        public virtual extern int Left { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
        [DispId(0x60030066)]
        public virtual extern int Top { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
        [DispId(0x60030067)]
        public virtual extern int Width { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
        [DispId(0x60030068)]
        public virtual extern int Height { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
        [DispId(0x60030069)]
        public virtual extern int ItemIndex { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(0x6003006A)]
        public virtual extern OrgDataAlignEnum Align { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
        [DispId(0x6003006B)]
        public virtual extern OrgDataStretchModeEnum StretchMode { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
        [DispId(0x6003006C)]
        public virtual extern bool Flat { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
        [DispId(0x6003006D)]
        public virtual extern bool Shortcut { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
        [DispId(0x6003006E)]
        public virtual extern bool HasIcon { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(0x6003006F)]
        public virtual extern bool DefaultFont { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
        /// <summary>
        /// Font, ImageList, Field, Properties and SubForms return COM interfaces marshalled as
        /// Interface, so each read hands back a runtime wrapper for the application's object rather
        /// than a managed copy.
        /// </summary>
        [DispId(0x60030070)]
        public virtual extern Font Font { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60030071)]
        public virtual extern ImageList ImageList { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60030072)]
        public virtual extern string MacroName { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(0x60030073)]
        public virtual extern int StringLength { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(0x60030074)]
        public virtual extern int Decimals { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(0x60030075)]
        public virtual extern Field Field { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60030076)]
        public virtual extern Properties Properties { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// The last id, 0x60030077, equals the last one in _FormControl. A member added to the
        /// interface needs a matching entry here with the same id and marshalling.
        /// </summary>
        [DispId(0x60030077)]
        public virtual extern SubForms SubForms { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }
}
