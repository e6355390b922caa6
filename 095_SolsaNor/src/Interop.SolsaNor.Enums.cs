#pragma warning disable 1591

namespace SolsaNor
{
    
    
    /// <summary>
    /// The Guid attribute sets the identifier under which COM clients see this enum. Changing it
    /// breaks clients built against the old identifier. This applies to every enum in this file.
    /// </summary>
    [global::System.Runtime.InteropServices.GuidAttribute("6DB05860-FD2D-40CE-8AA7-5B8EF09E7CBA")]
    public enum eTAPILineCallPartyID
    {
        
        /// <summary>
        /// Values start at 1, not 0, so the default value of this enum matches no member and means
        /// that no flag is set.
        /// </summary>
        LINECALLPARTYID_BLOCKED = 1,
        
        LINECALLPARTYID_OUTOFAREA = 2,
        
        LINECALLPARTYID_NAME = 4,
        
        LINECALLPARTYID_ADDRESS = 8,
        
        LINECALLPARTYID_PARTIAL = 16,
        
        LINECALLPARTYID_UNKNOWN = 32,
        
        LINECALLPARTYID_UNAVAIL = 64,
        
        /// <summary>
        /// 127 is 1+2+4+8+16+32+64, the OR of the seven flags above, so (value &amp;
        /// LINECALLPARTYID_ALL) == value holds for any combination of them.
        /// </summary>
        LINECALLPARTYID_ALL = 127,
    }

    
    /// <summary>
    /// NONE is a bit (1) here, not zero, so "no privilege" is tested like any other flag. A zero
    /// value matches no member.
    /// </summary>
    [global::System.Runtime.InteropServices.GuidAttribute("B23D3203-DF1D-4751-8D72-103DE02B5FFB")]
    public enum eTAPILineCallPrivilege
    {
        
        LINECALLPRIVILEGE_NONE = 1,
        
        LINECALLPRIVILEGE_MONITOR = 2,
        
        LINECALLPRIVILEGE_OWNER = 4,
        
        /// <summary>
        /// 7 is NONE | MONITOR | OWNER (1+2+4).
        /// </summary>
        LINECALLPRIVILEGE_ALL = 7,
        // The spellings that 101 braraVio.Phone uses for these values.
        TAPILINECALLPRIVILEGE_MONITOR = LINECALLPRIVILEGE_MONITOR,
        /// <summary>
        /// Aliases share a number with the original member, so converting 4 back to a name may give
        /// either LINECALLPRIVILEGE_OWNER or this spelling. Parsing either name gives the same
        /// value.
        /// </summary>
        TAPILINECALLPRIVILEGE_OWNER = LINECALLPRIVILEGE_OWNER,
    }

    
    /// <summary>
    /// Sixteen single-bit reasons from 1 up to 32768, so a set of reasons fits in the low 16 bits
    /// of the int.
    /// </summary>
    [global::System.Runtime.InteropServices.GuidAttribute("CB07425A-9280-4318-8E71-3B350DCEDC96")]
    public enum eTAPILineCallReason
    {
        
        LINECALLREASON_DIRECT = 1,
        
        LINECALLREASON_FWDBUSY = 2,
        
        LINECALLREASON_FWDNOANSWER = 4,
        
        LINECALLREASON_FWDUNCOND = 8,
        
        LINECALLREASON_PICKUP = 16,
        
        LINECALLREASON_UNPARK = 32,
        
        LINECALLREASON_REDIRECT = 64,
        
        LINECALLREASON_CALLCOMPLETION = 128,
        
        LINECALLREASON_TRANSFER = 256,
        
        LINECALLREASON_REMINDER = 512,
        
        LINECALLREASON_UNKNOWN = 1024,
        
        LINECALLREASON_UNAVAIL = 2048,
        
        LINECALLREASON_INTRUDE = 4096,
        
        LINECALLREASON_PARKED = 8192,
        
        LINECALLREASON_CAMPEDON = 16384,
        
        LINECALLREASON_ROUTEREQUEST = 32768,
        
