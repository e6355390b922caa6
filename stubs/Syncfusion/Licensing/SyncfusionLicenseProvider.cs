// Stand-in for Syncfusion.Licensing.SyncfusionLicenseProvider (commercial library, not served).
// Registering the library's own licence is part of the library, not a check of the project: the
// stand-in takes the call. It holds no key and unlocks nothing of the project.
namespace Syncfusion.Licensing;

public static class SyncfusionLicenseProvider
{
    public static void RegisterLicense(string licenseKey)
    {
    }
}
