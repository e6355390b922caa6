namespace braraVio.Interop.Data {
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// The class ImageListClass wraps the ImageList CoClass.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport()]
    [Guid("D333E1C0-AF20-4E12-A66E-375737850471")]
    public partial class ImageListClass : braraVio.Interop.Data._ImageList, braraVio.Interop.Data.ImageList, mscomctl.IImageList {
        
        // Methods:
        /// <summary>
        /// The function Drop wraps the COM method Drop.
        /// <para>Member DISPID: [1610743811]</para>
        /// </summary>
        [DispId(1610743811)]
        public virtual extern void Drop();
        
        /// <summary>
        /// The function Save wraps the COM method Save.
        /// <para>Member DISPID: [1610743812]</para>
        /// </summary>
        [DispId(1610743812)]
        public virtual extern void Save([In()] [MarshalAs(UnmanagedType.BStr)] string bstrFileName);
        
        /// <summary>
        /// The function Load wraps the COM method Load.
        /// <para>Member DISPID: [1610743813]</para>
        /// </summary>
        [DispId(1610743813)]
        public virtual extern void Load([In()] [MarshalAs(UnmanagedType.BStr)] string bstrFileName);
        
        /// <summary>
        /// The function SaveImage wraps the COM method SaveImage.
        /// <para>Member DISPID: [1610743814]</para>
        /// </summary>
        [DispId(1610743814)]
        public virtual extern void SaveImage([In()] [MarshalAs(UnmanagedType.Struct)] object varIndex, [In()] [MarshalAs(UnmanagedType.BStr)] string bstrFileName);
        
        /// <summary>
        /// The property ImageHeight wraps the ImageHeight COM property.
        /// </summary>
        public virtual extern short ImageHeight {
            // The height is a 16-bit signed short, so it can hold no more than 32767.
            get;
            // The In flag sends the new height one way into the COM object.
            [param: In()]
            set;
        }
        
        /// <summary>
        /// The property ImageWidth wraps the ImageWidth COM property.
        /// </summary>
        public virtual extern short ImageWidth {
            // The width is a 16-bit short, the same range as ImageHeight.
            get;
            // The new width is sent one way, as with ImageHeight.
            [param: In()]
            set;
        }
        
        /// <summary>
        /// The property MaskColor wraps the MaskColor COM property.
        /// </summary>
        public virtual extern System.UInt32 MaskColor {
            // OLE_COLOR is a 32-bit unsigned value. The alias marks it as a colour for tools that
            // read the type library; the marshalled value is a plain UInt32.
            [return: System.Runtime.InteropServices.ComAliasName("stdole.OLE_COLOR")]
            get;
            // The In flag marshals the new colour one way into the COM object; nothing is copied
            // back.
            [param: In()]
            [param: System.Runtime.InteropServices.ComAliasName("stdole.OLE_COLOR")]
            set;
        }
        
        /// <summary>
        /// The property UseMaskColor wraps the UseMaskColor COM property.
        /// </summary>
        public virtual extern bool UseMaskColor {
            get;
            // The flag is sent one way into the COM object.
            [param: In()]
            set;
        }
        
        /// <summary>
        /// The property ListImages wraps the ListImages COM property.
        /// </summary>
        public virtual extern mscomctl.ListImages ListImages {
            // The collection is returned as a COM interface pointer, not copied into managed data.
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
            // The setter passes an interface pointer, so the object given is shared with the image
            // list rather than duplicated.
            [param: In()]
            [param: MarshalAs(UnmanagedType.Interface)]
            set;
        }
        
        /// <summary>
        /// The property hImageList wraps the hImageList COM property.
        /// </summary>
        public virtual extern int hImageList {
            // OLE_HANDLE is only an alias in the type library. The handle is carried as a 32-bit
            // int. Non-browsable hides it from object browsers but not from code.
            [return: System.Runtime.InteropServices.ComAliasName("stdole.OLE_HANDLE")]
            [TypeLibFunc(TypeLibFuncFlags.FNonBrowsable)]
            get;
            // The setter carries the same alias and non-browsable flag as the getter so both
            // accessors describe the same property to COM.
            [TypeLibFunc(TypeLibFuncFlags.FNonBrowsable)]
            [param: In()]
            [param: System.Runtime.InteropServices.ComAliasName("stdole.OLE_HANDLE")]
            set;
        }
        
        /// <summary>
        /// The property BackColor wraps the BackColor COM property.
        /// </summary>
        public virtual extern System.UInt32 BackColor {
            // Same OLE_COLOR handling as MaskColor: a 32-bit unsigned value with a colour alias.
            [return: System.Runtime.InteropServices.ComAliasName("stdole.OLE_COLOR")]
            get;
            // The value passes one way into the COM object, as with MaskColor.
            [param: In()]
            [param: System.Runtime.InteropServices.ComAliasName("stdole.OLE_COLOR")]
            set;
        }
        
        /// <summary>
        /// The function Overlay wraps the COM method Overlay.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [return: System.Runtime.InteropServices.ComAliasName("stdole.IPictureDisp")]
        public virtual extern stdole.IPictureDisp Overlay([In()] [MarshalAs(UnmanagedType.Struct)] ref object Key1, [In()] [MarshalAs(UnmanagedType.Struct)] ref object Key2);
        
        /// <summary>
        /// The function AboutBox wraps the COM method AboutBox.
        /// </summary>
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern void AboutBox();
    }
}
namespace braraVio.Interop.Data {
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// The interface FormControls wraps the FormControls COM interface.
    /// </summary>
    [ComImport()]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [Guid("A42BC44F-5575-4577-A0BB-D40ECB493868")]
    public interface FormControls : braraVio.Interop.Data.OrgCollection {
        
