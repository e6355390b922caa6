/*
 * Repair task for the Excel AccessVBOM setting. It asks the injected resolver for the installed
 * Office version and passes it to OfficeAccessVbomRepairHelper together with the application label
 * "Excel", its own name and its logger. It returns that helper's result unchanged.
 */
using Microsoft.Extensions.Logging;
using braraVio.Launcher.Contracts.Services.Office;
using braraVio.Launcher.Contracts.Services.Repair;
using System;

namespace braraVio.Launcher.Services.Repair.Tasks;

/// <inheritdoc />
internal class ExcelAccessVbomRepairTask : IRegistryRepairTask
{
    private readonly IOfficeVersionResolver m_OfficeVersionResolver;
    private readonly ILogger<ExcelAccessVbomRepairTask> m_Logger;

    /// <summary>
    /// initialisiert Instanz
    /// </summary>
    /// <param name="officeVersionResolver">Office-Version-Auflösung</param>
    /// <param name="logger">Fehlerprotokollierung</param>
    public ExcelAccessVbomRepairTask(
        IOfficeVersionResolver officeVersionResolver,
        ILogger<ExcelAccessVbomRepairTask> logger)
    {
        m_OfficeVersionResolver = officeVersionResolver;
        m_Logger = logger;
    }

    /// <inheritdoc />
    public String Name => "Excel AccessVBOM Repair";

    /// <inheritdoc />
    public RegistryRepairResult Execute()
    {
        // The version is resolved on each run rather than at construction, so every Execute sees
        // the installation as it is at that moment.
        var version = m_OfficeVersionResolver.GetInstalledOfficeVersion();
        return OfficeAccessVbomRepairHelper.Execute(version, "Excel", Name, m_Logger);
    }
}
