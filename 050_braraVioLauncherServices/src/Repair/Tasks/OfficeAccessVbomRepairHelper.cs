/*
 * Ensures that the AccessVBOM value under HKCU\Software\Microsoft\Office\<version>\<app>\Security
 * is 1 for one Office application, and reports the outcome as a RegistryRepairResult. Without a
 * version it returns Skipped. Otherwise it creates the Security key if it is missing. It returns
 * AlreadyCorrect when the value already reads as 1; in every other case it writes DWORD 1 and
 * returns Repaired. Any exception becomes a Failed result that carries the exception message.
 */
using Microsoft.Extensions.Logging;
using Microsoft.Win32;
using braraVio.Launcher.Contracts.Services.Repair;
using braraVio.Logging.Shared.Extensions;

namespace braraVio.Launcher.Services.Repair.Tasks;

[SupportedOSPlatform("windows")]
internal static class OfficeAccessVbomRepairHelper
{
   private const string ValueName = "AccessVBOM";

   /// <summary>
   /// Führt die Reparatur für AccessVBOM aus.
   /// </summary>
   public static RegistryRepairResult Execute(
      string? officeVersion,
      string appName,
      string taskName,
      ILogger logger)
   {
      try
      {
         // A null or blank version means the resolver found no Office with Word, so nothing is
         // written.
         if (string.IsNullOrWhiteSpace(officeVersion))
         {
            logger.LogInfo(
               "Keine Office-Version gefunden - AccessVBOM-Reparatur übersprungen",
               nameof(Execute));

            return new RegistryRepairResult
            {
               Name = taskName,
               Status = RegistryRepairStatus.Skipped,
               Message = "Keine MS Office-Installation gefunden"
            };
         }

         var securityPath = $@"Software\Microsoft\Office\{officeVersion}\{appName}\Security";

         logger.LogInfo($@"Prüfe Registry-Schlüssel: HKCU\{securityPath}", nameof(Execute));

         // CreateSubKey opens the key for writing and creates any missing parts of the path, so a
         // profile without a Security key still gets the value.
         using var securityKey = Registry.CurrentUser.CreateSubKey(securityPath, true);

         if (securityKey is null)
         {
            logger.LogInfo($@"Konnte Registry-Schlüssel nicht öffnen/erstellen: HKCU\{securityPath}", nameof(Execute));

            return new RegistryRepairResult
            {
               Name = taskName,
               Status = RegistryRepairStatus.Failed,
               Message = "Registry-Schlüssel konnte nicht geöffnet/erstellt werden"
            };
         }

         // Reads the value whatever kind it is stored as. A DWORD is used as is, a numeric string
         // is parsed, and a missing value, a non-numeric string or any other kind counts as 0. For
         // example, the string "1" yields 1 and is accepted without being rewritten as a DWORD.
         var currentAccessVbom = securityKey.GetValue(ValueName) switch
         {
            int dwordValue => dwordValue,
            string stringValue when int.TryParse(stringValue, out var parsedValue) => parsedValue,
            _ => 0
         };

         if (currentAccessVbom == 1)
         {
            logger.LogInfo(
               $"{ValueName} ist bereits korrekt gesetzt ({appName}, Office {officeVersion}, Wert=1)",
               nameof(Execute));

            return new RegistryRepairResult
            {
               Name = taskName,
               Status = RegistryRepairStatus.AlreadyCorrect,
               Message = $"{ValueName} bereits auf 1 gesetzt ({appName}, Office {officeVersion})"
            };
         }

         // Replaces any previous value, whatever its kind, with DWORD 1.
         securityKey.SetValue(ValueName, 1, RegistryValueKind.DWord);

         logger.LogInfo(
            $"{ValueName} erfolgreich repariert ({appName}, Office {officeVersion}, alter Wert={currentAccessVbom}, neuer Wert=1)",
            nameof(Execute));

         return new RegistryRepairResult
         {
            Name = taskName,
            Status = RegistryRepairStatus.Repaired,
            Message = $"{ValueName} auf 1 gesetzt ({appName}, Office {officeVersion}, vorheriger Wert: {currentAccessVbom})"
         };
      }
      catch (Exception ex)
      {
         // Registry errors such as denied access end here. The exception message is kept in the
         // result as well as in the log.
         logger.LogException($"Fehler bei der {ValueName}-Reparatur ({appName})", ex, nameof(Execute));

         return new RegistryRepairResult
         {
            Name = taskName,
            Status = RegistryRepairStatus.Failed,
            Message = $"Fehler beim Setzen von {ValueName}",
            ExceptionMessage = ex.Message
         };
      }
   }
}
