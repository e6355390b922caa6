/*
 * Declares managed bindings for three COM classes and a set of integer enums. Each class appears
 * in three layers: an underscore dispatch interface that lists its members with fixed dispatch
 * IDs, an empty class interface whose CoClassAttribute points at the concrete class, and a
 * ComImport class whose extern methods forward every call to the registered COM server. Writing
 * new on a class interface, or on a class, asks COM to create the object from the class GUID, so
 * an unregistered server fails at creation rather than at the first call. The enums carry no
 * behaviour: the error enum groups codes by their top four bits, one enum holds plain counts, and
 * the rest are bit flags, most with an ALL mask that ORs every flag together.
 */
namespace SolsaNor {
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;
    
    
    /// <summary>
    /// Dispatch interface for clsBusyWaiting Class
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("08371A6F-B1D8-4849-8EC2-8043E832F505")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4304)))]
    [System.Reflection.DefaultMemberAttribute("TimerID")]
    public interface _clsBusyWaiting {
        
        /// <summary>
        /// MemberTag: Wait
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809345)]
        int Wait([In, Out] ref int lWaitTime);
    }

    /// <summary>
    /// Dispatch interface for clsBusyWaitingCollection Class
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("09DEF38E-C25F-473E-9894-2C39866BC6A3")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4304)))]
    public interface _clsBusyWaitingCollection : System.Collections.IEnumerable {
        
        /// <summary>
        /// MemberTag: Add
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809345)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        clsBusyWaiting Add([In, Out, MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] ref clsBusyWaiting objNewMember, [In, Out, Optional, MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string sKey);
        
        /// <summary>
        /// MemberTag: Remove
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809346)]
        void Remove([In, Out, MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object vntIndexKey);
        
        /// <summary>
        /// MemberTag: GetEnumerator
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(-4)]
        [System.Runtime.InteropServices.TypeLibFuncAttribute(((short)(64)))]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, Custom" +
            "Marshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new System.Collections.IEnumerator GetEnumerator();
    }

    /// <summary>
    /// Dispatch interface for clsMergeTSPRegs Class
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("5C5FF416-B5EF-41EA-B360-3FD1E3F5E9C8")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4304)))]
    public interface _clsMergeTSPRegs {
        
        /// <summary>
        /// MemberTag: SetBackupFile
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809344)]
        void SetBackupFile([In, MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string sBackupFileName);
        
        /// <summary>
        /// MemberTag: SetProviderName
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809345)]
        void SetProviderName([In, MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string sProv);
        
        /// <summary>
        /// MemberTag: SetTSPMergeRegKey
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809346)]
        void SetTSPMergeRegKey([In, MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string sReg);
        
        /// <summary>
        /// MemberTag: TryMergeOldTSPRegistry
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809347)]
        bool TryMergeOldTSPRegistry();
    }

    /// <summary>
    /// ClassInterface for clsBusyWaiting Class
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.CoClassAttribute(typeof(clsBusyWaitingClass))]
    [System.Runtime.InteropServices.GuidAttribute("08371A6F-B1D8-4849-8EC2-8043E832F505")]
    [System.Reflection.DefaultMemberAttribute("TimerID")]
    public interface clsBusyWaiting : _clsBusyWaiting {
    }

    /// <summary>
    /// ClassInterface for clsBusyWaitingCollection Class
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.CoClassAttribute(typeof(clsBusyWaitingCollectionClass))]
    [System.Runtime.InteropServices.GuidAttribute("09DEF38E-C25F-473E-9894-2C39866BC6A3")]
    public interface clsBusyWaitingCollection : _clsBusyWaitingCollection {
    }

    /// <summary>
    /// ClassInterface for clsMergeTSPRegs Class
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.CoClassAttribute(typeof(clsMergeTSPRegsClass))]
    [System.Runtime.InteropServices.GuidAttribute("5C5FF416-B5EF-41EA-B360-3FD1E3F5E9C8")]
    public interface clsMergeTSPRegs : _clsMergeTSPRegs {
    }
    
    /// <summary>
    /// ComImport class whose body holds no managed code; constructing it creates the COM object
    /// from this type's GUID, and the runtime sends each extern call to that object through the
    /// interfaces it implements.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(2)))]
    [System.Runtime.InteropServices.GuidAttribute("E6EE7A4B-9562-4A02-B9DF-C1DD3EA31257")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Reflection.DefaultMemberAttribute("TimerID")]
    public class clsBusyWaitingClass : _clsBusyWaiting, clsBusyWaiting {
        
        /// <summary>
        /// The int travels in and out by reference, so the server can overwrite the caller's
        /// variable as well as return a separate int. PreserveSig is not set, so a failing HRESULT
        /// is thrown as an exception, and the returned int is only the method's retval.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809345)]
        public virtual extern int Wait([In, Out] ref int lWaitTime);
    }

    /// <summary>
    /// Implements IEnumerable through the dispatch interface, so foreach over an instance goes to
    /// the extern GetEnumerator below rather than to any managed iteration.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(2)))]
    [System.Runtime.InteropServices.GuidAttribute("5A0712D5-A3EF-4F35-BB08-CE5E840B3C36")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class clsBusyWaitingCollectionClass : _clsBusyWaitingCollection, clsBusyWaitingCollection, System.Collections.IEnumerable {
        
        /// <summary>
        /// Both arguments go by reference, so the server may replace the caller's object reference
        /// or key string. The key is marshalled as a BSTR that the marshaller builds from the .NET
        /// string for the call. The returned member is marshalled as an interface pointer and
        /// wrapped as clsBusyWaiting.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809345)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        public virtual extern clsBusyWaiting Add([In, Out, MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] ref clsBusyWaiting objNewMember, [In, Out, Optional, MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string sKey);
        
        /// <summary>
        /// The object is marshalled as a VARIANT, so the boxed type of the argument, for example an
        /// int or a string, decides the variant type the server receives. Because it is passed by
        /// reference, the server can change what the caller's variable holds.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809346)]
        public virtual extern void Remove([In, Out, MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object vntIndexKey);
        
        /// <summary>
        /// Dispatch ID -4 is the standard COM enumerator slot. The custom marshaller wraps the
        /// IEnumVARIANT returned by the server as an IEnumerator, so foreach works and each element
        /// arrives as object and must be cast, for example to clsBusyWaiting.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(-4)]
        [System.Runtime.InteropServices.TypeLibFuncAttribute(((short)(64)))]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, Custom" +
            "Marshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        public virtual extern System.Collections.IEnumerator GetEnumerator();
    }

    /// <summary>
    /// ComImport class for the merge object. Three setters take strings, and one method returns the
    /// outcome. None of the setters returns a value, so only TryMergeOldTSPRegistry reports success
    /// or failure to the caller.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(2)))]
    [System.Runtime.InteropServices.GuidAttribute("22CD22EF-BAAA-47D0-96D4-59723572E555")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class clsMergeTSPRegsClass : _clsMergeTSPRegs, clsMergeTSPRegs {
        
        /// <summary>
        /// The string is marshalled as a BSTR that lives only for the call, so the server must copy
        /// it if it keeps the value. A failing HRESULT is thrown as a COMException.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809344)]
        public virtual extern void SetBackupFile([In, MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string sBackupFileName);
        
        /// <summary>
        /// Same marshalling as SetBackupFile: an input-only BSTR with nothing returned, so the
        /// caller's string is never changed.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809345)]
        public virtual extern void SetProviderName([In, MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string sProv);
        
        /// <summary>
        /// Input-only BSTR like the other setters. The dispatch ID sits between SetProviderName and
        /// TryMergeOldTSPRegistry, matching the order of the interface.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809346)]
        public virtual extern void SetTSPMergeRegKey([In, MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string sReg);
        
        /// <summary>
        /// The bool comes back from a COM interface method, where interop marshals Boolean as
        /// VARIANT_BOOL by default, so any nonzero value from the server reads as true. Failures
        /// reported through an HRESULT surface as exceptions, not as false.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809347)]
        public virtual extern bool TryMergeOldTSPRegistry();
    }
    
    /// <summary>
    /// Error codes as signed 32-bit values. Read as unsigned hex, the top four bits split the codes
    /// into groups: 8 for the LINEERR codes, 9 for PHONEERR and A for GENERALERR. Every member is
    /// negative, so a check such as code &lt; 0 holds for all of them. Casting an int that has no
    /// member here is allowed, but Enum.IsDefined returns false for it and ToString prints the
    /// number.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("1F1E0888-439F-44B4-8245-C9DB5BC1EC87")]
    public enum eTAPIErrors : int {
        /// <summary>
        /// -2147483647 is 0x80000001, and the LINEERR codes count upward from there.
        /// </summary>
        LINEERR_ALLOCATED = -2147483647,
        LINEERR_BADDEVICEID = -2147483646,
        LINEERR_BEARERMODEUNAVAIL = -2147483645,
        /// <summary>
        /// After BEARERMODEUNAVAIL (0x80000003) the next value is 0x80000005. No member takes
        /// 0x80000004, so that value converts to an unnamed enum value.
        /// </summary>
        LINEERR_CALLUNAVAIL = -2147483643,
        LINEERR_COMPLETIONOVERRUN = -2147483642,
        LINEERR_CONFERENCEFULL = -2147483641,
        LINEERR_DIALBILLING = -2147483640,
        LINEERR_DIALDIALTONE = -2147483639,
        LINEERR_DIALPROMPT = -2147483638,
        LINEERR_DIALQUIET = -2147483637,
        LINEERR_INCOMPATIBLEAPIVERSION = -2147483636,
        LINEERR_INCOMPATIBLEEXTVERSION = -2147483635,
        LINEERR_INIFILECORRUPT = -2147483634,
        LINEERR_INUSE = -2147483633,
        LINEERR_INVALADDRESS = -2147483632,
        LINEERR_INVALADDRESSID = -2147483631,
        LINEERR_INVALADDRESSMODE = -2147483630,
        LINEERR_INVALADDRESSSTATE = -2147483629,
        LINEERR_INVALAPPHANDLE = -2147483628,
        LINEERR_INVALAPPNAME = -2147483627,
        LINEERR_INVALBEARERMODE = -2147483626,
        LINEERR_INVALCALLCOMPLMODE = -2147483625,
        LINEERR_INVALCALLHANDLE = -2147483624,
        LINEERR_INVALCALLPARAMS = -2147483623,
        LINEERR_INVALCALLPRIVILEGE = -2147483622,
        LINEERR_INVALCALLSELECT = -2147483621,
        LINEERR_INVALCALLSTATE = -2147483620,
        LINEERR_INVALCALLSTATELIST = -2147483619,
        LINEERR_INVALCARD = -2147483618,
        LINEERR_INVALCOMPLETIONID = -2147483617,
        LINEERR_INVALCONFCALLHANDLE = -2147483616,
        LINEERR_INVALCONSULTCALLHANDLE = -2147483615,
        LINEERR_INVALCOUNTRYCODE = -2147483614,
        LINEERR_INVALDEVICECLASS = -2147483613,
        LINEERR_INVALDEVICEHANDLE = -2147483612,
        /// <summary>
        /// INVALDEVICEHANDLE is 0x80000024 and INVALDIGITLIST is 0x80000026. No member takes
        /// 0x80000025.
        /// </summary>
        LINEERR_INVALDIGITLIST = -2147483610,
        LINEERR_INVALDIGITMODE = -2147483609,
        LINEERR_INVALDIGITS = -2147483608,
        LINEERR_INVALEXTVERSION = -2147483607,
        LINEERR_INVALGROUPID = -2147483606,
        LINEERR_INVALLINEHANDLE = -2147483605,
        LINEERR_INVALLINESTATE = -2147483604,
        LINEERR_INVALLOCATION = -2147483603,
        LINEERR_INVALMEDIALIST = -2147483602,
        LINEERR_INVALMEDIAMODE = -2147483601,
        LINEERR_INVALMESSAGEID = -2147483600,
        /// <summary>
        /// INVALMESSAGEID is 0x80000030 and INVALPARAM is 0x80000032. No member takes 0x80000031.
        /// </summary>
        LINEERR_INVALPARAM = -2147483598,
        LINEERR_INVALPARKID = -2147483597,
        LINEERR_INVALPARKMODE = -2147483596,
        LINEERR_INVALPOINTER = -2147483595,
        LINEERR_INVALPRIVSELECT = -2147483594,
        LINEERR_INVALRATE = -2147483593,
        LINEERR_INVALREQUESTMODE = -2147483592,
        LINEERR_INVALTERMINALID = -2147483591,
        LINEERR_INVALTERMINALMODE = -2147483590,
        LINEERR_INVALTIMEOUT = -2147483589,
        LINEERR_INVALTONE = -2147483588,
        LINEERR_INVALTONELIST = -2147483587,
        LINEERR_INVALTONEMODE = -2147483586,
        LINEERR_INVALTRANSFERMODE = -2147483585,
        LINEERR_LINEMAPPERFAILED = -2147483584,
        LINEERR_NOCONFERENCE = -2147483583,
        LINEERR_NODEVICE = -2147483582,
        LINEERR_NODRIVER = -2147483581,
        LINEERR_NOMEM = -2147483580,
        LINEERR_NOREQUEST = -2147483579,
        LINEERR_NOTOWNER = -2147483578,
        LINEERR_NOTREGISTERED = -2147483577,
        LINEERR_OPERATIONFAILED = -2147483576,
        LINEERR_OPERATIONUNAVAIL = -2147483575,
        LINEERR_RATEUNAVAIL = -2147483574,
        LINEERR_RESOURCEUNAVAIL = -2147483573,
        LINEERR_REQUESTOVERRUN = -2147483572,
        LINEERR_STRUCTURETOOSMALL = -2147483571,
        LINEERR_TARGETNOTFOUND = -2147483570,
        LINEERR_TARGETSELF = -2147483569,
        LINEERR_UNINITIALIZED = -2147483568,
        LINEERR_USERUSERINFOTOOBIG = -2147483567,
        LINEERR_REINIT = -2147483566,
        LINEERR_ADDRESSBLOCKED = -2147483565,
        LINEERR_BILLINGREJECTED = -2147483564,
        LINEERR_INVALFEATURE = -2147483563,
        /// <summary>
        /// NOMULTIPLEINSTANCE, 0x80000056, is the highest LINEERR value.
        /// </summary>
        LINEERR_NOMULTIPLEINSTANCE = -2147483562,
        /// <summary>
        /// -1879048191 is 0x90000001, the first value of the PHONEERR group.
        /// </summary>
        PHONEERR_ALLOCATED = -1879048191,
        PHONEERR_BADDEVICEID = -1879048190,
        PHONEERR_INCOMPATIBLEAPIVERSION = -1879048189,
        PHONEERR_INCOMPATIBLEEXTVERSION = -1879048188,
        PHONEERR_INIFILECORRUPT = -1879048187,
        PHONEERR_INUSE = -1879048186,
        PHONEERR_INVALAPPHANDLE = -1879048185,
        PHONEERR_INVALAPPNAME = -1879048184,
        PHONEERR_INVALBUTTONLAMPID = -1879048183,
        PHONEERR_INVALBUTTONMODE = -1879048182,
        PHONEERR_INVALBUTTONSTATE = -1879048181,
        PHONEERR_INVALDATAID = -1879048180,
        PHONEERR_INVALDEVICECLASS = -1879048179,
        PHONEERR_INVALEXTVERSION = -1879048178,
        PHONEERR_INVALHOOKSWITCHDEV = -1879048177,
        PHONEERR_INVALHOOKSWITCHMODE = -1879048176,
        PHONEERR_INVALLAMPMODE = -1879048175,
        PHONEERR_INVALPARAM = -1879048174,
        PHONEERR_INVALPHONEHANDLE = -1879048173,
        PHONEERR_INVALPHONESTATE = -1879048172,
        PHONEERR_INVALPOINTER = -1879048171,
        PHONEERR_INVALPRIVILEGE = -1879048170,
        PHONEERR_INVALRINGMODE = -1879048169,
        PHONEERR_NODEVICE = -1879048168,
        PHONEERR_NODRIVER = -1879048167,
        PHONEERR_NOMEM = -1879048166,
        PHONEERR_NOTOWNER = -1879048165,
        PHONEERR_OPERATIONFAILED = -1879048164,
        PHONEERR_OPERATIONUNAVAIL = -1879048163,
        /// <summary>
        /// OPERATIONUNAVAIL is 0x9000001D and RESOURCEUNAVAIL is 0x9000001F. No member takes
        /// 0x9000001E.
        /// </summary>
        PHONEERR_RESOURCEUNAVAIL = -1879048161,
        PHONEERR_REQUESTOVERRUN = -1879048160,
        PHONEERR_STRUCTURETOOSMALL = -1879048159,
        PHONEERR_UNINITIALIZED = -1879048158,
        /// <summary>
        /// REINIT, 0x90000023, is the highest PHONEERR value.
        /// </summary>
        PHONEERR_REINIT = -1879048157,
        /// <summary>
        /// -1610612735 is 0xA0000001. The four GENERALERR codes run from 0xA0000001 to 0xA0000004
        /// with no gaps.
        /// </summary>
        GENERALERR_TIMEOUT = -1610612735,
        GENERALERR_TOOMANYENTRIES = -1610612734,
        GENERALERR_NOACTIVECALL = -1610612733,
        GENERALERR_RUNTIMEERROR = -1610612732,
    }
    
    /// <summary>
    /// These are plain numbers, not flags, so combining them with | gives no meaningful value.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("2ACBFAC3-BA74-4C3A-B859-1F1BA77F9469")]
    public enum eTAPIConstants : int {
        /// <summary>
        /// The two members are separate constants with unrelated values, 10 and 30.
        /// </summary>
        TAPIMaxLineForward = 10,
        TAPIMaxPhoneNumber = 30,
    }
    
    /// <summary>
    /// Bit flags: each member is one power of two from 1 up to 536870912 (bit 29), so the flags
    /// combine with | and are tested with (value &amp; flag) != 0.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("DF8193A7-8182-4923-ADE4-62E02C822B8F")]
    public enum eTAPILineAddrCapFlags : int {
        LINEADDRCAPFLAGS_FWDNUMRINGS = 1,
        LINEADDRCAPFLAGS_PICKUPGROUPID = 2,
        LINEADDRCAPFLAGS_SECURE = 4,
        LINEADDRCAPFLAGS_BLOCKIDDEFAULT = 8,
        LINEADDRCAPFLAGS_BLOCKIDOVERRIDE = 16,
        LINEADDRCAPFLAGS_DIALED = 32,
        LINEADDRCAPFLAGS_ORIGOFFHOOK = 64,
        LINEADDRCAPFLAGS_DESTOFFHOOK = 128,
        LINEADDRCAPFLAGS_FWDCONSULT = 256,
        LINEADDRCAPFLAGS_SETUPCONFNULL = 512,
        LINEADDRCAPFLAGS_AUTORECONNECT = 1024,
        LINEADDRCAPFLAGS_COMPLETIONID = 2048,
        LINEADDRCAPFLAGS_TRANSFERHELD = 4096,
        LINEADDRCAPFLAGS_TRANSFERMAKE = 8192,
        LINEADDRCAPFLAGS_CONFERENCEHELD = 16384,
        LINEADDRCAPFLAGS_CONFERENCEMAKE = 32768,
        LINEADDRCAPFLAGS_PARTIALDIAL = 65536,
        LINEADDRCAPFLAGS_FWDSTATUSVALID = 131072,
        LINEADDRCAPFLAGS_FWDINTEXTADDR = 262144,
        LINEADDRCAPFLAGS_FWDBUSYNAADDR = 524288,
        LINEADDRCAPFLAGS_ACCEPTTOALERT = 1048576,
        LINEADDRCAPFLAGS_CONFDROP = 2097152,
        LINEADDRCAPFLAGS_PICKUPCALLWAIT = 4194304,
        LINEADDRCAPFLAGS_PREDICTIVEDIALER = 8388608,
        LINEADDRCAPFLAGS_QUEUE = 16777216,
        LINEADDRCAPFLAGS_ROUTEPOINT = 33554432,
        LINEADDRCAPFLAGS_HOLDMAKESNEW = 67108864,
        LINEADDRCAPFLAGS_NOINTERNALCALLS = 134217728,
        LINEADDRCAPFLAGS_NOEXTERNALCALLS = 268435456,
        LINEADDRCAPFLAGS_SETCALLINGID = 536870912,
        /// <summary>
        /// The 30 single-bit flags, 1 through 2^29, add up to 2^30 - 1 = 1073741823, so ALL sets
        /// bits 0 to 29 and leaves bits 30 and 31 clear.
        /// </summary>
        LINEADDRCAPFLAGS_ALL = 1073741823,
    }
    
    /// <summary>
    /// Bit flags from 1 to 8192, fourteen in total, combined with | and tested with &amp;.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("C73EB1EE-6755-4493-8680-7F0EE0FE5963")]
    public enum eTAPILineAddrFeature : int {
        LINEADDRFEATURE_FORWARD = 1,
        LINEADDRFEATURE_MAKECALL = 2,
        LINEADDRFEATURE_PICKUP = 4,
        LINEADDRFEATURE_SETMEDIACONTROL = 8,
        LINEADDRFEATURE_SETTERMINAL = 16,
        LINEADDRFEATURE_SETUPCONF = 32,
        LINEADDRFEATURE_UNCOMPLETECALL = 64,
        LINEADDRFEATURE_UNPARK = 128,
        LINEADDRFEATURE_PICKUPHELD = 256,
        LINEADDRFEATURE_PICKUPGROUP = 512,
        LINEADDRFEATURE_PICKUPDIRECT = 1024,
        LINEADDRFEATURE_PICKUPWAITING = 2048,
        LINEADDRFEATURE_FORWARDFWD = 4096,
        LINEADDRFEATURE_FORWARDDND = 8192,
        /// <summary>
        /// 2^14 - 1 = 16383, so ALL covers all fourteen flags above and no other bits.
        /// </summary>
        LINEADDRFEATURE_ALL = 16383,
    }
    
    /// <summary>
    /// Two flags, 1 and 2.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("F9677E34-818E-4BB8-9FF0-21BA88166E17")]
    public enum eTAPILineAddressMode : int {
        LINEADDRESSMODE_ADDRESSID = 1,
        LINEADDRESSMODE_DIALABLEADDR = 2,
        /// <summary>
        /// All = 1 | 2 = 3, and it is spelled in mixed case unlike the other ALL members.
        /// </summary>
        LINEADDRESSMODE_All = 3,
    }
    
    /// <summary>
    /// Five flags from 1 to 16.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("F5E5D883-0216-4C03-8993-0C4110B3F9D8")]
    public enum eTAPILineAddressSharing : int {
        LINEADDRESSSHARING_PRIVATE = 1,
        LINEADDRESSSHARING_BRIDGEDEXCL = 2,
        LINEADDRESSSHARING_BRIDGEDNEW = 4,
        LINEADDRESSSHARING_BRIDGEDSHARED = 8,
        LINEADDRESSSHARING_MONITORED = 16,
        /// <summary>
        /// 1 + 2 + 4 + 8 + 16 = 31.
        /// </summary>
        LINEADDRESSSHARING_ALL = 31,
    }
    
    /// <summary>
    /// Nine flags from 1 to 256.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("F6F0E48C-7B76-4C57-85DC-2E4022E8443A")]
    public enum eTAPILineAddressState : int {
        LINEADDRESSSTATE_OTHER = 1,
        LINEADDRESSSTATE_DEVSPECIFIC = 2,
        LINEADDRESSSTATE_INUSEZERO = 4,
        LINEADDRESSSTATE_INUSEONE = 8,
        LINEADDRESSSTATE_INUSEMANY = 16,
        LINEADDRESSSTATE_NUMCALLS = 32,
        LINEADDRESSSTATE_FORWARD = 64,
        LINEADDRESSSTATE_TERMINALS = 128,
        LINEADDRESSSTATE_CAPSCHANGE = 256,
        /// <summary>
        /// 2^9 - 1 = 511, every flag above.
        /// </summary>
        LINEADDRESSSTATE_ALL = 511,
    }
    
    /// <summary>
    /// NONE is the flag 1 rather than zero, so a value of 0 matches no member, while NONE tested
    /// with &amp; behaves like any other bit.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("18FDBEAA-4EC2-4D1D-834B-85A732B73A01")]
    public enum eTAPILineAnswerMode : int {
        LINEANSWERMODE_NONE = 1,
        LINEANSWERMODE_DROP = 2,
        LINEANSWERMODE_HOLD = 4,
        /// <summary>
        /// 1 | 2 | 4 = 7.
        /// </summary>
        LINEANSWERMODE_ALL = 7,
    }
    
    /// <summary>
    /// Eight flags from 1 to 128, filling the low byte.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("27C3EC16-DB36-4094-A8BB-7C13FD400C9F")]
    public enum eTAPILineBearerMode : int {
        LINEBEARERMODE_VOICE = 1,
        LINEBEARERMODE_SPEECH = 2,
        LINEBEARERMODE_MULTIUSE = 4,
        LINEBEARERMODE_DATA = 8,
        LINEBEARERMODE_ALTSPEECHDATA = 16,
        LINEBEARERMODE_NONCALLSIGNALING = 32,
        LINEBEARERMODE_PASSTHROUGH = 64,
        LINEBEARERMODE_RESTRICTEDDATA = 128,
        /// <summary>
        /// 255 sets all eight low bits.
        /// </summary>
        LINEBEARERMODE_ALL = 255,
    }
    
    /// <summary>
    /// Four flags from 1 to 8.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("EF5C2A5F-1631-4F5C-9EE0-9F66C0233CE2")]
    public enum eTAPILineBusyMode : int {
        LINEBUSYMODE_STATION = 1,
        LINEBUSYMODE_TRUNK = 2,
        LINEBUSYMODE_UNKNOWN = 4,
        LINEBUSYMODE_UNAVAIL = 8,
        /// <summary>
        /// 1 + 2 + 4 + 8 = 15.
        /// </summary>
        LINEBUSYMODE_ALL = 15,
    }
    
    /// <summary>
    /// Two flags.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("2AF2D02E-9DB3-4C4D-93F6-9AE605147313")]
    public enum eTAPILineCallComplCond : int {
        LINECALLCOMPLCOND_BUSY = 1,
        LINECALLCOMPLCOND_NOANSWER = 2,
        /// <summary>
        /// 1 | 2 = 3.
        /// </summary>
        LINECALLCOMPLCOND_ALL = 3,
    }
    
    /// <summary>
    /// Four flags from 1 to 8.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("9503073E-9995-4FD2-89B1-85202D561B1A")]
    public enum eTAPILineCallComplMode : int {
        LINECALLCOMPLMODE_CAMPON = 1,
        LINECALLCOMPLMODE_CALLBACK = 2,
        LINECALLCOMPLMODE_INTRUDE = 4,
        LINECALLCOMPLMODE_MESSAGE = 8,
        /// <summary>
        /// 15 covers all four flags.
        /// </summary>
        LINECALLCOMPLMODE_ALL = 15,
    }
    
    /// <summary>
    /// Thirty-two flags, one for each bit of the int, including the sign bit.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("BB877C38-B77D-4751-B484-B69AA52B38AA")]
    public enum eTAPILineCallFeature : int {
        LINECALLFEATURE_ACCEPT = 1,
        LINECALLFEATURE_ADDTOCONF = 2,
        LINECALLFEATURE_ANSWER = 4,
        LINECALLFEATURE_BLINDTRANSFER = 8,
        LINECALLFEATURE_COMPLETECALL = 16,
        LINECALLFEATURE_COMPLETETRANSF = 32,
        LINECALLFEATURE_DIAL = 64,
        LINECALLFEATURE_DROP = 128,
        LINECALLFEATURE_GATHERDIGITS = 256,
        LINECALLFEATURE_GENERATEDIGITS = 512,
        LINECALLFEATURE_GENERATETONE = 1024,
        LINECALLFEATURE_HOLD = 2048,
        LINECALLFEATURE_MONITORDIGITS = 4096,
        LINECALLFEATURE_MONITORMEDIA = 8192,
        LINECALLFEATURE_MONITORTONES = 16384,
        LINECALLFEATURE_PARK = 32768,
        LINECALLFEATURE_PREPAREADDCONF = 65536,
        LINECALLFEATURE_REDIRECT = 131072,
        LINECALLFEATURE_REMOVEFROMCONF = 262144,
        LINECALLFEATURE_SECURECALL = 524288,
        LINECALLFEATURE_SENDUSERUSER = 1048576,
        LINECALLFEATURE_SETCALLPARAMS = 2097152,
        LINECALLFEATURE_SETMEDIACONTROL = 4194304,
        LINECALLFEATURE_SETTERMINAL = 8388608,
        LINECALLFEATURE_SETUPCONF = 16777216,
        LINECALLFEATURE_SETUPTRANSFER = 33554432,
        LINECALLFEATURE_SWAPHOLD = 67108864,
        LINECALLFEATURE_UNHOLD = 134217728,
        LINECALLFEATURE_RELEASEUSERUSERINFO = 268435456,
        LINECALLFEATURE_SETTREATMENT = 536870912,
        LINECALLFEATURE_SETQOS = 1073741824,
        /// <summary>
        /// -2147483648 is int.MinValue, bit 31. Any mask with this flag set is negative, so a check
        /// must be (value &amp; flag) != 0 and not value &gt; 0.
        /// </summary>
        LINECALLFEATURE_SETCALLDATA = -2147483648,
        /// <summary>
        /// -1 sets all 32 bits, so every combination of the flags above is a subset of ALL.
        /// </summary>
        LINECALLFEATURE_ALL = -1,
    }
    
    /// <summary>
    /// Ten flags from 1 to 512.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("E69C4342-1276-4AD3-AC31-D8E3A28EE24F")]
    public enum eTAPILineCallFeature2 : int {
        LINECALLFEATURE2_NOHOLDCONFERENCE = 1,
        LINECALLFEATURE2_ONESTEPTRANSFER = 2,
        LINECALLFEATURE2_COMPLCAMPON = 4,
        LINECALLFEATURE2_COMPLCALLBACK = 8,
        LINECALLFEATURE2_COMPLINTRUDE = 16,
        LINECALLFEATURE2_COMPLMESSAGE = 32,
        LINECALLFEATURE2_TRANSFERNORM = 64,
        LINECALLFEATURE2_TRANSFERCONF = 128,
        LINECALLFEATURE2_PARKDIRECT = 256,
        LINECALLFEATURE2_PARKNONDIRECT = 512,
        /// <summary>
        /// 2^10 - 1 = 1023.
        /// </summary>
        LINECALLFEATURE2_ALL = 1023,
    }
    
    /// <summary>
    /// Thirty-one flags from 1 to 1073741824, bits 0 to 30.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("01788100-B4F5-407B-AA1F-1C15D6EA437F")]
    public enum eTAPILineCallInfoState : int {
        LINECALLINFOSTATE_OTHER = 1,
        LINECALLINFOSTATE_DEVSPECIFIC = 2,
        LINECALLINFOSTATE_BEARERMODE = 4,
        LINECALLINFOSTATE_RATE = 8,
        LINECALLINFOSTATE_MEDIAMODE = 16,
        LINECALLINFOSTATE_APPSPECIFIC = 32,
        LINECALLINFOSTATE_CALLID = 64,
        LINECALLINFOSTATE_RELATEDCALLID = 128,
        LINECALLINFOSTATE_ORIGIN = 256,
        LINECALLINFOSTATE_REASON = 512,
        LINECALLINFOSTATE_COMPLETIONID = 1024,
        LINECALLINFOSTATE_NUMOWNERINCR = 2048,
        LINECALLINFOSTATE_NUMOWNERDECR = 4096,
        LINECALLINFOSTATE_NUMMONITORS = 8192,
        LINECALLINFOSTATE_TRUNK = 16384,
        LINECALLINFOSTATE_CALLERID = 32768,
        LINECALLINFOSTATE_CALLEDID = 65536,
        LINECALLINFOSTATE_CONNECTEDID = 131072,
        LINECALLINFOSTATE_REDIRECTIONID = 262144,
        LINECALLINFOSTATE_REDIRECTINGID = 524288,
        LINECALLINFOSTATE_DISPLAY = 1048576,
        LINECALLINFOSTATE_USERUSERINFO = 2097152,
        LINECALLINFOSTATE_HIGHLEVELCOMP = 4194304,
        LINECALLINFOSTATE_LOWLEVELCOMP = 8388608,
        LINECALLINFOSTATE_CHARGINGINFO = 16777216,
        LINECALLINFOSTATE_TERMINAL = 33554432,
        LINECALLINFOSTATE_DIALPARAMS = 67108864,
        LINECALLINFOSTATE_MONITORMODES = 134217728,
        LINECALLINFOSTATE_TREATMENT = 268435456,
        LINECALLINFOSTATE_QOS = 536870912,
        LINECALLINFOSTATE_CALLDATA = 1073741824,
        /// <summary>
        /// 2^31 - 1 = 2147483647 is int.MaxValue, so ALL covers every flag above and stays
        /// positive, because bit 31 is not used.
        /// </summary>
        LINECALLINFOSTATE_ALL = 2147483647,
    }
    
    /// <summary>
    /// Flags 1, 2, 4, 16, 32, 64 and 128. No member uses 8.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("92CBEBBD-372C-4E8D-A6B7-D63D1660501A")]
    public enum eTAPILineCallOrigin : int {
        LINECALLORIGIN_OUTBOUND = 1,
        LINECALLORIGIN_INTERNAL = 2,
        LINECALLORIGIN_EXTERNAL = 4,
        LINECALLORIGIN_UNKNOWN = 16,
        LINECALLORIGIN_UNAVAIL = 32,
        LINECALLORIGIN_CONFERENCE = 64,
        LINECALLORIGIN_INBOUND = 128,
        /// <summary>
        /// 1 + 2 + 4 + 16 + 32 + 64 + 128 = 247, so ALL leaves bit 3 (value 8) clear, and value
        /// &amp; ALL drops that bit.
        /// </summary>
        LINECALLORIGIN_ALL = 247,
        // The spellings that 101 braraVio.Phone uses for these values.
        tplcoOutbound = LINECALLORIGIN_OUTBOUND,
        /// <summary>
        /// Each alias shares its value with a LINECALLORIGIN member, so Enum.Parse accepts either
        /// name. ToString on a value that has two names may return either one, so code must not
        /// depend on which name it gets.
        /// </summary>
        tplcoInternal = LINECALLORIGIN_INTERNAL,
        tplcoExternal = LINECALLORIGIN_EXTERNAL,
        tplcoInbound = LINECALLORIGIN_INBOUND,
    }
    
    /// <summary>
    /// Eight flags from 1 to 128.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("81C9138E-8B7F-46D6-A48A-4DEDAE1A03C4")]
    public enum eTAPILineCallParamFlags : int {
        LINECALLPARAMFLAGS_SECURE = 1,
        LINECALLPARAMFLAGS_IDLE = 2,
        LINECALLPARAMFLAGS_BLOCKID = 4,
        LINECALLPARAMFLAGS_ORIGOFFHOOK = 8,
        LINECALLPARAMFLAGS_DESTOFFHOOK = 16,
        LINECALLPARAMFLAGS_NOHOLDCONFERENCE = 32,
        LINECALLPARAMFLAGS_PREDICTIVEDIAL = 64,
        LINECALLPARAMFLAGS_ONESTEPTRANSFER = 128,
        /// <summary>
        /// 255 sets all eight low bits, one for each flag above.
        /// </summary>
        LINECALLPARAMFLAGS_ALL = 255,
    }
}
