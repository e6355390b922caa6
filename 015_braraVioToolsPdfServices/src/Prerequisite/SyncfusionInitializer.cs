/*
 * Registers the Syncfusion license from the resource key once; the static flag makes later calls
 * from any instance return early without registering again.
 */
using Syncfusion.Licensing;
using braraVio.Tools.Pdf.Contracts.Services.Prerequisite;
using braraVio.Tools.Pdf.Services.Properties;

namespace braraVio.Tools.Pdf.Services.Prerequisite;

/// <summary>
/// Service for initializing Syncfusion components
/// </summary>
internal class SyncfusionInitializer : ISyncfusionInitializer
{
	private static bool _done;

	void ISyncfusionInitializer.EnsureLicenseRegistered()
	{
		if (_done)
		{
			return;
		}

		SyncfusionLicenseProvider.RegisterLicense(licenseKey: Resources.SyncFusionLicenseKey);
		_done = true;
	}
}
