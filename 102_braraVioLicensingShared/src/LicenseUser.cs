using System;

using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Shared;
using braraVio.Licensing.Contracts;

namespace braraVio.Licensing.Shared
{
	public class LicenseUser : BaseWithModificationInfo, ILicenseUser
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="LicenseUser"/> class.
		/// </summary>
		public LicenseUser()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="LicenseUser"/> class.
		/// </summary>
		/// <param name="licenseObjectId">The license object identifier.</param>
		/// <param name="userObjectId">The user object identifier.</param>
		/// <param name="licenseModel">The license model.</param>
		public LicenseUser(Guid licenseObjectId, Guid userObjectId, LicenseModel licenseModel)
		{
			LicenseObjectId = licenseObjectId;
			LicenseModel = licenseModel;
			UserObjectId = userObjectId;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="LicenseUser"/> class.
		/// </summary>
		/// <param name="licenseObjectId">The license object identifier.</param>
		/// <param name="userObjectId">The user object identifier.</param>
		/// <param name="securityInstanceId">The user instance identifier.</param>
		/// <param name="licenseModel">The license model.</param>
		public LicenseUser(Guid licenseObjectId, Guid userObjectId, Guid securityInstanceId, LicenseModel licenseModel)
			: this(licenseObjectId, userObjectId, licenseModel)
		{
			SecurityInstanceId = securityInstanceId;
		}

		/// <summary>
		/// Gets or sets the license.
		/// </summary>
		/// <value>The license.</value>
		public ILicense License
		{
			get => LicenseInstance;

			set => LicenseInstance = Guard.ArgumentIsOfType<LicenseBase>(value);
		}

		/// <summary>
		/// Gets or sets the license instance.
		/// </summary>
		/// <value>The license instance.</value>
		public virtual LicenseBase LicenseInstance { get; set; }

		/// <summary>
		/// Gets or sets the license model.
		/// </summary>
		/// <value>The license model.</value>
		public LicenseModel LicenseModel
		{
			get => _licenseModel;

			set => SetPropertyValue(ref _licenseModel, value, nameof(LicenseModel));
		}

		/// <summary>
		/// Gets or sets the license object identifier.
		/// </summary>
		/// <value>The license object identifier.</value>
		public Guid LicenseObjectId
		{
			get => _licenseObjectId;

			set => SetPropertyValue(ref _licenseObjectId, value, nameof(LicenseObjectId));
		}

		/// <summary>
		/// Gets or sets the name.
		/// </summary>
		/// <value>The name.</value>
		public string Name
		{
			get => throw new NotSupportedException();

			set => throw new NotSupportedException();
		}

		/// <summary>
		/// Gets or sets the user instance identifier.
		/// </summary>
		/// <value>The user instance identifier.</value>
		public Guid SecurityInstanceId
		{
			get => _securityInstanceId;

			set => SetPropertyValue(ref _securityInstanceId, value, nameof(SecurityInstanceId));
		}

		/// <summary>
		/// Gets or sets the user object identifier.
		/// </summary>
		/// <value>The user object identifier.</value>
		public Guid UserObjectId
		{
			get => _userObjectId;

			set => SetPropertyValue(ref _userObjectId, value, nameof(UserObjectId));
		}

		/// <summary>
		/// Turns into string.
		/// </summary>
		/// <returns>System.String.</returns>
		public override string ToString()
		{
			return $"LicenseUser: {UserObjectId}|{LicenseObjectId}|{LicenseModel}";
		}

		private Guid _licenseObjectId;

		private Guid _securityInstanceId;

		private LicenseModel _licenseModel;

		private Guid _userObjectId = Guid.Empty;
	}
}
