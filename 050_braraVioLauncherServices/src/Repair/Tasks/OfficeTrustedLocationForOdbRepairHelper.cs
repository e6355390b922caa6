/*
 * Adds the folder of an .odb startup file as a trusted location for one Office application under
 * HKCU\Software\Microsoft\Office\<version>\<app>\Security\Trusted Locations. Execute checks, in
 * this order, that a startup path exists, ends in .odb, has a folder and that an Office version is
 * known, and it returns Skipped at the first check that fails. For a UNC folder it also sets
 * AllowNetworkLocations on that key. If an existing entry already holds the same path, it returns
 * AlreadyOk; otherwise it creates the next free LocationN entry and returns Repaired.
 */
using System.Globalization;
using Microsoft.Extensions.Logging;
using Microsoft.Win32;
using braraVio.Launcher.Contracts.Services.Repair;
using braraVio.Logging.Shared.Extensions;

namespace braraVio.Launcher.Services.Repair.Tasks;

[SupportedOSPlatform("windows")]
internal static class OfficeTrustedLocationForOdbRepairHelper
{
   /// <summary>
   /// Führt die Reparatur für eine Office-ODB-Trusted-Location aus.
   /// </summary>
   public static RegistryRepairResult Execute(
      string? startupFilePath,
      string? officeVersion,
      string appName,
      string taskName,
      string description,
      ILogger logger)
   {
      try
      {
         if (string.IsNullOrWhiteSpace(startupFilePath))
         {
            return Skipped(taskName, logger, "Kein Startdateipfad vorhanden");
         }

         // Compares the extension case-insensitively, so "Daten.ODB" qualifies, while a path with
         // no extension is skipped.
         if (!string.Equals(Path.GetExtension(startupFilePath), ".odb", StringComparison.OrdinalIgnoreCase))
         {
            return Skipped(taskName, logger, "Startdatei ist keine ODB");
         }

         // A bare file name such as "x.odb" gives an empty folder and is skipped here.
         var folderPath = Path.GetDirectoryName(startupFilePath);
         if (string.IsNullOrWhiteSpace(folderPath))
         {
            return Skipped(taskName, logger, "ODB-Ordner konnte nicht ermittelt werden");
         }

         if (string.IsNullOrWhiteSpace(officeVersion))
         {
            return Skipped(taskName, logger, "Keine MS Office-Installation gefunden");
         }

         var trustedLocationsPath =
            $@"Software\Microsoft\Office\{officeVersion}\{appName}\Security\Trusted Locations";

         // Creates the Trusted Locations key and any missing parent keys for this version and
         // application, so the first entry can also be added on a profile that has none.
         using var trustedLocationsKey = Registry.CurrentUser.CreateSubKey(trustedLocationsPath, true);
         if (trustedLocationsKey is null)
         {
            return Failed(taskName, logger,
               @"Registry-Schlüssel konnte nicht geöffnet/erstellt werden: HKCU\" + trustedLocationsPath);
         }

         // Only folders starting with two backslashes count as network paths. Mapped drive letters
         // such as "Z:\" are treated as local.
         if (IsNetworkPath(folderPath))
         {
            // Opens a second handle to the same Trusted Locations path, so AllowNetworkLocations
            // is written on that key itself, next to the LocationN subkeys.
            using var securityKey = Registry.CurrentUser.CreateSubKey(trustedLocationsPath, true);
            if (securityKey is null)
            {
               return Failed(taskName, logger,
                  @"Registry-Schlüssel konnte nicht geöffnet/erstellt werden: HKCU\" + trustedLocationsPath);
            }

            securityKey.SetValue("AllowNetworkLocations", 1, RegistryValueKind.DWord);

            logger.LogInfo(
               $@"AllowNetworkLocations für {appName} aktiviert: HKCU\{trustedLocationsPath} = 1",
               nameof(Execute));
         }

         // Both sides get a trailing backslash before they are compared, and the comparison
         // ignores case, so "\\srv\db" and "\\SRV\db\" count as the same folder.
         var normalizedTarget = NormalizePath(folderPath);

         foreach (var locationKeyName in trustedLocationsKey.GetSubKeyNames())
         {
            using var locationKey = trustedLocationsKey.OpenSubKey(locationKeyName, false);
            // Subkeys without a string Path value, or with a blank one, are passed over and never
            // count as matches.
            if (locationKey?.GetValue("Path") is not string existingPath || string.IsNullOrWhiteSpace(existingPath))
            {
               continue;
            }

            if (!string.Equals(
                  NormalizePath(existingPath),
                  normalizedTarget,
                  StringComparison.OrdinalIgnoreCase))
            {
               continue;
            }

            logger.LogInfo($"Trusted Location bereits vorhanden ({appName}): {existingPath}", nameof(Execute));

            // Returns at the first match, so any duplicates already present stay untouched and no
            // new entry is added.
            return new RegistryRepairResult
            {
               Name = taskName,
               Status = RegistryRepairStatus.AlreadyOk,
               Message = "Trusted Location bereits vorhanden (" + folderPath + ")"
            };
         }

         // The new entry's name comes from the highest existing LocationN plus one, so existing
         // entries are never overwritten.
         var newLocationName = GetNextLocationKeyName(trustedLocationsKey);

         using var newLocationKey = trustedLocationsKey.CreateSubKey(newLocationName, true);
         if (newLocationKey is null)
         {
            return Failed(taskName, logger, "Neuer Trusted-Location-Schlüssel konnte nicht erstellt werden: " + newLocationName);
         }

         // The path is stored with a trailing backslash, so "D:\Daten" becomes "D:\Daten\", the
         // same form NormalizePath compares against.
         newLocationKey.SetValue("Path", EnsureTrailingBackslash(folderPath), RegistryValueKind.String);
         // A value of 1 extends the entry to the folders below the database folder.
         newLocationKey.SetValue("AllowSubfolders", 1, RegistryValueKind.DWord);
         newLocationKey.SetValue("Description", description, RegistryValueKind.String);
         // Stores the local time in the fixed pattern dd.MM.yyyy HH:mm. The invariant culture
         // keeps the time separator a colon on every system.
         newLocationKey.SetValue("Date", DateTime.Now.ToString("dd.MM.yyyy HH:mm", CultureInfo.InvariantCulture), RegistryValueKind.String);

         logger.LogInfo(
            $@"Trusted Location hinzugefügt ({appName}): HKCU\{trustedLocationsPath}\{newLocationName} => {folderPath}",
            nameof(Execute));

         return new RegistryRepairResult
         {
            Name = taskName,
            Status = RegistryRepairStatus.Repaired,
            Message = "Trusted Location hinzugefügt (" + folderPath + ")"
         };
      }
      catch (Exception ex)
      {
         // Any exception is logged and reported as Failed together with its message. Keys written
         // before the error stay in place.
         logger.LogException("Fehler beim Anlegen der ODB Trusted Location (" + appName + ")", ex, nameof(Execute));
         return new RegistryRepairResult
         {
            Name = taskName,
            Status = RegistryRepairStatus.Failed,
            Message = "Fehler beim Anlegen der ODB Trusted Location",
            ExceptionMessage = ex.Message
         };
      }
   }

   /// <summary>
   /// Logs the reason under the task name and returns Skipped with the same message. Every skip
   /// happens before any registry write.
   /// </summary>
   private static RegistryRepairResult Skipped(string taskName, ILogger logger, string message)
   {
      logger.LogInfo(taskName + ": " + message, nameof(Skipped));

      return new RegistryRepairResult
      {
         Name = taskName,
         Status = RegistryRepairStatus.Skipped,
         Message = message
      };
   }

   /// <summary>
   /// Works like Skipped but returns the status Failed, and is used when a registry key cannot be
   /// opened or created. It logs at info level, with no exception attached.
   /// </summary>
   private static RegistryRepairResult Failed(string taskName, ILogger logger, string message)
   {
      logger.LogInfo(taskName + ": " + message, nameof(Failed));

      return new RegistryRepairResult
      {
         Name = taskName,
         Status = RegistryRepairStatus.Failed,
         Message = message
      };
   }

   /// <summary>
   /// Produces the form used to detect duplicates. Case is handled by the caller's
   /// OrdinalIgnoreCase comparison.
   /// </summary>
   private static string NormalizePath(string path) =>
      EnsureTrailingBackslash(path).Trim();

   private static string EnsureTrailingBackslash(string path) =>
      path.EndsWith(@"\", StringComparison.Ordinal) ? path : path + @"\";

   /// <summary>
   /// A null or blank path is never treated as a network path.
   /// </summary>
   private static bool IsNetworkPath(string? path)
   {
      if (string.IsNullOrWhiteSpace(path))
      {
         return false;
      }

      return path.StartsWith(@"\\", StringComparison.Ordinal);
   }

   /// <summary>
   /// Finds the highest number N among subkeys named LocationN, ignoring case, and returns Location
   /// followed by N+1. For example, Location0, Location2 and Location10 give "Location11". Names
   /// such as "LocationA" or a bare "Location" are ignored, and with no numbered entry the result
   /// is "Location0".
   /// </summary>
   private static string GetNextLocationKeyName(RegistryKey trustedLocationsKey)
   {
      var maxLocationNumber = -1;

      foreach (var subKeyName in trustedLocationsKey.GetSubKeyNames())
      {
         if (!subKeyName.StartsWith("Location", StringComparison.OrdinalIgnoreCase))
         {
            continue;
         }

         if (!int.TryParse(subKeyName["Location".Length..], out var number))
         {
            continue;
         }

         if (number > maxLocationNumber)
         {
            maxLocationNumber = number;
         }
      }

      return $"Location{maxLocationNumber + 1}";
   }
}
