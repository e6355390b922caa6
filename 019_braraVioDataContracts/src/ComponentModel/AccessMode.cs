/*
 * Shared enumerations for the data contracts: access and administration rights, application
 * scopes, comparison operators, request kinds, document state and kind, severities, credential and
 * license denial reasons, license models and property value types, plus the INotifyUserMessage
 * event contract. Flags enums combine their bits with |. Many enums add alias members that share a
 * value with another member, so a switch or ToString cannot tell such aliases apart. Several enums
 * carry COM GUIDs, JSON or type converters, or DataContract attributes, which fix how they look
 * outside this assembly.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;

using Newtonsoft.Json;

#region Using Directives

#endregion // Using Directives

// ReSharper disable once CheckNamespace
namespace braraVio.Data.Contracts.ComponentModel
{
	#region AccessMode

	/// <summary>
	/// All (0xF) covers read, update, create and delete but not CanExecute, which only AllExecute
	/// (0x1F) adds. Write is CanUpdate alone, while CanModify (0x3) also includes CanRead.
	/// </summary>
	[Flags]
	public enum AccessMode
	{
		None = 0,
		CanRead = 0x1,
		CanUpdate = 0x2,
		CanCreate = 0x4,
		CanDelete = 0x8,
		CanExecute = 0x10,

		CanModify = CanRead | CanUpdate,
		All = CanRead | CanUpdate | CanCreate | CanDelete,
		AllExecute = All | CanExecute,
		Read = CanRead, Update = CanUpdate, Create = CanCreate, Delete = CanDelete, Execute = CanExecute, Write = CanUpdate, Full = All
	}

	#endregion // AccessMode

	#region AdministrationMode

	[Flags]
	public enum AdministrationMode
	{
		None = 0,
		Database = 0x1,
		Users = 0x2
	}

	#endregion // AdministrationMode

	#region ApplicationScope

	/// <summary>
	/// No member has the value 0. Device bits sit in the low byte and network bits at 0x100 and
	/// 0x200, so Everywhere is 0x307, while System (0x1000) and Instance (0x2000) lie outside it.
	/// </summary>
	[Flags]
	public enum ApplicationScope
	{
		Desktop = 0x0001,
		Mobile = 0x0002,
		Web = 0x0004,

		// Network Space
		Intranet = 0x0100,
		Internet = 0x0200,

		AllInternal = Desktop | Mobile | Web | Intranet,
		Everywhere = Desktop | Mobile | Web | Intranet | Internet,
		Client = Desktop, Server = Web, Local = Intranet, Public = Internet, Global = Everywhere, System = 0x1000, Instance = 0x2000
	}

	#endregion ApplicationScope

	#region ComparisionType

	/// <summary>
	/// Undefined is -1, outside the 0 to 5 range of the real operators.
	/// </summary>
	public enum ComparisionType
	{
		LessThan,
		LessThanOrEqual,
		GreaterThan,
		GreaterThanOrEqual,
		Equal,
		NotEqual,
		Less = LessThan, LessEqual = LessThanOrEqual, Greater = GreaterThan, GreaterEqual = GreaterThanOrEqual, Undefined = -1
	}

	#endregion ComparisionType

	#region DataRequestType

	/// <summary>
	/// RequestTypeMask (0x7F) isolates the operation bits Read through Release and leaves IsList
	/// (0x80) and the higher groups out. MetadataTypeMask (0xF00) isolates the metadata bits.
	/// </summary>
	[JsonConverter(typeof(RequestTypeConverter))]
	[Flags]
	public enum DataRequestType
	{
		Unknown = 0,
		Read = 0x1,
		Create = 0x2,
		Update = 0x4,
		Delete = 0x8,
		Checkout = 0x10,
		Release = 0x20,

		// Additional options
		IsList = 0x80,
		RequestTypeMask = 0x7F,

		// Metadata related Types
		Metadata = 0x100,
		Workspace = 0x200,
		WorkspaceGroup = 0x400,
		MetadataTypeMask = 0xF00,

		// Function related Types
		IsIndex = 0x1000,
		IsSearch = 0x2000,
		IsPersistedVariable = 0x4000,
		/// <summary>
		/// IsCustomFunction is 0x4001 and IsCoreFunction is 0x4002, so they share their low bit
		/// with Read and Create. FunctionTypeMask works out to 0x7003.
		/// </summary>
		IsCustomFunction = IsPersistedVariable | 0x1,
		IsCoreFunction = IsPersistedVariable | 0x2,
		FunctionTypeMask = IsIndex | IsSearch | IsCustomFunction | IsCoreFunction,

		// Document related Types
		Document = 0x8000
	}

	#endregion DataRequestType

	#region DocumentStatus

	/// <summary>
	/// ComVisible with a fixed Guid, so COM clients depend on that Guid and on the numeric values
	/// below.
	/// </summary>
	[ComVisible(true)]
	[Guid("C42F13D7-6E26-4FD7-BB81-A098FDDB0CEC")]
	[Flags]
	public enum DocumentStatus
	{
		Unknown = 0,
		Persisted = 0x0001,
		Pending = 0x0002,
		Streaming = 0x0004,
		Remote = 0x0008,
		Readonly = 0x0010,
		Deleted = 0x0080,
		Locked = 0x0100,
		Inconsistent = 0x1000,
		LocalOnly = 0x2000,
		Preparing = 0x4000,
		NotFound = 0x8000,

		/// <summary>
		/// SaveMask 0x108B is Persisted | Pending | Remote | Deleted | Inconsistent (0x1 + 0x2 +
		/// 0x8 + 0x80 + 0x1000).
		/// </summary>
		SaveMask = 0x108B
	}

	#endregion DocumentStatus

	#region DocumentType

	[ComVisible(true)]
	[Guid("A98629F0-8245-4823-84C4-1687FC070C3F")]
	public enum DocumentType
	{
		Undefined = -1,
		Embedded = 0,
		Link = 1,
		Packed = 2,
		Raw = 3
	}

	#endregion DocumentType

	#region ExpressionType

	public enum ExpressionType
	{
		Text,
		CustomFunction,
		CoreFunction,
		PersistedVariable
	}

	#endregion ExpressionType

	#region ErrorSeverity

	[DataContract]
	public enum ErrorSeverity
	{
		[DataMember] Info = 0,
		[DataMember] Warning = 1,
		[DataMember] Error = 2,
		[DataMember] Fatal = 3
	}

	#endregion // ErrorSeverity

	#region InvalidCredentialReason

	/// <summary>
	/// License reasons start at LicenseDenial (100). LicenseInvalid is 0x64 | 0x0A = 110, then
	/// MaxUsers is 131, MaxUsersConcurrent 132, MissingFeature 140, Expired 160, NotFound 161 and
	/// Locked 170. Each is exactly 100 above the matching InvalidLicenseReason value.
	/// </summary>
	[ComVisible(true)]
	[Guid("0718A079-E50C-46B6-9CAB-6290EC9348BB")]
	public enum InvalidCredentialReason
	{
		Unknown = -1,
		Success = 0x00,
		Authentication = 0x01,
		UserIsUnknown = 0x02,
		UserIsLocked = 0x03,
		UserIsRetired = 0x04,
		UserMustBeAdmin = 0x05,
		UserLoggedIn = 0x0A,
		UserCanceled = 0x0F,
		TooManySessions = 0x1E,
		NoPermission = 0x28,
		Configuration = 0x50,
		LicenseDenial = 0x64,
		LicenseInvalid = LicenseDenial | 0x0A,
		LicenseMaxUsers = LicenseInvalid + 0x15,
		LicenseMaxUsersConcurrent = LicenseMaxUsers + 0x01,
		LicenseMissingFeature = LicenseInvalid + 0x1E,
		LicenseExpired = LicenseInvalid + 0x32,
		LicenseNotFound = LicenseExpired | 0x01,
		LicenseLocked = LicenseInvalid + 0x3C,
		/// <summary>
		/// Logoff and UserUnknown both equal UserIsUnknown (2), and None and Valid both equal
		/// Success (0).
		/// </summary>
		None = Success, Valid = Success, UserUnknown = UserIsUnknown, UserLocked = UserIsLocked, UserRetired = UserIsRetired, InvalidCredentials = Authentication, Cancelled = UserCanceled, NoMembershipAssignment = NoPermission, Logoff = UserIsUnknown
	}

	#endregion InvalidCredentialReason

	#region InvalidLicenseReason

	public enum InvalidLicenseReason
	{
		Success = 0,

		Invalid = 10,
		MaxUsers = 31,
		MaxUsersConcurrent = 32,
		MissingFeature = 40,
		LicenseExpired = 60,
		LicenseNotFound = 61,
		LicenseLocked = 70,
		Valid = Success, InvalidChecksum = Invalid, LicensedUserExceeded = MaxUsers, LicensedUserConcurrentExceeded = MaxUsersConcurrent, LicensedLocked = LicenseLocked
	}

	#endregion InvalidLicenseReason

	#region INotifyUserMessage

	public interface INotifyUserMessage
	{
		event EventHandler<UserMessageEventArgs> UserMessage;
	}

	#endregion // INotifyUserMessage

	#region LicenseModel

	/// <summary>
	/// The enum is not marked Flags, yet Any is Permanent | Concurrent = 3. Locked, None and
	/// Undefined are all 0.
	/// </summary>
	public enum LicenseModel
	{
		Permanent = 1,
		Concurrent,

		Locked = 0,
		None = Locked, Undefined = Locked, Named = Permanent, Active = Permanent, Passive = Concurrent, Any = Permanent | Concurrent
	}

	#endregion LicenseModel

	#region MultiTenancyOptions

	public enum MultiTenancyOptions
	{
		Default = 0,
		Alltenants = 1,
		OptIn = Alltenants,
	}

	#endregion MultiTenancyOptions

	#region PropertyType

	/// <summary>
	/// Base types are small numbers and TypeArray is the single bit 8192, so an array type is
	/// TypeArray | base. For example, MultiText = 8192 | 8 = 8200, and clearing TypeArray from it
	/// leaves String. Only the first members carry DataMember.
	/// </summary>
	[DataContract, Flags]
	[TypeConverter(typeof(PropertyTypeToSystemTypeConverter))]
	public enum PropertyType
	{
		[DataMember] Nothing = 0,
		/* Fundamental Types are backed by Database number Types as long as these don't reach 2^13 (=8192) */
		[DataMember] Long = 3,
		[DataMember] Double = 5,
		[DataMember] Decimal = 6,
		[DataMember] Date = 7,
		[DataMember] String = 8,
		[DataMember] Boolean = 11,
		[DataMember] Document = 13,
		[DataMember] TypeArray = 8192,
		None = Nothing, Null = Nothing, Integer = Long, IntegerValue = Long, Float = Double, FloatValue = Double, FixedFloatValue = Decimal, DateTime = Date, DateTimeValue = Date, Text = String, StringValue = String, AnsiString = String, Varchar = String, CharVar = String, BooleanValue = Boolean, Array = TypeArray, MultiText = TypeArray | String
	}

	#endregion PropertyType

	#region UserMessageSeverity

	/// <summary>
	/// Values run from Normal 0 to Fatal 4. Info and Information alias Normal, Trace aliases
	/// Verbose, and Stop aliases Error.
	/// </summary>
	public enum UserMessageSeverity
	{
		Normal = 0,
		Verbose,
		Warning,
		Error,
		Fatal,
		Info = Normal, Information = Normal, Trace = Verbose, Stop = Error
	}

	#endregion // UserMessageSeverity
}