        /// <summary>
        /// 65535 is 0xFFFF, all sixteen reason bits set.
        /// </summary>
        LINECALLREASON_ALL = 65535,
    }

    
    /// <summary>
    /// Each call state is its own bit, so a mask of several states can be tested against a reported
    /// state with &amp;. LINECALLSTATE_ALL sets all sixteen bits from IDLE through UNKNOWN.
    /// </summary>
    [global::System.Runtime.InteropServices.GuidAttribute("81A9B50C-4B3A-46BC-88F5-B863881CCECA")]
    public enum eTAPILineCallStates
    {

        /// LINECALLSTATE_IDLE -> 0x00000001
        LINECALLSTATE_IDLE = 1,

        /// LINECALLSTATE_OFFERING -> 0x00000002
        LINECALLSTATE_OFFERING = 2,

        /// LINECALLSTATE_ACCEPTED -> 0x00000004
        LINECALLSTATE_ACCEPTED = 4,

        /// LINECALLSTATE_DIALTONE -> 0x00000008
        LINECALLSTATE_DIALTONE = 8,

        /// LINECALLSTATE_DIALING -> 0x00000010
        LINECALLSTATE_DIALING = 16,

        /// LINECALLSTATE_RINGBACK -> 0x00000020
        LINECALLSTATE_RINGBACK = 32,

        /// LINECALLSTATE_BUSY -> 0x00000040
        LINECALLSTATE_BUSY = 64,

        /// LINECALLSTATE_SPECIALINFO -> 0x00000080
        LINECALLSTATE_SPECIALINFO = 128,

        /// LINECALLSTATE_CONNECTED -> 0x00000100
        LINECALLSTATE_CONNECTED = 256,

        /// LINECALLSTATE_PROCEEDING -> 0x00000200
        LINECALLSTATE_PROCEEDING = 512,

        /// LINECALLSTATE_ONHOLD -> 0x00000400
        LINECALLSTATE_ONHOLD = 1024,

        /// LINECALLSTATE_CONFERENCED -> 0x00000800
        LINECALLSTATE_CONFERENCED = 2048,

        /// LINECALLSTATE_ONHOLDPENDCONF -> 0x00001000
        LINECALLSTATE_ONHOLDPENDCONF = 4096,

        /// LINECALLSTATE_ONHOLDPENDTRANSFER -> 0x00002000
        LINECALLSTATE_ONHOLDPENDTRANSFER = 8192,

        /// LINECALLSTATE_DISCONNECTED -> 0x00004000
        LINECALLSTATE_DISCONNECTED = 16384,

        /// LINECALLSTATE_UNKNOWN -> 0x00008000
        LINECALLSTATE_UNKNOWN = 32768,

        /// LINECALLSTATE_ALL -> 0x0000FFFF
        LINECALLSTATE_ALL = 65535,
        // The spellings that 101 braraVio.Phone uses for these values.
        TAPILINECALLSTATE_DIALTONE = LINECALLSTATE_DIALTONE,
        /// <summary>
        /// Value 256 now carries three names: LINECALLSTATE_CONNECTED, TAPILINECALLSTATE_CONNECTED
        /// and tplcsConnected. Comparisons are unaffected, but a name produced from the number may
        /// be any of them.
        /// </summary>
        TAPILINECALLSTATE_CONNECTED = LINECALLSTATE_CONNECTED,
        tplcsOffering = LINECALLSTATE_OFFERING,
        tplcsAccepted = LINECALLSTATE_ACCEPTED,
        /// <summary>
        /// tplcsDialTone is the third name for 8, alongside LINECALLSTATE_DIALTONE and
        /// TAPILINECALLSTATE_DIALTONE.
        /// </summary>
        tplcsDialTone = LINECALLSTATE_DIALTONE,
        /// <summary>
        /// The alias is spelled Dialling with two l's, while the base name is DIALING. Both equal
        /// 16.
        /// </summary>
        tplcsDialling = LINECALLSTATE_DIALING,
        tplcsRingBack = LINECALLSTATE_RINGBACK,
        tplcsBusy = LINECALLSTATE_BUSY,
        tplcsConnected = LINECALLSTATE_CONNECTED,
        tplcsProceeding = LINECALLSTATE_PROCEEDING,
        tplcsOnHold = LINECALLSTATE_ONHOLD,
        tplcsConferenced = LINECALLSTATE_CONFERENCED,
        tplcsOnHoldPendConf = LINECALLSTATE_ONHOLDPENDCONF,
        tplcsOnHoldPendTransfer = LINECALLSTATE_ONHOLDPENDTRANSFER,
        tplcsDisconnected = LINECALLSTATE_DISCONNECTED,
    }

    
    /// <summary>
    /// Five connected-mode bits. ALL is 1+2+4+8+16 = 31.
    /// </summary>
    [global::System.Runtime.InteropServices.GuidAttribute("D9A8FCDC-8F80-4E6E-AEC1-584A8954CF83")]
    public enum eTAPILineConnectedMode
    {
        
