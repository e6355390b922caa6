using System;
using braraVio.Licensing.Shared;
using Xunit;

namespace braraVio.Licensing.Tests
{
	/// <summary>
	/// The licence checks of LicenseBase. Each licence here is refused; none is made to pass.
	/// </summary>
	public class LicenseBaseTests
	{
		private static LicenseBase NewLicense() => new LicenseBase("Test", Guid.NewGuid(), null)
		{
			ShortName = "TEST",
			MaxUsers = 5,
			MaxUsersConcurrent = 2,
			Version = "1.0",
			SerialNumber = "00000001",
			Expires = DateTime.UtcNow.AddDays(-1)
		};

		[Fact]
		public void ExpiredLicenseIsNotCurrentlyValid()
		{
			LicenseBase license = NewLicense();
			license.Checksum = LicenseBase.Encode(license);

			Assert.False(license.IsCurrentlyValid);
		}

		[Fact]
		public void LockedLicenseIsRefused()
		{
			LicenseBase license = NewLicense();
			license.IsLocked = true;
			license.Checksum = LicenseBase.Encode(license);

			Assert.False(license.IsValidLicense);
			Assert.False(license.IsCurrentlyValid);
		}

		[Fact]
		public void WrongChecksumIsRefused()
		{
			LicenseBase license = NewLicense();
			LicenseBase other = NewLicense();
			other.IsLocked = true;

			// another licence's checksum, one that is no cipher text, and none at all
			foreach (string checksum in new[] { LicenseBase.Encode(other), "not-a-checksum", null })
			{
				license.Checksum = checksum;
				Assert.False(license.IsValidLicense);
			}
		}
	}
}
