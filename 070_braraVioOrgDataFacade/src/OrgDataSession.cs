/*
 * Each instance holds one OrgDb database handle. Open checks that the file exists, refuses a
 * second open and asks the Server, created on first use, for a Database. Close releases that COM
 * handle and removes the user's entry from a static cache keyed by user name, guarded by a lock
 * and shared by all instances. Close(username) looks up a cached session and closes it, and
 * Dispose calls Close once.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Interop.DbServer;
using braraVio.OrgDataFacade.Diagnostics;
using braraVio.OrgDataFacade.Model;

namespace braraVio.OrgDataFacade
{
    public class OrgDataSession : IOrgDataSession
    {
        #region Members

        private static readonly ILog _logger = LogManager.GetLogger(typeof(OrgDataSession));
        private static readonly IDictionary<string, IOrgDataSession> _sessionCache = new Dictionary<string, IOrgDataSession>();

        private bool _isDisposed;

        #endregion

        #region Properties


        /// <summary>
        /// Throws NoDatabaseSessionException before Open succeeds and after Close, because both
        /// leave _orgDatabase null.
        /// </summary>
        public string OrgDbConnectionString
        {
            get
            {
                if (_orgDatabase == null)
                {
                    throw new NoDatabaseSessionException();
                }
                return _orgDatabase.ConnectionString;
            }
        }

        public Database OrgDbSession => _orgDatabase;

        public string OrgDbServerPath { get; private set; }

        /// <summary>
        /// Created on first access and kept afterwards; Close releases the Database but leaves this
        /// Server in place.
        /// </summary>
        public Server Server
        {
            get { return _orgDbServer ?? (_orgDbServer = new Server()); }
        }

        public string Username { get; private set; }

        #endregion

        #region Private members

        private Server _orgDbServer;
        private Database _orgDatabase;

        #endregion

        #region Public methods

        public void Close()
        {
            // An error from the database Close is logged, not rethrown, and the finally block
            // still releases and nulls the handle. A second Close, or a Close before Open, skips
            // both steps, and a null Username skips the cache step.
            try
            {
                _orgDatabase?.Close();
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "Failed closing database session for user '{0}'", Username);
            }
            finally
            {
                if (_orgDatabase != null)
                {
                    // Once the wrapper's count reaches zero, other references to it, such as one
                    // taken from OrgDbSession, throw InvalidComObjectException when used.
                    if (Marshal.IsComObject(_orgDatabase))
                    {
                        Marshal.ReleaseComObject(_orgDatabase);
                    }
                    _orgDatabase = null;
                }
                // Removes the entry by user name alone, without checking that it maps to this
                // instance.
                lock (_sessionCache)
                {
                    if (Username != null && _sessionCache.ContainsKey(Username))
                    {
                        _sessionCache.Remove(Username);
                    }
                }
            }
        }

        public void Close(string username)
        {
            // This lookup holds the cache lock, like the removal in Close.
            IOrgDataSession session;
            lock (_sessionCache)
            {
                session = _sessionCache.ContainsKey(username) ? _sessionCache[username] : null;
            }
            // Close runs outside the lock and takes the lock again itself to remove the entry.
            session?.Close();
        }


        public IOrgDataSession Open(string path, string username, string password)
        {
            try
            {
                // These are assigned before any check, so they keep the new values even when Open
                // throws below.
                Username = username;
                OrgDbServerPath = path;


                if (!System.IO.File.Exists(OrgDbServerPath))
                {
                    throw new System.IO.FileNotFoundException($"ODB file '{OrgDbServerPath}' does not exist!");
                }

                // A refused second Open has already replaced Username, so a later Close removes
                // the cache entry for the new name.
                if (_orgDatabase != null)
                {
                    throw new InvalidOperationException("There is already an open OrgDb");
                }

                _orgDatabase = Server.Open(OrgDbServerPath, username, password, OrgDbOpenEnum.ORGDB_OPEN_NORMAL);

                // A null result leaves _orgDatabase null, so the session stays closed.
                if (_orgDatabase == null)
                {
                    throw new InvalidOperationException($"FAILED opening database at path '{path}'!");
                }


                return this;
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "Failed opening a database instanc for user '{0}'!", username);
                // Rethrows with the original stack trace after logging.
                throw;
            }
        }

        #endregion

        #region 

        public void Dispose()
        {
            Dispose(true);
        }

        /// <summary>
        /// There is no finalizer; a call with disposing false would only set the flag without
        /// closing.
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
            }

            _isDisposed = true;
        }

        #endregion
    }
}
