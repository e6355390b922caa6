/*
 * Registers the argument validator as transient, so every resolution yields a new instance, and
 * returns the collection so calls can chain.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Tools.Pdf.Contracts.Services.Verifiers;
using braraVio.Tools.Pdf.Services.Verifiers;

namespace braraVio.Tools.Pdf.Services.Installers;

public static class ArgumentValidatorInstaller
{
    public static IServiceCollection ArgumentValidatorInstall(this IServiceCollection collection)
    {
        return collection.AddTransient<IArgumentValidator, ArgumentValidator>();
    }
}
