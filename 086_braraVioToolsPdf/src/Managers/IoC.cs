/*
 * Holds one lazily built service provider for the whole process behind a lock. The first read of
 * Provider builds it by running the installers in the listed order, ending with BaseInstall, which
 * depends on the earlier registrations. Later reads return the cached instance until Reset
 * disposes it and clears the field, and the next read after that builds a fresh one.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Logging.Installers;
using braraVio.Logging.Models.Installers;
using braraVio.Tools.Pdf.Infrastructure.Installers;
using braraVio.Tools.Pdf.Installers;
using braraVio.Tools.Pdf.Models.Installers;
using braraVio.Tools.Pdf.Services.Installers;

namespace braraVio.Tools.Pdf.Managers
{
    internal static class IoC
    {
        /// <summary>
        /// Null until the first read of Provider, and null again after Reset.
        /// </summary>
        private static IServiceProvider? _provider;
        private static readonly object Lock = new();

        public static IServiceProvider Provider { get { return GetProvider(); } }

        internal static void Reset()
        {
            lock (Lock)
            {
                // Nothing is done when no provider has been built, since null is not IDisposable.
                if (_provider is not IDisposable disposable)
                {
                    return;
                }

                disposable.Dispose();
                _provider = null;
            }
        }

        private static IServiceProvider GetProvider()
        {
            lock (Lock)
            {
                // Return if exist...
                if (_provider != null)
                {
                    return _provider;
                }

                // Monitor locks are re-entrant, so this nested lock on the same object succeeds at
                // once on the thread that already holds it.
                lock (Lock)
                {
                    if (_provider == null)
                    {
                        // Create if don't exist...
                        _provider = new ServiceCollection()
                            .DTosInstall()
                            .ConfigsInstall()
                            .PdfConfigsInstall()
                            .ProvidersInstall()
                            .FileCoresInstall()
                            .LoggingProvidersInstall()
                            .SyncfusionInstall()
                            .ArgumentValidatorInstall()
                            .EmbedInstall()
                            .ExtractInstall()
                            .BaseInstall()
                            .BuildServiceProvider();
                    }
                }

                return _provider;
            }
        }
    }
}
