/*
 * Finds the newest Office version under HKCU\Software\Microsoft\Office that has a Word subkey, and
 * returns that subkey's name, such as "16.0". After the first success the name is cached in the
 * instance, and the repairs installer registers this class as a singleton, so later calls skip the
 * registry. A miss is not cached, so the next call scans again. Any exception is logged and gives
 * null.
 */
using Microsoft.Extensions.Logging;
using Microsoft.Win32;
using braraVio.Launcher.Contracts.Services.Office;
using braraVio.Logging.Shared.Extensions;

namespace braraVio.Launcher.Services.Office;

[SupportedOSPlatform("windows")]
internal class OfficeVersionResolver(ILogger<IOfficeVersionResolver> logger) : IOfficeVersionResolver
{
   private const string OfficeRootPath = @"Software\Microsoft\Office";
   /// <summary>
   /// Holds the first version name found. It stays null after a miss, so a later call searches the
   /// registry again.
   /// </summary>
   private string? _cachedVersion;

   public string? GetInstalledOfficeVersion()
   {
      if (_cachedVersion is not null)
      {
         return _cachedVersion;
      }

      try
      {
         using var officeRootKey = Registry.CurrentUser.OpenSubKey(OfficeRootPath, false);

         if (officeRootKey is null)
         {
            logger.LogInfo(
               @"Office-Root-Key nicht gefunden: HKCU\Software\Microsoft\Office",
               nameof(GetInstalledOfficeVersion));

            return null;
         }

         Version? bestVersion = null;
         string? bestVersionKey = null;

         foreach (var versionKeyName in officeRootKey.GetSubKeyNames())
         {
            // Skips subkey names that are not versions, such as "Common". "16.0" and "15.0" both
            // parse, and 16.0 wins because Version compares the parts numerically.
            if (!Version.TryParse(versionKeyName, out var version))
            {
               continue;
            }

            // Only versions that have a Word subkey count, so version keys without Word are passed
            // over.
            using var wordKey = officeRootKey.OpenSubKey(versionKeyName + @"\Word", false);

            if (wordKey is null)
            {
               continue;
            }

            if (bestVersion is null || version > bestVersion)
            {
               bestVersion = version;
               bestVersionKey = versionKeyName;
            }
         }

         if (bestVersionKey is not null)
         {
            logger.LogInfo(
               "Office-Version gefunden: " + bestVersionKey,
               nameof(GetInstalledOfficeVersion));

            _cachedVersion = bestVersionKey;
         }
         else
         {
            logger.LogInfo("Keine Office-Version mit Word-Subkey gefunden", nameof(GetInstalledOfficeVersion));
         }

         // Returns the newly cached name, or null when no version qualified.
         return _cachedVersion;
      }
      catch (Exception ex)
      {
         logger.LogException(
            "Fehler beim Ermitteln der Office-Version",
            ex,
            nameof(GetInstalledOfficeVersion));

         return null;
      }
   }
}