        LINECONNECTEDMODE_ACTIVE = 1,
        
        LINECONNECTEDMODE_INACTIVE = 2,
        
        LINECONNECTEDMODE_ACTIVEHELD = 4,
        
        LINECONNECTEDMODE_INACTIVEHELD = 8,
        
        LINECONNECTEDMODE_CONFIRMED = 16,
        
        LINECONNECTEDMODE_ALL = 31,
    }

    
    /// <summary>
    /// Nine capability bits from 1 to 256. ALL is 511, which is 2^9 - 1.
    /// </summary>
    [global::System.Runtime.InteropServices.GuidAttribute("28E173EB-C7E9-45EF-B6D1-D48E51CEF37C")]
    public enum eTAPILineDevCapFlags
    {
        
        LINEDEVCAPFLAGS_CROSSADDRCONF = 1,
        
        LINEDEVCAPFLAGS_HIGHLEVCOMP = 2,
        
        LINEDEVCAPFLAGS_LOWLEVCOMP = 4,
        
        LINEDEVCAPFLAGS_MEDIACONTROL = 8,
        
        LINEDEVCAPFLAGS_MULTIPLEADDR = 16,
        
        LINEDEVCAPFLAGS_CLOSEDROP = 32,
        
        LINEDEVCAPFLAGS_DIALBILLING = 64,
        
        LINEDEVCAPFLAGS_DIALQUIET = 128,
        
        LINEDEVCAPFLAGS_DIALDIALTONE = 256,
        
        LINEDEVCAPFLAGS_ALL = 511,
    }

    
    /// <summary>
    /// Twenty-five state bits run from 1 (2^0) to 16777216 (2^24), so ALL is 2^25 - 1 = 33554431.
    /// The largest bit still fits well inside a signed int.
    /// </summary>
    [global::System.Runtime.InteropServices.GuidAttribute("357E3B5C-F300-47B5-80D2-8D54330C3775")]
    public enum eTAPILineDevState
    {
        
        LINEDEVSTATE_OTHER = 1,
        
        LINEDEVSTATE_RINGING = 2,
        
        LINEDEVSTATE_CONNECTED = 4,
        
        LINEDEVSTATE_DISCONNECTED = 8,
        
        LINEDEVSTATE_MSGWAITON = 16,
        
        LINEDEVSTATE_MSGWAITOFF = 32,
        
        LINEDEVSTATE_INSERVICE = 64,
        
        LINEDEVSTATE_OUTOFSERVICE = 128,
        
        LINEDEVSTATE_MAINTENANCE = 256,
        
        LINEDEVSTATE_OPEN = 512,
        
        LINEDEVSTATE_CLOSE = 1024,
        
        LINEDEVSTATE_NUMCALLS = 2048,
        
        LINEDEVSTATE_NUMCOMPLETIONS = 4096,
        
        LINEDEVSTATE_TERMINALS = 8192,
        
        LINEDEVSTATE_ROAMMODE = 16384,
        
        LINEDEVSTATE_BATTERY = 32768,
        
        LINEDEVSTATE_SIGNAL = 65536,
        
        LINEDEVSTATE_DEVSPECIFIC = 131072,
        
        LINEDEVSTATE_REINIT = 262144,
        
        LINEDEVSTATE_LOCK = 524288,
        
        LINEDEVSTATE_CAPSCHANGE = 1048576,
        
