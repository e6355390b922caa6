/*
 * Opens the "__Org_Documents" table as a static, batch-optimistic ADODB recordset over the parent
 * export controller's DataConnection, and closes it on dispose. Recordset stays null until
 * OpenDocumentTable is called.
 */
using System;
using ADODB;
using log4net;
using braraVio.Common.Diagnostics;

namespace braraVio.SqlExport.Engine.Controllers
{
  public class SqlDocumentController : SqlExportControllerBase, IDisposable
  {
    private static readonly ILog _logger = typeof(SqlDocumentController).Logger();
    private bool _isDisposed;

    /// <see cref="ControllerBase.Logger"/>
    protected override ILog Logger => _logger;

    public SqlExportController ParentController { get; }

    public Recordset Recordset { get; private set; }

    public SqlDocumentController(ExportRunner exportRunner, SqlExportController parentController)
      : base(exportRunner.Options)
    {
      ParentController = parentController;
    }

    public void OpenDocumentTable()
    {
      Recordset = new Recordset();
      // Needs the parent's DataConnection to be set and usable; a second call replaces the
      // recordset without closing the previous one.
      Recordset.Open("__Org_Documents", ParentController.DataConnection, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockBatchOptimistic,
        (int)CommandTypeEnum.adCmdTable);
    }

    protected override void Dispose(bool disposing)
    {
      // The base dispose runs on every call, before the guard that makes the rest run once.
      base.Dispose(disposing);

      if (_isDisposed)
      {
        return;
      }

      if (disposing)
      {
        Recordset?.Close();
        Recordset = null;
      }

      _isDisposed = true;
    }
  }
}
