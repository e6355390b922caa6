/*
 * Runs every injected registry repair task once, in enumeration order, and returns one result per
 * task for the startup file given to RunAll. Before the loop the path is written into the injected
 * repair context, the state shared with whatever reads that context during the run. A task that
 * throws is logged and recorded as a Failed result, so the remaining tasks still run.
 */
using Microsoft.Extensions.Logging;
using braraVio.Launcher.Contracts.Services.Repair;
using braraVio.Logging.Shared.Extensions;
using System;
using System.Collections.Generic;

namespace braraVio.Launcher.Services.Repair;

/// <inheritdoc cref="IRegistryRepairService"/>
internal class RegistryRepairService : IRegistryRepairService
{
    private readonly IEnumerable<IRegistryRepairTask> m_Tasks;
    private readonly IRegistryRepairContext m_RepairContext;
    private readonly ILogger<IRegistryRepairService> m_Logger;

    /// <summary>
    /// initialisiert Instanz
    /// </summary>
    /// <param name="tasks">Repair-Tasks</param>
    /// <param name="repairContext">Startup-Dateipfad</param>
    /// <param name="logger">Fehlerprotokollierung</param>
    public RegistryRepairService(IEnumerable<IRegistryRepairTask> tasks,
        IRegistryRepairContext repairContext,
        ILogger<IRegistryRepairService> logger)
    {
        m_Tasks = tasks;
        m_RepairContext = repairContext;
        m_Logger = logger;
    }

    /// <inheritdoc/>
    public IReadOnlyList<RegistryRepairResult> RunAll(String startupFilePath)
    {
        // Set before any task executes; a task reading the context in Execute would otherwise see
        // the value from an earlier call or none at all.
        m_RepairContext.StartupFilePath = startupFilePath;
        m_Logger.LogInfo("=== Registry-Reparatur-Pipeline gestartet ===", nameof(RunAll));
        var results = new List<RegistryRepairResult>();

        // With no registered tasks the loop is skipped and an empty list is returned.
        foreach (var task in m_Tasks)
        {
            try
            {
                m_Logger.LogInfo($"Starte Repair-Task: {task.Name}", nameof(RunAll));
                var result = task.Execute();
                results.Add(result);

                // Maps the status to German log wording; a value outside the four known ones is
                // logged by its enum name.
                var statusText = result.Status switch
                {
                    RegistryRepairStatus.Skipped => "übersprungen",
                    RegistryRepairStatus.AlreadyCorrect => "bereits korrekt",
                    RegistryRepairStatus.Repaired => "repariert",
                    RegistryRepairStatus.Failed => "fehlgeschlagen",
                    _ => result.Status.ToString()
                };

                m_Logger.LogInfo($"Task '{result.Name}': {statusText} - {result.Message}", nameof(RunAll));

                // Details are logged only for Failed results that carry a non-empty exception
                // message.
                if (result.Status == RegistryRepairStatus.Failed && !String.IsNullOrEmpty(result.ExceptionMessage))
                {
                    m_Logger.LogInfo($"Fehlerdetails: {result.ExceptionMessage}", nameof(RunAll));
                }
            }
            catch (Exception ex)
            {
                m_Logger.LogException($"Unerwarteter Fehler bei Task '{task.Name}'", ex, nameof(RunAll));
                // The exception becomes a Failed result under the task's own name, so the caller
                // still gets an entry for this task and the loop carries on with the next one.
                results.Add(new RegistryRepairResult
                {
                    Name = task.Name,
                    Status = RegistryRepairStatus.Failed,
                    Message = "Unerwarteter Fehler beim Ausführen des Tasks",
                    ExceptionMessage = ex.Message
                });
            }
        }

        m_Logger.LogInfo($"=== Registry-Reparatur-Pipeline abgeschlossen: {results.Count} Task(s) ===", nameof(RunAll));
        // AsReadOnly wraps the list, so callers cannot add or remove results.
        return results.AsReadOnly();
    }
}