        LINEDEVSTATE_CONFIGCHANGE = 2097152,
        
        LINEDEVSTATE_TRANSLATECHANGE = 4194304,
        
        LINEDEVSTATE_COMPLCANCEL = 8388608,
        
        LINEDEVSTATE_REMOVED = 16777216,
        
        LINEDEVSTATE_ALL = 33554431,
    }

    
    /// <summary>
    /// Four status bits. ALL is 1+2+4+8 = 15.
    /// </summary>
    [global::System.Runtime.InteropServices.GuidAttribute("A0C474E4-03B5-4BB9-B3BA-592E4E3A96C6")]
    public enum eTAPILineDevStatusFlags
    {
        
        LINEDEVSTATUSFLAGS_CONNECTED = 1,
        
        LINEDEVSTATUSFLAGS_MSGWAIT = 2,
        
        LINEDEVSTATUSFLAGS_INSERVICE = 4,
        
        LINEDEVSTATUSFLAGS_LOCKED = 8,
        
        LINEDEVSTATUSFLAGS_ALL = 15,
    }

    
    /// <summary>
    /// ALL (63) includes the UNKNOWN and UNAVAIL bits as well as the four tone kinds.
    /// </summary>
    [global::System.Runtime.InteropServices.GuidAttribute("185B726A-1A77-409D-AF3E-812621758285")]
    public enum eTAPILineDialToneMode
    {

        /// LINEDIALTONEMODE_NORMAL -> 0x00000001
        LINEDIALTONEMODE_NORMAL = 1,

        /// LINEDIALTONEMODE_SPECIAL -> 0x00000002
        LINEDIALTONEMODE_SPECIAL = 2,

        /// LINEDIALTONEMODE_INTERNAL -> 0x00000004
        LINEDIALTONEMODE_INTERNAL = 4,

        /// LINEDIALTONEMODE_EXTERNAL -> 0x00000008
        LINEDIALTONEMODE_EXTERNAL = 8,

        /// LINEDIALTONEMODE_UNKNOWN -> 0x00000010
        LINEDIALTONEMODE_UNKNOWN = 16,

        /// LINEDIALTONEMODE_UNAVAIL -> 0x00000020
        LINEDIALTONEMODE_UNAVAIL = 32,

        /// LINEDIALTONEMODE_ALL -> 0x0000003F
        LINEDIALTONEMODE_ALL = 63,
    }

    
    /// <summary>
    /// DTMF and DTMFEND are separate bits, 2 and 4. The tpdmDTMF alias below equals DTMF only.
    /// </summary>
    [global::System.Runtime.InteropServices.GuidAttribute("6D2780E2-2FE4-44D2-A99E-1F5488FE2035")]
    public enum eTAPILineDigitMode
    {
        
        LINEDIGITMODE_PULSE = 1,
        
        LINEDIGITMODE_DTMF = 2,
        
        LINEDIGITMODE_DTMFEND = 4,
        
        /// <summary>
        /// 7 is PULSE | DTMF | DTMFEND.
        /// </summary>
        LINEDIGITMODE_ALL = 7,
        // The spellings that 101 braraVio.Phone uses for these values.
        tpdmDTMF = LINEDIGITMODE_DTMF,
    }
    
    /// <summary>
    /// Twenty disconnect reasons occupy bits 0 through 19, so ALL is 2^20 - 1 = 1048575.
    /// </summary>
    [global::System.Runtime.InteropServices.GuidAttribute("FEE07A21-FCDE-461E-8840-81E417C4FC1F")]
    public enum eTAPILineDisconnectMode
    {
        
        LINEDISCONNECTMODE_NORMAL = 1,
        
        LINEDISCONNECTMODE_UNKNOWN = 2,
        
        LINEDISCONNECTMODE_REJECT = 4,
        
        LINEDISCONNECTMODE_PICKUP = 8,
        
        LINEDISCONNECTMODE_FORWARDED = 16,
        
        LINEDISCONNECTMODE_BUSY = 32,
        
        LINEDISCONNECTMODE_NOANSWER = 64,
        
        LINEDISCONNECTMODE_BADADDRESS = 128,
        
