/*
 * Applies parsed property actions to fields of a database file through the COM server. Callers set
 * Filename, Username and Password, then call Open, or GetConnectionString, which also opens the
 * file. Execute then runs every target's actions inside one transaction, committing on success and
 * rolling back on any exception. Execute's finally block closes and releases both COM objects, so
 * another Execute needs a new Open. Dispose releases whatever is still held.
 */
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Common.Interop;
using braraVio.Interop.DbServer;
using System;
using System.Diagnostics;

namespace braraVio.OdbPropertyManager.Model
{
  public class OrgDbPropertyInjector : IDisposable
  {
    private bool _isDisposed;

    public string Filename { get; set; }
    public string Password { get; set; }
    public string Username { get; set; }

    public void Dispose()
    {
      Dispose( true );
      GC.SuppressFinalize( this );
    }

    /// <summary>
    /// A second call does nothing because of the flag. COM objects are closed only when disposing
    /// is true, but the flag is set in either case.
    /// </summary>
    public void Dispose( bool disposing )
    {
      if (_isDisposed) return;
      if (disposing)
      {
        if (DatabaseInstance != null)
        {
          _logger.Info( "Committing changes to database file '{0}'", Filename );
          DatabaseInstance.Close();
          DatabaseInstance.ReleaseIfComObject();
          DatabaseInstance = null;
        }
        ServerInstance?.ReleaseIfComObject();
        ServerInstance = null;
      }

      _isDisposed = true;
    }

    public void Execute( OrgDbPropertyReader properties )
    {
      _logger.Info( $"Injecting properties into {Filename}" );
      try
      {
        DatabaseInstance.BeginTransaction();
        foreach (var target in properties.Targets)
        {
          // An unknown table or field is logged and skipped; it does not abort the transaction.
          if (!DatabaseInstance.Tables.IsItem( target.Table ))
          {
            _logger.Warn( "Unknown Table '{0}' in '{1}'", target.Table, Filename );
            continue;
          }

          var table = DatabaseInstance.Tables[ target.Table ];
          if (!table.Fields.IsItem( target.Field ))
          {
            _logger.Warn( "Unknown Field '{0}'->'{2}' in '{1}'", target.Table, Filename, target.Field );
            continue;
          }

          var field = table.Fields[ target.Field ];

          // Actions run in document order. An exception from any one of them stops the loop and
          // reaches the rollback below.
          target.Actions.ForEach( t => t.ExecuteOn( field ) );
        }
        DatabaseInstance.Commit();
      }
      catch (Exception e)
      {
        DatabaseInstance?.Rollback();
        switch (e.HResult)
        {
          // An invalid open mode or HRESULT 0x80070020 surfaces as a new AccessViolationException,
          // and the original exception is not attached. Any other exception is logged and rethrown
          // unchanged.
          case (int)OrgDbErrorEnum.ORGDB_E_INVALIDOPENMODE:
          case -2147024864: // HRESULT 80070020 - File is blocked by another user/session
            _logger.Warn( "Could not access the database file '{0}'!", Filename );
            throw new AccessViolationException();
          default:
            _logger.Error( e, "Execution failed - all actions have been rolled back!" );
            throw;
        }
      }
      finally
      {
        // This runs after both success and failure, so a later Dispose finds nothing left to
        // release.
        if (DatabaseInstance != null)
        {
          DatabaseInstance.Close();
          DatabaseInstance.ReleaseIfComObject();
          DatabaseInstance = null;
        }
        ServerInstance?.ReleaseIfComObject();
        ServerInstance = null;

      }
    }

    /// <summary>
    /// The method reopens from scratch. It closes any held database, replaces the server, and opens
    /// with flags 0x10000 | 0x10 = 0x10010. It returns the connection string and leaves the
    /// database open.
    /// </summary>
    public string GetConnectionString()
    {
      try
      {
        if (DatabaseInstance != null)
        {
          DatabaseInstance.Close();
          DatabaseInstance.ReleaseIfComObject();
          DatabaseInstance = null;
        }

        ServerInstance?.ReleaseIfComObject();
        ServerInstance = new Server();
        if (DatabaseInstance == null)
          DatabaseInstance =
            ServerInstance.Open( Filename, Username, Password, OrgDbOpenEnum.ORGDB_OPEN_ADMIN_DATABASE | OrgDbOpenEnum.ORGDB_OPEN_EXCLUSIVE );
        return DatabaseInstance.ConnectionString;
      }
      catch (Exception e)
      {
        _logger.Error( e, "FAILED reading the ConnectionString" );
        throw;
      }
    }

    public void Open()
    {
      _logger.Debug( $"Opening ODB instance {Filename} with user {Username}" );
      // Reopening is allowed: the previous database is closed and released before a new Server is
      // created.
      if (DatabaseInstance != null)
      {
        DatabaseInstance.Close();
        DatabaseInstance.ReleaseIfComObject();
      }

      ServerInstance?.ReleaseIfComObject();
      ServerInstance = new Server();
      DatabaseInstance = ServerInstance.Open( Filename, Username, Password, OrgDbOpenEnum.ORGDB_OPEN_ADMIN_DATABASE | OrgDbOpenEnum.ORGDB_OPEN_EXCLUSIVE );
    }

    private static readonly ILog _logger = LoggerExtensions.Logger(typeof(OrgDbPropertyInjector));
    /// <summary>
    /// Both COM references belong to this instance and are released through ReleaseIfComObject when
    /// dropped.
    /// </summary>
    private Database DatabaseInstance { get; set; }
    private Server ServerInstance { get; set; }
  }
}
