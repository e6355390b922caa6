/*
 * Checks DisableAllActiveX under the version-independent key
 * HKCU\Software\Microsoft\Office\Common\Security. It sets the value to DWORD 0 when it is missing
 * or equals 1, so it needs no Office version. Any other value, such as 0, 2 or a non-numeric
 * string, is left as it is and reported as AlreadyOk. Each run first logs the raw value, its
 * registry kind and the parsed number, and any exception yields a Failed result with the exception
 * message.
 */
using Microsoft.Extensions.Logging;
using Microsoft.Win32;
using braraVio.Launcher.Contracts.Services.Repair;
using braraVio.Logging.Shared.Extensions;

namespace braraVio.Launcher.Services.Repair.Tasks;

[SupportedOSPlatform("windows")]
internal class OfficeDisableAllActiveXRepairTask(
   ILogger<OfficeDisableAllActiveXRepairTask> logger) : IRegistryRepairTask
{
   private const string SecurityPath = @"Software\Microsoft\Office\Common\Security";
   private const string ValueName = "DisableAllActiveX";

   /// <summary>
   /// Der Anzeigename der Reparaturaufgabe.
   /// </summary>
   public string Name => "Office DisableAllActiveX Repair";

   /// <summary>
   /// Führt die Reparaturmaßnahme aus.
   /// </summary>
   /// <returns>
   /// Das Ergebnis der Reparaturmaßnahme.
   /// </returns>
   public RegistryRepairResult Execute()
   {
      try
      {
         logger.LogInfo(@"Prüfe Registry-Schlüssel: HKCU\Software\Microsoft\Office\Common\Security", nameof(Execute));

         // Creates the Common\Security path if it does not exist, so the value can be written on a
         // profile that never had the key.
         using var securityKey = Registry.CurrentUser.CreateSubKey(SecurityPath, true);

         if (securityKey is null)
         {
            logger.LogInfo(@"Konnte Registry-Schlüssel nicht öffnen/erstellen: HKCU\Software\Microsoft\Office\Common\Security", nameof(Execute));

            return new RegistryRepairResult
            {
               Name = Name,
               Status = RegistryRepairStatus.Failed,
               Message = "Registry-Schlüssel konnte nicht geöffnet/erstellt werden"
            };
         }

         var rawValue = securityKey.GetValue(ValueName);

         // The kind is read only for the log line. It sits in its own try with an empty catch so
         // that a failure to read it cannot stop the repair.
         RegistryValueKind? valueKind = null;

         try
         {
            if (rawValue is not null)
            {
               valueKind = securityKey.GetValueKind(ValueName);
            }
         }
         catch
         {
            // fehlt der Wert, ist das kein Fehler
         }

         // Turns the value into a number. A DWORD stays as it is, a numeric string is parsed, and
         // anything else becomes null, including a non-numeric string or binary data. For example,
         // the string "1" gives 1 and is repaired just like a DWORD 1.
         int? currentValue = rawValue switch
         {
            int intValue => intValue,
            string stringValue when int.TryParse(stringValue, out var parsed) => parsed,
            null => null,
            _ => null
         };

         logger.LogInfo(
            $"Prüfe {ValueName}: HKCU\\{SecurityPath} (raw='{rawValue ?? "<null>"}', kind='{valueKind?.ToString() ?? "unknown"}', parsed={currentValue?.ToString() ?? "<null>"})",
            nameof(Execute));

         // Wert nicht vorhanden => explizit setzen
         if (rawValue is null)
         {
            // Writes 0 as a DWORD. A missing value is therefore always reported as Repaired, never
            // as AlreadyOk.
            securityKey.SetValue(ValueName, 0, RegistryValueKind.DWord);

            logger.LogInfo($"{ValueName} wurde gesetzt (vorher: nicht vorhanden, neu: 0)", nameof(Execute));

            return new RegistryRepairResult
            {
               Name = Name,
               Status = RegistryRepairStatus.Repaired,
               Message = $"{ValueName} auf 0 gesetzt (vorher: nicht vorhanden)"
            };
         }

         // Fehlerhafter Wert => reparieren
         if (currentValue == 1)
         {
            // Replaces 1 with DWORD 0, also when the 1 was stored as a string, so the stored kind
            // becomes DWORD.
            securityKey.SetValue(ValueName, 0, RegistryValueKind.DWord);

            logger.LogInfo($"{ValueName} erfolgreich repariert (alter Wert=1, neuer Wert=0)", nameof(Execute));

            return new RegistryRepairResult
            {
               Name = Name,
               Status = RegistryRepairStatus.Repaired,
               Message = $"{ValueName} auf 0 gesetzt (vorheriger Wert: 1)"
            };
         }

         // Alles andere => unverändert
         logger.LogInfo($"{ValueName} ist bereits korrekt bzw. erfordert keine Änderung (aktueller Wert: {currentValue?.ToString() ?? rawValue?.ToString() ?? "<null>"})", nameof(Execute));

         // Reached for every present value other than 1. When no number could be parsed, the
         // message falls back to the raw value.
         return new RegistryRepairResult
         {
            Name = Name,
            Status = RegistryRepairStatus.AlreadyOk,
            Message = $"{ValueName} erfordert keine Änderung (aktueller Wert: {currentValue?.ToString() ?? rawValue?.ToString() ?? "<null>"})"
         };
      }
      catch (Exception ex)
      {
         // Any registry exception, including one thrown while writing, ends in a Failed result
         // that keeps the exception message.
         logger.LogException("Fehler bei der DisableAllActiveX-Reparatur", ex, nameof(Execute));

         return new RegistryRepairResult
         {
            Name = Name,
            Status = RegistryRepairStatus.Failed,
            Message = $"Fehler beim Setzen von {ValueName}",
            ExceptionMessage = ex.Message
         };
      }
   }
}
