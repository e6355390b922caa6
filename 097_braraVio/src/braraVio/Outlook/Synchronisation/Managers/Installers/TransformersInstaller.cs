/*
 * Registers the array transformers as transient services, each under the exact closed generic
 * interface it implements, so a request for IOrgTransformArray of IEnumerable<string> resolves
 * OrgTransformToStrings, and likewise for the others.
 */
using JetBrains.Annotations;
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Transformers.Arrays;
using braraVio.Outlook.Synchronisation.Managers.Transformers.Outlook;
using braraVio.Outlook.Synchronisation.Managers.Transformers.BraraVio;
using System.Collections.Generic;

namespace braraVio.Outlook.Synchronisation.Managers.Installers
{
    [UsedImplicitly]
    public static class TransformersInstaller
    {
        /// <summary>
        /// Transformerses the install.
        /// </summary>
        /// <param name="services">The services.</param>
        public static IServiceCollection TransformersInstall(this IServiceCollection services)
        {
            // Transient lifetime means each resolution is a new object, so OrgRead or other state
            // set on one resolved transformer does not reach another.
            return services.AddTransient<IOrgTransformArray<IEnumerable<object[]>>, OrgTransformToObjects>()
                .AddTransient<IOrgTransformArray<IEnumerable<string>>, OrgTransformToStrings>()
                .AddTransient<IOrgTransformArray<IEnumerable<KeyValuePair<string, string>>>, OrgTransformToIEnumerableKV>()
                .AddTransient<IOrgTransformArray<KeyValuePair<string, string>>, OrgTransformToPair>()

                .AddTransient<IOlTransformArray<IEnumerable<object[]>>, OlTransformToObjects>();
        }
    }
}