        LINEDISCONNECTMODE_UNREACHABLE = 256,
        
        LINEDISCONNECTMODE_CONGESTION = 512,
        
        LINEDISCONNECTMODE_INCOMPATIBLE = 1024,
        
        LINEDISCONNECTMODE_UNAVAIL = 2048,
        
        LINEDISCONNECTMODE_NODIALTONE = 4096,
        
        LINEDISCONNECTMODE_NUMBERCHANGED = 8192,
        
        LINEDISCONNECTMODE_OUTOFORDER = 16384,
        
        LINEDISCONNECTMODE_TEMPFAILURE = 32768,
        
        LINEDISCONNECTMODE_QOSUNAVAIL = 65536,
        
        LINEDISCONNECTMODE_BLOCKED = 131072,
        
        LINEDISCONNECTMODE_DONOTDISTURB = 262144,
        
        LINEDISCONNECTMODE_CANCELLED = 524288,
        
        LINEDISCONNECTMODE_ALL = 1048575,
    }

    
    /// <summary>
    /// ALL is 511, the same number as LINEDEVCAPFLAGS_ALL. Because the two are different enum
    /// types, moving a value between them needs an explicit cast, and the compiler does not check
    /// that the bits mean the same thing.
    /// </summary>
    [global::System.Runtime.InteropServices.GuidAttribute("C4311DF2-C106-4208-BDBD-089C84815735")]
    public enum eTAPILineFeature
    {
        
        LINEFEATURE_DEVSPECIFIC = 1,
        
        LINEFEATURE_DEVSPECIFICFEAT = 2,
        
        LINEFEATURE_FORWARD = 4,
        
        LINEFEATURE_MAKECALL = 8,
        
        LINEFEATURE_SETMEDIACONTROL = 16,
        
        LINEFEATURE_SETTERMINAL = 32,
        
        LINEFEATURE_SETDEVSTATUS = 64,
        
        LINEFEATURE_FORWARDFWD = 128,
        
        LINEFEATURE_FORWARDDND = 256,
        
        LINEFEATURE_ALL = 511,
    }

    
    /// <summary>
    /// LINEFORWARDENTRY_HEADER stores this enum as its first field. The enum's int size (4 bytes)
    /// is therefore part of that structure's sequential layout, and changing the underlying type
    /// would shift every field after it.
    /// </summary>
    [global::System.Runtime.InteropServices.GuidAttribute("E90619D6-3AF6-441D-9A79-48C461103294")]
    public enum eTAPILineForwardMode
    {
        
        LINEFORWARDMODE_UNCOND = 1,
        
        LINEFORWARDMODE_UNCONDINTERNAL = 2,
        
        LINEFORWARDMODE_UNCONDEXTERNAL = 4,
        
        LINEFORWARDMODE_UNCONDSPECIFIC = 8,
        
        LINEFORWARDMODE_BUSY = 16,
        
        LINEFORWARDMODE_BUSYINTERNAL = 32,
        
        LINEFORWARDMODE_BUSYEXTERNAL = 64,
        
        LINEFORWARDMODE_BUSYSPECIFIC = 128,
        
        LINEFORWARDMODE_NOANSW = 256,
        
        LINEFORWARDMODE_NOANSWINTERNAL = 512,
        
        LINEFORWARDMODE_NOANSWEXTERNAL = 1024,
        
        LINEFORWARDMODE_NOANSWSPECIFIC = 2048,
        
        LINEFORWARDMODE_BUSYNA = 4096,
        
        LINEFORWARDMODE_BUSYNAINTERNAL = 8192,
        
        LINEFORWARDMODE_BUSYNAEXTERNAL = 16384,
        
        LINEFORWARDMODE_BUSYNASPECIFIC = 32768,
        
        LINEFORWARDMODE_UNKNOWN = 65536,
        
        LINEFORWARDMODE_UNAVAIL = 131072,
        
        /// <summary>
        /// Eighteen forwarding bits, from 1 to 131072 (2^17), give ALL = 2^18 - 1 = 262143.
        /// </summary>
        LINEFORWARDMODE_ALL = 262143,
    }
    
