/*
 * Writes the user messages raised by an ExportRunner or a MetadataExport into a text file in a
 * "Logs/OrgSqlExport" folder under a given directory, with a timestamp in the file name. Init
 * subscribes to the source's UserMessage event and then opens the file. Each message is written as
 * one line and flushed at once. Close releases only the file, while Dispose also detaches the
 * handler from whichever source was attached. Messages that arrive after Close are dropped,
 * because WriteLine skips writing when no file is open.
 */
using System;
using System.IO;

using log4net;

using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts.ComponentModel;

namespace braraVio.SqlExport.Engine
{
    internal class ProtocolWriter : IDisposable
{
        private static readonly ILog _logger = typeof(ProtocolWriter).Logger();
        private ExportRunner _exportRunner;
        private MetadataExport _metadataExport;
        private bool _isDisposed;
        private StreamWriter _protocolFile;
        private string _protocolFilePath;

        public string ProtocolPath => _protocolFilePath;

        public void Close()
    {
            if (_protocolFile == null)
        {
                return;
            }

            _protocolFile.Close();
            _protocolFile.Dispose();
            _protocolFile = null;
        }

        /// <summary>
        /// Subscribes before opening the file. If opening fails, the error is logged and rethrown,
        /// and the subscription stays until Dispose removes it.
        /// </summary>
        public void Init(ExportRunner exportRunner, DirectoryInfo dirInfo)
        {
            try
            {
                _exportRunner = exportRunner;
                _exportRunner.UserMessage += WriteUserMessage;

                OpenProtocol(dirInfo);
            }
            catch (Exception ex)
            {
                _logger.Error(ex);
                throw;
        }
        }

        public void Init(MetadataExport metadataExport, DirectoryInfo dirInfo)
        {
            try
            {
                _metadataExport = metadataExport;
                _metadataExport.UserMessage += WriteUserMessage;

                OpenProtocol(dirInfo, isMetadataProtocol: true);
            }
            catch (Exception ex)
            {
                _logger.Error(ex);
                throw;
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// The _isDisposed guard makes a second call do nothing. Close runs first, so the file is
        /// released before the event handlers are detached.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (_isDisposed)
            {
                return;
            }

            if (disposing)
            {
                Close();

                if (_exportRunner != null)
                {
                    _exportRunner.UserMessage -= WriteUserMessage;
                    _exportRunner = null;
                }

                if (_metadataExport != null)
                {
                    _metadataExport.UserMessage -= WriteUserMessage;
                    _metadataExport = null;
                }
            }

            _isDisposed = true;
        }

        private void OpenProtocol(DirectoryInfo dirInfo, bool isMetadataProtocol = false)
        {
            // For example, a dirInfo of "C:\Export" gives "C:\Export\Logs\OrgSqlExport".
            // CreateDirectory also creates the missing "Logs" level.
            var infoDirName = Path.Combine(dirInfo.ToString(), "Logs", "OrgSqlExport");
            if (!Directory.Exists(infoDirName))
            {
                Directory.CreateDirectory(infoDirName);
            }

            // The resource text is a format string that receives the timestamp. Hyphens replace
            // colons in the time so the name is valid on Windows. Two protocols of the same kind
            // opened in the same second get the same name, and File.CreateText overwrites the
            // earlier file.
            _protocolFilePath = Path.Combine(infoDirName, string.Format(isMetadataProtocol ? Properties.Resources.Text_ProtocolFileNameForMetadata : Properties.Resources.Text_ProtocolFileName, DateTime.Now.ToString("yyyy-MM-dd HH-mm-ss")));
            _protocolFile = File.CreateText(_protocolFilePath);
        }

        private void WriteLine(string psLine)
        {
            if (_protocolFile == null)
            {
                return;
            }

            _protocolFile.WriteLine(psLine);
            // Flushing after every line keeps the file readable up to the latest message while the
            // export is still running.
            _protocolFile.Flush();
        }

        private void WriteUserMessage(object sender, UserMessageEventArgs args)
        {
            WriteLine(args.Message);
        }
    }
}
