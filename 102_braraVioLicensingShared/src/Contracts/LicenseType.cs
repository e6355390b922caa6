namespace braraVio.Licensing.Contracts.ComponentModel
{
	/// <summary>
	/// The kind of a licence (attribute "licenseType" of a licence descriptor; stored as int).
	/// </summary>
	public enum LicenseType
	{
		License,
		Feature,
		SiteLicense,
		UserExtension,
		Perpetual
	}
}
