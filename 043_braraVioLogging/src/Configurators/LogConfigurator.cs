/*
 * Sets up log4net from an XML file once. If the logger's repository is already configured, nothing
 * happens. Otherwise the file is loaded only if it exists, so a missing file is skipped without
 * error. Any failure is rethrown with a method tag.
 */
using log4net;
using log4net.Config;
using System;
using System.IO;

namespace braraVio.Logging.Configurators
{
    public interface ILogConfigurator
    {
        void ConfigureLog(ILog log, string configFile);
    }

    internal class LogConfigurator : ILogConfigurator
    {
        public void ConfigureLog(ILog log, string configFile)
        {
            try
            {
                // A null log, logger or repository counts as not configured, so loading goes
                // ahead.
                if (log?.Logger?.Repository?.Configured == true) return;

                if (File.Exists(configFile))
                {
                    XmlConfigurator.Configure(new FileInfo(configFile));
                }
            }
            catch (Exception ex)
            {
                throw new Exception("[ConfigureLog]: " + ex.Message, ex.InnerException);
            }
        }
    }
}