    /// <summary>
    /// Bit 0 (value 1) has no name in this enum; the first mode is 2. That is why ALL is 0x7FFE
    /// rather than 0x7FFF: it is the sum of 2 through 16384.
    /// </summary>
    [global::System.Runtime.InteropServices.GuidAttribute("F8BD0C85-91A8-48CE-A008-551BADC9D29B")]
    public enum eTAPILineMediaMode
    {

        /// LINEMEDIAMODE_UNKNOWN -> 0x00000002
        LINEMEDIAMODE_UNKNOWN = 2,

        /// LINEMEDIAMODE_INTERACTIVEVOICE -> 0x00000004
        LINEMEDIAMODE_INTERACTIVEVOICE = 4,

        /// LINEMEDIAMODE_AUTOMATEDVOICE -> 0x00000008
        LINEMEDIAMODE_AUTOMATEDVOICE = 8,

        /// LINEMEDIAMODE_DATAMODEM -> 0x00000010
        LINEMEDIAMODE_DATAMODEM = 16,

        /// LINEMEDIAMODE_G3FAX -> 0x00000020
        LINEMEDIAMODE_G3FAX = 32,

        /// LINEMEDIAMODE_TDD -> 0x00000040
        LINEMEDIAMODE_TDD = 64,

        /// LINEMEDIAMODE_G4FAX -> 0x00000080
        LINEMEDIAMODE_G4FAX = 128,

        /// LINEMEDIAMODE_DIGITALDATA -> 0x00000100
        LINEMEDIAMODE_DIGITALDATA = 256,

        /// LINEMEDIAMODE_TELETEX -> 0x00000200
        LINEMEDIAMODE_TELETEX = 512,

        /// LINEMEDIAMODE_VIDEOTEX -> 0x00000400
        LINEMEDIAMODE_VIDEOTEX = 1024,

        /// LINEMEDIAMODE_TELEX -> 0x00000800
        LINEMEDIAMODE_TELEX = 2048,

        /// LINEMEDIAMODE_MIXED -> 0x00001000
        LINEMEDIAMODE_MIXED = 4096,

        /// LINEMEDIAMODE_ADSI -> 0x00002000
        LINEMEDIAMODE_ADSI = 8192,

        /// LINEMEDIAMODE_VOICEVIEW -> 0x00004000
        LINEMEDIAMODE_VOICEVIEW = 16384,

        /// LINEMEDIAMODE_ALL -> 0x00007FFE
        LINEMEDIAMODE_ALL = 32766,
        // The spellings that 101 braraVio.Phone uses for these values.
        TAPIMEDIAMODE_INTERACTIVEVOICE = LINEMEDIAMODE_INTERACTIVEVOICE,
    }
    
    /// <summary>
    /// Two bits. ALL (3) is ACTIVE | INACTIVE, and ToString(3) returns the ALL name because 3 is a
    /// defined member.
    /// </summary>
    [global::System.Runtime.InteropServices.GuidAttribute("8865F461-351E-4607-8FD4-A86D8F916CCB")]
    public enum eTAPILineOfferingMode
    {
        
        LINEOFFERINGMODE_ACTIVE = 1,
        
        LINEOFFERINGMODE_INACTIVE = 2,
        
        LINEOFFERINGMODE_ALL = 3,
    }

    
    /// <summary>
    /// ALL (3) is DIRECTED | NONDIRECTED.
    /// </summary>
    [global::System.Runtime.InteropServices.GuidAttribute("2021ED47-38B4-42A4-97E8-48398F714B13")]
    public enum eTAPILineParkMode
    {
        
        LINEPARKMODE_DIRECTED = 1,
        
        LINEPARKMODE_NONDIRECTED = 2,
        
        LINEPARKMODE_ALL = 3,
    }
    
    [global::System.Runtime.InteropServices.GuidAttribute("C71FF1C2-BD22-4663-BF69-4BD07AB07692")]
    public enum eTAPILineRemoveFromConfCaps
    {
        
        /// <summary>
        /// These values form a sequence rather than separate bits. ANY is 3, which equals NONE |
        /// LAST, and ALL has that same value. Test them with ==, not with bitwise AND. Because ANY
        /// and ALL share 3, converting the number 3 back to a name may give either one.
        /// </summary>
        LINEREMOVEFROMCONF_NONE = 1,
        
