// Stand-in for Limilabs.Mail.Licensing (commercial library, not served): the licence helper looks
// for the licence file beside Mail.dll. There is none, and no licence is made: a file that is there
// cannot be verified by the stand-in and counts as invalid. Nothing answers Valid.
using System.IO;

namespace Limilabs.Mail.Licensing
{
    public enum LicenseStatus
    {
        Valid,
        Invalid,
        NoLicenseFile
    }

    public static class LicenseHelper
    {
        public static string GetLicensePath() =>
            Path.Combine(Path.GetDirectoryName(typeof(LicenseHelper).Assembly.Location), "MailLicense.xml");

        public static LicenseStatus GetLicenseStatus() =>
            File.Exists(GetLicensePath()) ? LicenseStatus.Invalid : LicenseStatus.NoLicenseFile;
    }
}
