using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations.Schema;

using log4net;

using Newtonsoft.Json;

using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Licensing.Contracts;
using braraVio.Licensing.Contracts.ComponentModel;

using braraVio.Shared.Utility.Crypto;

namespace braraVio.Licensing.Shared
{
	/// <summary>
	/// This class holds all generic informations about the License.
	/// </summary>
	public class LicenseBase : BaseWithProperties, IServerLicense
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="LicenseBase"/> class.
		/// </summary>
		public LicenseBase()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="LicenseBase"/> class.
		/// </summary>
		/// <param name="name">The name.</param>
		/// <param name="licenseKey">The license key.</param>
		/// <param name="masterLicenseKey">The master license key.</param>
		public LicenseBase(string name, Guid licenseKey, Guid? masterLicenseKey)
		{
			LicenseName = name;
			LicenseKey = licenseKey;
			MasterLicenseKey = masterLicenseKey;
		}

		/// <summary>
		/// Gets the key value the checksum is computed from.
		/// </summary>
		/// <value>The key value.</value>
		private string AsKeyValue => $"{LicenseKey}-{MaxUsers}-{MaxUsersConcurrent}-{Expires:s}-{IsLocked}-{Version}-{SerialNumber}";

		/// <summary>
		/// Gets or sets the checksum.
		/// </summary>
		/// <value>The checksum.</value>
		public string Checksum
		{
			get => _checksum;

			set => SetPropertyValue(ref _checksum, value, nameof(Checksum));
		}

		/// <summary>
		/// Gets or sets the comment.
		/// </summary>
		/// <value>The comment.</value>
		public string Comment
		{
			get => _comment;

			set => SetPropertyValue(ref _comment, value, nameof(Comment));
		}

		/// <summary>
		/// Gets or sets the expires.
		/// </summary>
		/// <value>The expires.</value>
		public DateTime Expires
		{
			get => _expires;

			set => SetPropertyValue(ref _expires, value, nameof(Expires));
		}

		/// <summary>
		/// Gets the name of the group.
		/// </summary>
		/// <value>The name of the group.</value>
		[JsonIgnore]
		public override string GroupName => GetType().Name + "." + ObjectId.ToStringWithoutBraces();

