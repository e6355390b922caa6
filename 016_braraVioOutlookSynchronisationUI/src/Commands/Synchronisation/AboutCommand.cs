using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Synchronisation;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;
using System.Diagnostics;
using System.Reflection;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Commands.Synchronisation;

internal sealed class AboutCommand : BaseCommand, IAboutCommand
{
    public AboutCommand()
    {
        CanExecuteCallback += CanExecuteSubscriber;
        ExecuteCallback += ExecuteSubscriber;
    }

    protected override bool CanExecuteSubscriber(object parameter) => true;

    private static void ExecuteSubscriber(object parameter)
    {
        // FileVersion is null when the assembly file has no version resource, and the
        // interpolation then leaves that part empty.
        var version = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).FileVersion;
        var title = ResourcesDecoder.Title;
        $"{title}{version}{ResourcesDecoder.Copyright}".ShowMessageBox(title);
    }
}
