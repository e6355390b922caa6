/*
 * Applies parsed target actions to table fields of a database file that is opened through a COM
 * server, all inside one transaction. Execute creates the server from a class ID and opens the
 * file exclusively with admin rights. It begins a transaction and then walks the targets in order.
 * A table or field that does not exist is skipped with a warning. For a field that is found, every
 * action of the target runs on it. Any exception rolls the transaction back and is logged, not
 * rethrown. The finally block commits only when no rollback happened, then closes and releases the
 * COM objects.
 */
using System;
using System.Linq.Expressions;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Common.Interop;
using braraVio.Interop.DbServer;

namespace braraVio.OdbUtil.Model
{
    public class OrgDbManager
    {
        #region fields
        private static readonly log4net.ILog _logger = LoggerExtensions.Logger(typeof (OrgDbManager));
        #endregion

        #region properties
        public string Filename { get; set; }
        public string Password { get; set; }
        public string Username { get; set; }
       #endregion

        #region methods
        public void Execute(PropertiesReader properties)
        {
            Server server = null;
            Database database = null;
            // Tells the finally block whether the catch block already rolled back, so that it does
            // not commit afterwards.
            bool rolledBack = false;

           Type type = Type.GetTypeFromCLSID(new Guid("0AD0BB7F-3E3B-416F-B252-1A916BC5CB52"));

            try
            {
                server = (Server) Activator.CreateInstance(type);

                // The open flags combine bitwise: ADMIN_ALL | EXCLUSIVE gives 196608 + 16 =
                // 196624.
                database = server.Open(Filename, Username, Password, OrgDbOpenEnum.ORGDB_OPEN_ADMIN_ALL | OrgDbOpenEnum.ORGDB_OPEN_EXCLUSIVE); 
                  database.BeginTransaction(OrgDbTransactionTypesEnum.ORGDB_XTYPE_ALL);

                foreach (var target in properties.Targets)
                {
                    if (!database.Tables.IsItem(target.Table))
                    {
                        _logger.Warn("Unknown Table '{0}' in '{1}'", target.Table, Filename);
                        continue;
                    }

                    var table = database.Tables[target.Table];
                    if (!table.Fields.IsItem(target.Field))
                    {
                        _logger.Warn("Unknown Field '{0}'->'{2}' in '{1}'", target.Table, Filename, target.Field);
                        continue;
                    }

                    var field = table.Fields[target.Field];
                    // The actions run in list order on the same field, and each one writes into
                    // the open transaction.
                    target.Actions.ForEach(t => t.ExecuteOn(field));
					}
            }
            catch (Exception ex)
            {
                if (database != null)
                {
                    database.Rollback(OrgDbTransactionTypesEnum.ORGDB_XTYPE_ALL);
                    rolledBack = true;
                }

                switch (ex.HResult)
                {
                    case (int)OrgDbErrorEnum.ORGDB_E_INVALIDOPENMODE:
                    // Either of these codes also prints an access-denied message on the console.
                    // Any other code only reaches the error log below.
                    case -2147024864:
                        _logger.Warn("Could not access the database file '{0}'!", Filename);
                        Console.WriteLine(Properties.Resources.AccessDeniedFormat, Filename);
                        break;
                }

                // Because the exception stops here, Program still prints its done message after a
                // failed run.
                _logger.Error(ex, "Execution failed - all actions have been rolled back!");
            }
            finally
            {
                if (database != null)
                {
                    // Commit runs only when the database was opened and the catch block did not
                    // roll back.
                    if (!rolledBack)
                    {
									_logger.Info("Committing changes to database file '{0}'", Filename);
                        database.Commit(OrgDbTransactionTypesEnum.ORGDB_XTYPE_ALL);
                    }
                    // Close and release run after either the commit or the rollback, so the
                    // exclusive open does not outlive Execute.
                    database.Close();
                    database.ReleaseIfComObject();
                }

                server.ReleaseIfComObject();
            }
		}
		#endregion
	}
}
