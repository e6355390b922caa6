/*
 * A command that also exposes a RequestClose event with no arguments.
 */
namespace braraVio.Launcher.Contracts.UIInfrastructure.Commands;
using System;
using System.Windows.Input;

public interface ICloseCommand : IBaseCommand, ICommand
{
    event Action RequestClose;

}
