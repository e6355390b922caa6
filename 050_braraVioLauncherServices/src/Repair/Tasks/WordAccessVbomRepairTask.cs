using Microsoft.Extensions.Logging;
using braraVio.Launcher.Contracts.Services.Office;
using braraVio.Launcher.Contracts.Services.Repair;

namespace braraVio.Launcher.Services.Repair.Tasks;

[SupportedOSPlatform("windows")]
internal class WordAccessVbomRepairTask(
   IOfficeVersionResolver officeVersionResolver,
   ILogger<WordAccessVbomRepairTask> logger) : IRegistryRepairTask
{
   /// <summary>
   /// Der Anzeigename der Reparaturaufgabe.
   /// </summary>
   public string Name => "Word AccessVBOM Repair";

   /// <summary>
   /// Führt die Reparaturmaßnahme aus.
   /// </summary>
   /// <returns>
   /// Das Ergebnis der Reparaturmaßnahme.
   /// </returns>
   public RegistryRepairResult Execute() =>
      OfficeAccessVbomRepairHelper.Execute(
         officeVersionResolver.GetInstalledOfficeVersion(),
         "Word",
         Name,
         logger);
}