        LINEREMOVEFROMCONF_LAST = 2,
        
        LINEREMOVEFROMCONF_ANY = 3,
        
        LINEREMOVEFROMCONF_ALL = 3,
    }
    
    /// <summary>
    /// This enum has no ALL member. A mask of all three modes must be built as MAKECALL | MEDIACALL
    /// | DROP, which is 7, and ToString on that value prints "7".
    /// </summary>
    [global::System.Runtime.InteropServices.GuidAttribute("98A4D7D1-DB7E-4DE4-AFD6-70A28A462795")]
    public enum eTAPILineRequestMode
    {
        
        LINEREQUESTMODE_MAKECALL = 1,
        
        LINEREQUESTMODE_MEDIACALL = 2,
        
        LINEREQUESTMODE_DROP = 4,
        // The spellings that 101 braraVio.Phone uses for these values.
        TAPI_REQUESTMODE_MAKECALL = LINEREQUESTMODE_MAKECALL,
        /// <summary>
        /// The alias is spelled DROPCALL while the base member is DROP. Both equal 4.
        /// </summary>
        TAPI_REQUESTMODE_DROPCALL = LINEREQUESTMODE_DROP,
    }
    
    /// <summary>
    /// ALL is 31, the five roam bits 1 through 16 combined.
    /// </summary>
    [global::System.Runtime.InteropServices.GuidAttribute("BD6FE07F-AC89-476A-AB65-46729B49D362")]
    public enum eTAPILineRoamMode
    {
        
        LINEROAMMODE_UNKNOWN = 1,
        
        LINEROAMMODE_UNAVAIL = 2,
        
        LINEROAMMODE_HOME = 4,
        
        LINEROAMMODE_ROAMA = 8,
        
        LINEROAMMODE_ROAMB = 16,
        
        LINEROAMMODE_ALL = 31,
    }
    
    /// <summary>
    /// This enum has no ALL member. OR-ing all five bits gives 31, which is not a named value.
    /// </summary>
    [global::System.Runtime.InteropServices.GuidAttribute("489953ED-83A3-4038-9131-DD52E14F57BF")]
    public enum eTAPILineSpecialInfo
    {
        
        LINESPECIALINFO_NOCIRCUIT = 1,
        
        LINESPECIALINFO_CUSTIRREG = 2,
        
        LINESPECIALINFO_REORDER = 4,
        
        LINESPECIALINFO_UNKNOWN = 8,
        
        LINESPECIALINFO_UNAVAIL = 16,
    }
    
    /// <summary>
    /// These are consecutive message numbers from 0 to 13, not bits, so compare them with ==. Zero
    /// is the valid member LINE_ADDRESSSTATE, which means default(eTAPILineStates) already names a
    /// real message.
    /// </summary>
    [global::System.Runtime.InteropServices.GuidAttribute("4B70F043-F820-4E55-A5E4-FE5AC4EF0E12")]
    public enum eTAPILineStates
    {

        /// LINE_ADDRESSSTATE -> 0
        LINE_ADDRESSSTATE = 0,

        /// LINE_CALLINFO -> 1
        LINE_CALLINFO = 1,

        /// LINE_CALLSTATE -> 2
        LINE_CALLSTATE = 2,

        /// LINE_CLOSE -> 3
        LINE_CLOSE = 3,

        /// LINE_DEVSPECIFIC -> 4
        LINE_DEVSPECIFIC = 4,

        /// LINE_DEVSPECIFICFEATURE -> 5
        LINE_DEVSPECIFICFEATURE = 5,

        /// LINE_GATHERDIGITS -> 6
        LINE_GATHERDIGITS = 6,

        /// LINE_GENERATE -> 7
        LINE_GENERATE = 7,

        /// LINE_LINEDEVSTATE -> 8
        LINE_LINEDEVSTATE = 8,

        /// LINE_MONITORDIGITS -> 9
        LINE_MONITORDIGITS = 9,

        /// LINE_MONITORMEDIA -> 10
        LINE_MONITORMEDIA = 10,