        /// <summary>
        /// The property Count wraps the Count COM property.
        /// <para>Member DISPID: [1610743808]</para>
        /// </summary>
        [DispId(1610743808)]
        int Count {
            // Count is read-only here. The getter repeats the property's DispId so that late-bound
            // calls reach the same member.
            [DispId(1610743808)]
            get;
        }
        
        /// <summary>
        /// The function GetEnumerator wraps the COM enumerator GetEnumerator.
        /// <para>Member DISPID: [-4]</para>
        /// </summary>
        [DispId(-4)]
        [TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, Cust" +
            "omMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        System.Collections.IEnumerator GetEnumerator();
        
        /// <summary>
        /// The property Application wraps the Application COM property.
        /// <para>Member DISPID: [1610809344]</para>
        /// </summary>
        [DispId(1610809344)]
        braraVio.Interop.Data.Application Application {
            // Returned as an interface pointer typed to Application.
            [return: MarshalAs(UnmanagedType.Interface)]
            [DispId(1610809344)]
            get;
        }
        
        /// <summary>
        /// The property _Parent wraps the _Parent COM property.
        /// <para>Member DISPID: [1610809345]</para>
        /// </summary>
        [DispId(1610809345)]
        braraVio.Interop.Data.TableLayout _Parent {
            // This getter is restricted, so late-bound clients that honour the flag do not see it.
            // It returns the typed TableLayout, while Parent below returns a plain IDispatch
            // object.
            [return: MarshalAs(UnmanagedType.Interface)]
            [DispId(1610809345)]
            [TypeLibFunc(TypeLibFuncFlags.FRestricted)]
            get;
        }
        
        /// <summary>
        /// The property Item wraps the Item COM property.
        /// This property has a parameterized getter.
        /// <para>Member DISPID: [0]</para>
        /// </summary>
        [DispId(0)]
        braraVio.Interop.Data.FormControl this[[In()] [MarshalAs(UnmanagedType.Struct)] object varItem] {
            // DispId 0 makes this the default member, so late-bound callers can index the
            // collection without naming Item. varItem is marshalled as a VARIANT, so any boxed
            // value convertible to one can be passed. The control comes back as an interface
            // pointer.
            [return: MarshalAs(UnmanagedType.Interface)]
            [DispId(0)]
            get;
        }
        
        /// <summary>
        /// The function Create wraps the COM method Create.
        /// <para>Member DISPID: [1610809347]</para>
        /// </summary>
        [DispId(1610809347)]
        [return: MarshalAs(UnmanagedType.Interface)]
        braraVio.Interop.Data.FormControl Create([In()] int lIndex, [In()] braraVio.Interop.Data.OrgDataControlTypesEnum Type);
        
        /// <summary>
        /// The function get_ActiveFormControl reads the ActiveFormControl COM property.
        /// <para>Member DISPID: [1610809348]</para>
        /// </summary>
        [DispId(1610809348)]
        [return: MarshalAs(UnmanagedType.Interface)]
        braraVio.Interop.Data.FormControl get_ActiveFormControl();
        
        /// <summary>
        /// The function set_ActiveFormControl writes the ActiveFormControl COM property.
        /// <para>Member DISPID: [1610809348]</para>
        /// </summary>
        [DispId(1610809348)]
        void set_ActiveFormControl([In()] [MarshalAs(UnmanagedType.Struct)] object ppFormControl);
        
        /// <summary>
        /// The function CreateDefaultForm wraps the COM method CreateDefaultForm.
        /// <para>Member DISPID: [1610809350]</para>
        /// </summary>
        [DispId(1610809350)]
        void CreateDefaultForm();
        
        /// <summary>
        /// The property Visible wraps the Visible COM property.
        /// <para>Member DISPID: [1610809351]</para>
        /// </summary>
        [DispId(1610809351)]
        bool Visible {
            // Visible is read-only here. The getter shares the property's DispId.
            [DispId(1610809351)]
            get;
        }
        
        /// <summary>
        /// The property Parent wraps the Parent COM property.
        /// <para>Member DISPID: [1610809352]</para>
        /// </summary>
        [DispId(1610809352)]
        object Parent {
            // Marshalled as IDispatch, so callers get an untyped object and must cast or use late
            // binding to reach its members.
            [return: MarshalAs(UnmanagedType.IDispatch)]
            [DispId(1610809352)]
            get;
        }
        
        /// <summary>
        /// The function IsItem wraps the COM method IsItem.
        /// <para>Member DISPID: [1610809353]</para>
        /// </summary>
        [DispId(1610809353)]
        bool IsItem([In()] [MarshalAs(UnmanagedType.Struct)] object varItem);
        
        /// <summary>
        /// The function IndexOfItem wraps the COM method IndexOfItem.
        /// <para>Member DISPID: [1610809354]</para>
        /// </summary>
        [DispId(1610809354)]
        int IndexOfItem([In()] [MarshalAs(UnmanagedType.Struct)] object varItem);
    }
}