		/// <summary>
		/// Validates if the license instance is deemed valid regarding the settings within the license instance. Does not check signature and is not supposed to be used for verification against tampering.
		/// </summary>
		public bool IsCurrentlyValid
		{
			get
			{
				bool valid = IsValidLicense;

				valid = valid && Expires > DateTime.UtcNow;

				return valid;
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether this instance is locked.
		/// </summary>
		/// <value><c>true</c>, if the instance is locked; otherwise, <c>false</c>.</value>
		public bool IsLocked
		{
			get => _isLocked;

			set => SetPropertyValue(ref _isLocked, value, nameof(IsLocked));
		}

		/// <summary>
		/// Gets a value indicating whether this instance is master license.
		/// </summary>
		/// <value><c>true</c> if this instance is master license; otherwise, <c>false</c>.</value>
		public bool IsMasterLicense => MasterLicenseKey == null || MasterLicenseKey == LicenseKey;

		/// <summary>
		/// A faststart IsValid - override to make it stronger since subclasses have more properties besides the name, shortname and type to inspect
		/// </summary>
		public override bool IsValid => ObjectId != Guid.Empty && !string.IsNullOrEmpty(LicenseName) && !string.IsNullOrEmpty(ShortName);

		/// <summary>
		/// Gets a value indicating whether this instance is valid license.
		/// </summary>
		public bool IsValidLicense
		{
			get
			{
				bool valid = Enigma2.Decrypt(Checksum) == AsKeyValue;
				valid = valid && !IsLocked;
				return valid;
			}
		}

		/// <summary>
		/// Gets or sets last download value.
		/// </summary>
		/// <value>The last download value.</value>
		public DateTime LastDownload
		{
			get
			{
				if (string.IsNullOrEmpty(LastDownloadValue))
				{
					return DateTime.MinValue;
				}

				try
				{
					long ticks = Convert.ToInt64(Enigma2.Decrypt(LastDownloadValue));
					DateTime d = new DateTime(ticks, DateTimeKind.Utc);
					return d;
				}
				catch (Exception e)
				{
					_logger.Warn(e, "FAILED converting the timestamp into a DateTime!");
					return DateTime.MinValue;
				}
			}

			set => LastDownloadValue = Enigma2.Encrypt(value.Ticks.ToString());
		}

		/// <summary>
		/// Gets or sets the last download value.
		/// </summary>
		/// <value>The last download value.</value>
		public string LastDownloadValue
		{
			get => _lastDownloadValue;

			set => SetPropertyValue(ref _lastDownloadValue, value, nameof(LastDownloadValue));
		}

		/// <summary>
		/// Gets or sets the name.
		/// </summary>
		/// <value>The name.</value>
		public string LicenseName
		{
			get => Name;

			set => Name = value;
		}

		/// <summary>
		/// Gets or sets the license identifier.
		/// </summary>
		/// <value>The license identifier.</value>
		public Guid LicenseKey
		{
			get => ObjectId;

			set => ObjectId = value;
		}

		/// <summary>
		/// Gets or sets the type of the license. This sets the constraints of the license and the behaviour of the mechanism that verifies them.
		/// </summary>
		/// <value>The type of the license.</value>
		public LicenseType LicenseType
		{
			get => _licenseType;

			set => SetPropertyValue(ref _licenseType, value, nameof(LicenseType));
		}

		/// <summary>
		/// Gets the one and only master license key - all of these might be the same value.
		/// </summary>
		/// <value>The parent license key.</value>
		public Guid? MasterLicenseKey
		{
			get => _masterLicenseKey;

			set => SetPropertyValue(ref _masterLicenseKey, value, nameof(MasterLicenseKey));
		}

		/// <summary>
		/// Gets or sets the maximum users allowed to acquire using this license.
		/// </summary>
		/// <value>The maximum users.</value>
		public int MaxUsers
		{
			get => _maxUsers;

			set => SetPropertyValue(ref _maxUsers, value, nameof(MaxUsers));
		}

		/// <summary>
		/// Gets or sets the maximum users allowed, concurrently, to acquire using this license.
		/// </summary>
		/// <value>The maximum users concurrent.</value>
		public int MaxUsersConcurrent
		{
			get => _maxUsersConcurrent;

			set => SetPropertyValue(ref _maxUsersConcurrent, value, nameof(MaxUsersConcurrent));
		}

		/// <summary>
		/// Gets or sets the serial number.
		/// </summary>
		/// <value>The serial number.</value>
		public string SerialNumber
		{
			get => _serialNumber;

			set => SetPropertyValue(ref _serialNumber, value, nameof(SerialNumber));
		}

		/// <summary>
		/// Gets or sets the name of the short.
		/// </summary>
		/// <value>The name of the short.</value>
		public string ShortName
		{
			get => _shortName;

			set => SetPropertyValue(ref _shortName, value, nameof(ShortName));
		}

		/// <summary>
		/// Gets or sets the version.
		/// </summary>
		/// <value>The version.</value>
		public string Version
		{
			get => _version;

			set => SetPropertyValue(ref _version, value, nameof(Version));
		}

		/// <summary>
		/// Gets the concurrent users.
		/// </summary>
		/// <value>The concurrent users.</value>
		/// <exception cref="System.NotSupportedException"></exception>
		public IEnumerable<IUser> ConcurrentUsers
		{
			get
			{
				if (!ComponentFactory.HasService<ILicensingContext>())
				{
					throw new NotSupportedException();
				}

				return ((ILicensingContextBase)ComponentFactory.GetService<ILicensingContext>()).GetUsersForLicense(ObjectId, LicenseModel.Concurrent);
			}
		}

		/// <summary>
		/// Gets the linked permanent users.
		/// </summary>
		/// <value>The linked permanent users.</value>
		/// <exception cref="System.NotSupportedException"></exception>
		public IEnumerable<IUser> PermanentUsers
		{
			get
			{
				if (!ComponentFactory.HasService<ILicensingContext>())
				{
					throw new NotSupportedException();
				}

				return ((ILicensingContextBase)ComponentFactory.GetService<ILicensingContext>()).GetUsersForLicense(ObjectId, LicenseModel.Permanent);
			}
		}

		/// <summary>
		/// Gets the sub licenses.
		/// </summary>
		/// <value>The sub licenses.</value>
		public IEnumerable<ILicense> SubLicenses { get; } = new List<ILicense>();

		/// <summary>
		/// Gets or sets the user instances.
		/// </summary>
		/// <value>The user instances.</value>
		[JsonIgnore]
		public virtual ICollection<LicenseUser> UserInstances { get; set; }

		/// <summary>
		/// Encodes the specified license.
		/// </summary>
		/// <param name="license">The license.</param>
		/// <returns>System.String.</returns>
		public static string Encode(LicenseBase license)
		{
			return Enigma2.Encrypt(license.AsKeyValue);
		}

		/// <summary>
		/// Determines whether the specified object is equal to the current object.
		/// </summary>
		/// <param name="obj">The object to compare with the current object.</param>
		/// <returns><c>true</c> if the specified object  is equal to the current object; otherwise, <c>false</c>.</returns>
		public override bool Equals(object obj)
		{
			LicenseBase o = obj as LicenseBase;

			return o is not null && o.ObjectId == ObjectId;
		}

		/// <summary>
		/// Serves as a hash function for a particular type.
		/// </summary>
		/// <returns>A hash code for the current <see cref="T:System.Object"/>.</returns>
		public override int GetHashCode()
		{
			return ObjectId.GetHashCode();
		}

		/// <summary>
		/// Loads the property group.
		/// </summary>
		/// <returns>IPropertyGroup.</returns>
		protected override IPropertyGroup LoadPropertyGroup()
		{
			IPropertyGroup ret = DataFacade?.GetPropertyGroup(ObjectId);

			ret ??= new PropertyGroup(ObjectId, GroupName, false);

			return ret;
		}

		/// <summary>
		/// To create a property string that's readable and ready to be used as an identifier extend license based on this ore derivatives of this method
		/// This is useful where implementators do not want the user to see <c>guid</c> or some other weird ID. For example in combobox'es.
		/// </summary>
		/// <returns>System.String.</returns>
		public string ToPropertyValue()
		{
			return GetType().Name + ":" + ShortName + "[" + ObjectId.ToStringWithoutBraces() + "]";
		}

		/// <summary>
		/// Turns into string.
		/// </summary>
		/// <returns>System.String.</returns>
		public override string ToString()
		{
			return $"LicenseBase: {ObjectId}|{Name}|{ShortName}|{Expires.ToShortDateString()}|{IsValidLicense}";
		}

		private static readonly ILog _logger = LoggerExtensions.Logger(typeof(LicenseBase));

		private string _checksum;

		private string _comment;

		private DateTime _expires = DateTime.MaxValue;

		private ILicensingDataFacade _dataFacade;

		private bool _isLocked;

		private string _lastDownloadValue;

		private Guid? _masterLicenseKey;

		private int _maxUsers;

		private int _maxUsersConcurrent;

		private string _serialNumber;

		private string _shortName;

		private string _version;

		#region Overrides of BaseWithProperties

		#region Implementation of IDataEntityBase

		bool IDataEntityBase.IsNew
		{
			get => IsNew;
		}

		#endregion

		#endregion

		#region Settings

		private ILicensingDataFacade DataFacade
		{
			get
			{
				_dataFacade ??= ComponentFactory.HasService<ILicensingDataFacade>() ?
				                    ComponentFactory.GetService<ILicensingDataFacade>() :
				                    ComponentFactory.HasService<ILicensingContextBase>() ?
				                    ComponentFactory.GetService<ILicensingContextBase>().LicensingDataFacade :
				                    null;

				return _dataFacade;
			}

			set => _dataFacade = value;
		}

		#endregion

		#region Implementation of ILicense

		private LicenseType _licenseType;

		#endregion
	}
}