        /// LINE_MONITORTONE -> 11
        LINE_MONITORTONE = 11,

        /// LINE_REPLY -> 12
        LINE_REPLY = 12,

        /// LINE_REQUEST -> 13
        LINE_REQUEST = 13,
    }
    
    [global::System.Runtime.InteropServices.GuidAttribute("F297DB9F-897F-4AB8-AA0E-A4269898534E")]
    public enum eTAPILineToneMode
    {

        /// LINETONEMODE_CUSTOM -> 0x00000001
        LINETONEMODE_CUSTOM = 1,

        /// LINETONEMODE_RINGBACK -> 0x00000002
        LINETONEMODE_RINGBACK = 2,

        /// LINETONEMODE_BUSY -> 0x00000004
        LINETONEMODE_BUSY = 4,

        /// LINETONEMODE_BEEP -> 0x00000008
        LINETONEMODE_BEEP = 8,

        /// LINETONEMODE_BILLING -> 0x00000010
        LINETONEMODE_BILLING = 16,

        /// LINETONEMODE_ALL -> 0x0000001F
        LINETONEMODE_ALL = 31,
    }

    
    /// <summary>
    /// The tpt aliases below map tptBLINDTRANSFER to 1 (TRANSFER) and tptCONFERENCE to 2
    /// (CONFERENCE). ALL is both bits, 3.
    /// </summary>
    [global::System.Runtime.InteropServices.GuidAttribute("136F2C1D-8E8F-46F4-94A9-4531E5E7293B")]
    public enum eTAPILineTransferMode
    {
        
        LINETRANSFERMODE_TRANSFER = 1,
        
        LINETRANSFERMODE_CONFERENCE = 2,
        
        LINETRANSFERMODE_ALL = 3,
        // The spellings that 101 braraVio.Phone uses for these values.
        tptBLINDTRANSFER = LINETRANSFERMODE_TRANSFER,
        /// <summary>
        /// tptCONFERENCE and LINETRANSFERMODE_CONFERENCE are the same value, 2, so either name can
        /// come back when 2 is converted to a string.
        /// </summary>
        tptCONFERENCE = LINETRANSFERMODE_CONFERENCE,
    }
    
    /// <summary>
    /// Numbering starts at 14, right after eTAPILineStates ends at 13. The two enums therefore
    /// share no number, and one message code identifies either a line message or a phone message.
    /// </summary>
    [global::System.Runtime.InteropServices.GuidAttribute("B1072379-7D9B-4819-ACF2-4A515F69CA63")]
    public enum eTAPIPhoneStates
    {

        /// PHONE_BUTTON -> 14
        PHONE_BUTTON = 14,

        /// PHONE_CLOSE -> 15
        PHONE_CLOSE = 15,

        /// PHONE_DEVSPECIFIC -> 16
        PHONE_DEVSPECIFIC = 16,

        /// PHONE_REPLY -> 17
        PHONE_REPLY = 17,

        /// PHONE_STATE -> 18
        PHONE_STATE = 18,
    }

    
    [global::System.Runtime.InteropServices.GuidAttribute("DED770A7-A585-4D0F-8E35-48DDB8090EB9")]
    public enum eTAPIVersions
    {
        
        /// <summary>
        /// The value packs the interface version as major in the high 16 bits and minor in the low
        /// 16 bits: 65540 is 0x00010004 (1.4), 131072 is 0x00020000 (2.0) and 131073 is 0x00020001
        /// (2.1). A larger number therefore means a newer version, so versions can be compared with
        /// &lt; and &gt;.
        /// </summary>
        TAPI_14 = 65540,
        
        /// <summary>
        /// 131072 is 0x00020000: major 2 in the high half and minor 0 in the low half. It exceeds
        /// TAPI_14 (65540) because the major half grew, even though its minor half is smaller than
        /// 4.
        /// </summary>
        TAPI_20 = 131072,
        
        /// <summary>
        /// 131073 is exactly one above TAPI_20, because only the minor half changes, from 0 to 1.
        /// </summary>
        TAPI_21 = 131073,
    }
}
#pragma warning restore 1591
