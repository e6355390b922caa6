/*
 * Diagnose command that also exposes a RequestClose event with no arguments.
 */
using System;
using System.Windows.Input;

namespace braraVio.Launcher.Contracts.UIInfrastructure.Commands;

public interface IDiagnoseCommand : IBaseCommand, ICommand
{
    event Action RequestClose;
}
