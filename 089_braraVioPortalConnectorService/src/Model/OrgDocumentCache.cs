/*
 * Keeps documents in temporary files and serves their bytes back in fixed 40960-byte blocks, keyed
 * by a new Guid per document. Add copies or writes the payload to a temp file through
 * DocumentWrapper and returns the key, or Guid.Empty on failure. Callers then use GetBlockCount
 * and GetDocumentPart with that key. A one-minute timer deletes entries, and their files, idle
 * longer than a minute. All dictionary access locks the dictionary because the timer callback runs
 * on another thread.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.OrgDataFacade.Public.Model;

namespace braraVio.PortalConnector.Service.Model
{
    public class OrgDocumentCache : IDisposable
    {
        public readonly int Blocksize = 40960;
        /// <summary>
        /// Used as the idle age after which an entry expires, not as the timer period.
        /// </summary>
        private const int _timerInterval = 1; // minute
        private Timer _timer;
        private readonly Dictionary<Guid, DocumentWrapper> _dictionary;

        public OrgDocumentCache()
        {
            // Starts at once and fires every 60 seconds.
            _timer = new Timer(TimerElapsed, null, 0, 1000 * 60);
            _dictionary = new Dictionary<Guid, DocumentWrapper>();
        }

        public bool ContainsKey(Guid key)
        {
            lock (_dictionary)
            {
                return _dictionary.ContainsKey(key);
            }
        }

        private void TimerElapsed(object state)
        {
            lock (_dictionary)
            {
                // ToList takes a snapshot first, so entries can be removed while iterating.
                _dictionary.Where(x => DateTime.Now - x.Value.Time > TimeSpan.FromMinutes(_timerInterval))
                           .ToList().ForEach(x =>
                           {
                               // Clean-Up File on HDD
                               x.Value.CleanUp();
                               // Then remove from cache
                               _dictionary.Remove(x.Key);
                           });
            }
        }

        public int GetBlockCount(Guid docOid)
        {
            lock (_dictionary)
            {
                // An unknown or already expired key makes the Dictionary indexer throw
                // KeyNotFoundException.
                return _dictionary[docOid].BlockCount;
            }
        }

        public Guid Add(IOrgDataDocumentInfo document)
        {
            try
            {
                var wrapper = new DocumentWrapper(document);
                var guid = Guid.NewGuid();
                // Rounds up so a partial tail gets its own block: 100000 bytes gives 100000 /
                // 40960 = 2.44, so 3 blocks; an empty file gives 0.
                wrapper.BlockCount = (int)Math.Ceiling((double)wrapper.Size / Blocksize);
                lock (_dictionary)
                {
                    _dictionary.Add(guid, wrapper);
                }
                return guid;
            }
            catch (Exception)
            {
                // Any failure while building the wrapper, such as a linked file that does not
                // exist, is reported only as Guid.Empty.
                return Guid.Empty;
            }
        }

        public IOrgDataDocumentInfo GetDocumentPart(Guid docOid, int block)
        {
            lock (_dictionary)
            {
                var document = _dictionary[docOid];
                // Each read counts as use, so an entry expires only after a minute without reads.
                document.UpdateTime();    
                // The returned object is the same cached instance each time, so its DocData holds
                // only the most recent block read. Block n starts at n * 40960; the last block
                // returns only the remaining bytes.
                document.Document.DocData = document.GetData(block * Blocksize, Blocksize);
                return document.Document;
            }
        }

        public void Dispose()
        {
            // Setting the field to null makes later Dispose calls do nothing.
            if (_timer != null)
            {
                _timer.Dispose();
                _timer = null;
            }
        }
    }

    internal class DocumentWrapper
    {
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(OrgDocumentCache));
        private readonly string _filePath;
        internal int BlockCount { get; set; }
        internal IOrgDataDocumentInfo Document { get; private set; }
        internal long Size { get; set; }
        internal DateTime Time { get; private set; }

        /// <summary>
        /// Reads at most lenght bytes from offset. For a 100000-byte file and offset 81920, offset
        /// + lenght is 122880, not below the size, so 100000 - 81920 = 18080 bytes are returned.
        /// </summary>
        public byte[] GetData(int offset, int lenght)
        {
            try
            {
                using (var fs = File.Open(_filePath, FileMode.Open))
                {
                    fs.Position = offset;
                    var size = fs.Length;
                    var maxNum = size > offset+lenght ? lenght : (int) (size - offset);
                    var buffer = new byte[maxNum];
                    fs.Read(buffer, 0, maxNum);
                    return buffer;
                }
            }
            catch (Exception e)
            {
                _logger.Error(e, "FAILED reading from file '{0}'", _filePath);
                // Read errors are logged and yield an empty array rather than an exception.
                return new byte[]{};
            }
        }

        internal void CleanUp()
        {
            try
            {
                File.Delete(_filePath);
            }
            catch (Exception e)
            {
                // Failed deletes are only logged, so the entry is still removed from the cache.
                _logger.Warn(e, "FAILED clean-up!");
            }
        }

        internal void UpdateTime()
        {
            Time = DateTime.Now;
        }

        public DocumentWrapper(IOrgDataDocumentInfo document)
        {
            Document = document;
            _filePath = Path.GetTempFileName();

            // A linked document with no inline data is copied from its LinkName path; every other
            // document must carry its bytes in DocData.
            if (document.DocType == (int)braraVio.Interop.DbServer.OrgDbDocTypesEnum.ORGDB_DOC_LINKED && document.DocData == null) // Link
            {
                if (File.Exists(document.LinkName))
                {
                    File.Copy(document.LinkName, _filePath, true);    
                }
                else
                {
                    throw new InvalidOperationException("invalid document type");
                }

            }
            else
            {
                File.WriteAllBytes(_filePath, document.DocData);
            }

            // Remember file properties
            Size = new FileInfo(_filePath).Length;
            
            // Remove document "payload"
            document.DocData = null;

            // Starts the idle clock at creation.
            UpdateTime();
        }
    }
}
