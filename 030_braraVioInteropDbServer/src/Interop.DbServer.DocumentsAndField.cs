/*
 * Declares two COM interfaces, a collection of documents and a single document field, that the
 * runtime binds by their GUIDs to objects of a COM database server. No member has a managed body:
 * each call goes through the COM vtable slot given by its place in the declaration, and late-bound
 * callers reach the same members through the listed DispIds. Strings cross as BSTR, object
 * parameters and results as VARIANT, and returned objects as COM interface pointers. A caller gets
 * a Documents collection, picks or creates a Document, and reads or changes that document's Field
 * values and rules.
 */
namespace braraVio.Interop.DbServer
{
    using System;
    using System.Collections;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Documents is dual, so it serves both vtable and IDispatch callers; members must stay in this
    /// order, because moving, adding or removing one shifts the vtable slot of every member after
    /// it.
    /// </summary>
    [ComImport, Guid("2DCE2B17-14AC-4E5F-ABC3-0AAC3BAD6367"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface Documents : OrgDbCollection
    {
        /// <summary>
        /// Count, GetEnumerator and Refresh repeat members of OrgDbCollection, because a ComImport
        /// interface does not place inherited members in its own vtable; removing them here would
        /// shift the remaining slots.
        /// </summary>
        [DispId(0x60020000)]
        int Count { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020000)] get; }
        /// <summary>
        /// DispId -4 is the standard new-enumerator id; the custom marshaler wraps the returned
        /// IEnumVARIANT as an IEnumerator, so foreach works directly on this collection.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(-4), TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        IEnumerator GetEnumerator();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030000)]
        void Refresh();
        /// <summary>
        /// Returns the owning Database as a COM interface pointer, giving a way from the collection
        /// back up to its database.
        /// </summary>
        [DispId(0x60040000)]
        Database Parent { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040000)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// DispId 0 makes this the default member; the key is passed as a VARIANT, so any type the
        /// server accepts as a key can be used here.
        /// </summary>
        [DispId(0)]
        Document this[[In, MarshalAs(UnmanagedType.Struct)] object varItem] { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// The server string is passed as a BSTR; the new Document comes back as an interface
        /// pointer ready for use.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040002)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Document CreateDocument([In, MarshalAs(UnmanagedType.BStr)] string bstrServer);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040003)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Document CreateDocumentFromTemplate([In, MarshalAs(UnmanagedType.BStr)] string bstrTemplateFileName);
        /// <summary>
        /// Marked restricted, so the type library hides it from scripting hosts; the data object is
        /// passed as a raw IUnknown and not as a VARIANT.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040004), TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Document _CreateDocumentFromDataObject([In, MarshalAs(UnmanagedType.IUnknown)] object punkDataObject);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040005)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Document CreateDocumentFromClipboard();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040006)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Document CreateLink([In, MarshalAs(UnmanagedType.BStr)] string bstrLinkName);
        /// <summary>
        /// Takes the destination folder as a single BSTR and returns nothing.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040007)]
        void SaveAll([In, MarshalAs(UnmanagedType.BStr)] string bstrDestFolder);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040008)]
        void UpdateDocExtension();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040009)]
        void UpdateDocText();
        /// <summary>
        /// Restricted and hidden; the object id is passed as a VARIANT, so the caller chooses its
        /// type.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6004000a), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Document Open([In, MarshalAs(UnmanagedType.Struct)] object varOid);
    }

    /// <summary>
    /// Field describes one field of a document: its name, type and length, its flags, rules stored
    /// as ParserRequest objects, lookup values, permissions and its current value.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("0A1EFF58-9555-4836-B323-FD4DC4F7D57D")]
    public interface Field
    {
        /// <summary>
        /// Restricted accessor; the id comes back as a BSTR.
        /// </summary>
        [DispId(0x60020000)]
        string _Oid { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FRestricted), DispId(0x60020000)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x60020001)]
        int ItemIndex { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020001)] get; }
        /// <summary>
        /// Gives the owning Fields collection, and Document further down gives the owning document.
        /// </summary>
        [DispId(0x60020002)]
        Fields Parent { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020002)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020003)]
        void Drop();
        /// <summary>
        /// Reading the name is public, but the setter is restricted and hidden, so scripting hosts
        /// see the name as read-only.
        /// </summary>
        [DispId(0x60020004)]
        string Name { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020004)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020004), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(0x60020005)]
        OrgDbFieldTypesEnum Type { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020005)] get; }
        [DispId(0x60020006)]
        int StringLength { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020006)] get; }
        /// <summary>
        /// Takes the new name, type and string length together in one call.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020007)]
        void Modify([In, MarshalAs(UnmanagedType.BStr)] string bstrName, [In] OrgDbFieldTypesEnum Type, [In] int lStringLength);
        [DispId(0x60020008)]
        bool NoInput { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020008)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020008)] [param: In] set; }
        [DispId(0x6002000a)]
        bool NoUpdate { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002000a)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002000a)] [param: In] set; }
        /// <summary>
        /// The getter and setter share DispId 0x6002000c and are declared as plain methods; the
        /// getter returns a PersistVar interface, while the setter takes a VARIANT.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(0x6002000c)]
        [return: MarshalAs(UnmanagedType.Interface)]
        PersistVar get_LookupValues();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(0x6002000c)]
        void set_LookupValues([In, MarshalAs(UnmanagedType.Struct)] object ppPersistVar);
        /// <summary>
        /// The getter returns the ParserRequest directly; its setter, set_DefaultValuePrq, shares
        /// this DispId but sits further down, and DefaultValuePrq1 is a second, hidden setter under
        /// its own DispId that takes the interface itself and not a VARIANT.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002000e), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        ParserRequest get_DefaultValuePrq();
        [DispId(0x6002000f)]
        ParserRequest DefaultValuePrq1 { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden), DispId(0x6002000f)] [param: In, MarshalAs(UnmanagedType.Interface)] set; }
        /// <summary>
        /// Same getter and setter layout as DefaultValuePrq: a getter here, set_SaveValuePrq below
        /// under the same DispId, and a hidden interface setter under DispId 0x60020011.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020010), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        ParserRequest get_SaveValuePrq();
        [DispId(0x60020011)]
        ParserRequest SaveValuePrq1 { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden), DispId(0x60020011)] [param: In, MarshalAs(UnmanagedType.Interface)] set; }
        /// <summary>
        /// Same layout again, with set_SaveCheckPrq below and a hidden interface setter under
        /// DispId 0x60020013.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020012), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        ParserRequest get_SaveCheckPrq();
        [DispId(0x60020013)]
        ParserRequest SaveCheckPrq1 { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden), DispId(0x60020013)] [param: In, MarshalAs(UnmanagedType.Interface)] set; }
        /// <summary>
        /// DispId 0 makes Value the default member; it is read and written as a VARIANT, so its
        /// managed type depends on the field's type.
        /// </summary>
        [DispId(0)]
        object Value { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0)] [return: MarshalAs(UnmanagedType.Struct)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0)] [param: In, MarshalAs(UnmanagedType.Struct)] set; }
        /// <summary>
        /// In C# this is an indexer named DefaultValue, so callers write field[bStrict] and must
        /// pass the flag.
        /// </summary>
        [IndexerName("DefaultValue"), DispId(0x60020016)]
        object this[[In, Optional] bool bStrict] { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020016)] [return: MarshalAs(UnmanagedType.Struct)] get; }
        /// <summary>
        /// CanRead and CanWrite are read-only flags; ReadPermission and WritePermission below hold
        /// the Permission objects for each kind of access.
        /// </summary>
        [DispId(0x60020017)]
        bool CanRead { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020017)] get; }
        [DispId(0x60020018)]
        bool CanWrite { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020018)] get; }
        /// <summary>
        /// The getter returns a Permission interface, but its setter below takes a VARIANT.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(0x60020019)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Permission get_ReadPermission();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020019), SpecialName]
        void set_ReadPermission([In, MarshalAs(UnmanagedType.Struct)] object ppPermission);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002001b), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        Permission get_WritePermission();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002001b), SpecialName]
        void set_WritePermission([In, MarshalAs(UnmanagedType.Struct)] object ppPermission);
        [DispId(0x6002001d)]
        Document Document { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002001d)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// SqlExpression and SqlName are read-only BSTR values.
        /// </summary>
        [DispId(0x6002001e)]
        string SqlExpression { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002001e)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x6002001f)]
        string SqlName { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002001f)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        /// <summary>
        /// Mode defaults to ORGDB_FIELDEVALMODE_READ, so a call with no argument asks for the value
        /// in read mode.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(0x60020020)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_SpecialValue([In] OrgDbFieldEvalModesEnum Mode = OrgDbFieldEvalModesEnum.ORGDB_FIELDEVALMODE_READ);
        /// <summary>
        /// The getter returns the ParserRequest directly; its setter, set_SaveCheckErrorMessagePrq,
        /// shares this DispId further down, and SaveCheckErrorMessagePrq1 is a hidden setter under
        /// its own DispId.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020021), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        ParserRequest get_SaveCheckErrorMessagePrq();
        [DispId(0x60020022)]
        ParserRequest SaveCheckErrorMessagePrq1 { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020022), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)] [param: In, MarshalAs(UnmanagedType.Interface)] set; }
        /// <summary>
        /// These four setters share DispIds with getters declared higher up, but their vtable slots
        /// come from where they sit here, so they must not be moved next to their getters.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(0x6002000e)]
        void set_DefaultValuePrq([In, MarshalAs(UnmanagedType.Struct)] object ppParserRequest);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(0x60020010)]
        void set_SaveValuePrq([In, MarshalAs(UnmanagedType.Struct)] object ppParserRequest);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(0x60020012)]
        void set_SaveCheckPrq([In, MarshalAs(UnmanagedType.Struct)] object ppParserRequest);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(0x60020021)]
        void set_SaveCheckErrorMessagePrq([In, MarshalAs(UnmanagedType.Struct)] object ppParserRequest);
        /// <summary>
        /// Hidden and restricted; returns the value as a Document interface and not as a VARIANT.
        /// </summary>
        [DispId(0x60020028)]
        Document ValueAsDocument { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden), DispId(0x60020028)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// Like get_SpecialValue, but returns a Document interface; Mode also defaults to read
        /// mode.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(0x60020029), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Document get_SpecialValueAsDocument([In] OrgDbFieldEvalModesEnum Mode = OrgDbFieldEvalModesEnum.ORGDB_FIELDEVALMODE_READ);
        [DispId(0x6002002a)]
        Properties Properties { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002002a)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x6002002b)]
        string Comment { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden), DispId(0x6002002b)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden), DispId(0x6002002b)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        /// <summary>
        /// SelectLookupValue picks a lookup entry by a value passed as a VARIANT, and
        /// SelectLookupIndex picks one by its integer position.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002002d)]
        void SelectLookupValue([In, MarshalAs(UnmanagedType.Struct)] object varValue);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002002e)]
        void SelectLookupIndex([In] int lIndex);
        /// <summary>
        /// Read-only, returned as a VARIANT, so callers must cast it to the type the server
        /// actually puts there.
        /// </summary>
        [DispId(0x6002002f)]
        object LookupValueList { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002002f)] [return: MarshalAs(UnmanagedType.Struct)] get; }
    }
}
