/*
 * Adds the folder of the startup .odb file as a trusted location for Word for the current user. It
 * passes the startup path from the shared repair context and the resolved Office version to
 * OfficeTrustedLocationForOdbRepairHelper with "Word" as the application. All checks, registry
 * writes and the result status come from that helper.
 */
using Microsoft.Extensions.Logging;
using braraVio.Launcher.Contracts.Services.Office;
using braraVio.Launcher.Contracts.Services.Repair;

namespace braraVio.Launcher.Services.Repair.Tasks;

[SupportedOSPlatform("windows")]
internal class WordTrustedLocationForOdbRepairTask(
   IRegistryRepairContext repairContext,
   IOfficeVersionResolver officeVersionResolver,
   ILogger<WordTrustedLocationForOdbRepairTask> logger) : IRegistryRepairTask
{
   /// <summary>
   /// Written as the Description value of a newly created trusted location entry.
   /// </summary>
   private const string Description = "braraVio: Datenbankordner";

   /// <summary>
   /// Der Anzeigename der Reparaturaufgabe.
   /// </summary>
   public string Name => "Word TrustedLocation ODB Repair";

   /// <summary>
   /// Führt die Reparaturmaßnahme aus.
   /// </summary>
   /// <returns>
   /// Das Ergebnis der Reparaturmaßnahme.
   /// </returns>
   public RegistryRepairResult Execute() =>
      OfficeTrustedLocationForOdbRepairHelper.Execute(
         repairContext.StartupFilePath,
         officeVersionResolver.GetInstalledOfficeVersion(),
         "Word",
         Name,
         Description,
         logger);
}
