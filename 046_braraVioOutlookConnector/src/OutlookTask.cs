using System;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Media;
using braraVio.ePost.Contracts;
using braraVio.ePost.Filing;
using AIS = braraVio.Interop.Data;
using AId = braraVio.Interop.DbServer;
using IQueryable = braraVio.ePost.Filing.IQueryable;
using System.Runtime.InteropServices;

namespace braraVio.Outlook.Connector
{
    using Outlook = Microsoft.Office.Interop.Outlook;

    /// <summary>
    /// Wraps an Outlook task, but only DataType, Text and Dispose work; every query member throws
    /// NotImplementedException.
    /// </summary>
    internal sealed class OutlookTask : BaseFileable, IQueryable, IDisposable
    {
        private Outlook.TaskItem _task;
        private bool _isDisposed;

        public OutlookTask(Outlook.TaskItem task)
        {
            _task = task;
        }

        public override string DataType => "Task";

        public override ImageSource Image { get { throw new NotImplementedException(); } }

        public override string Text => _task.Subject;

        public override void BeginQuery()
        {
            throw new NotImplementedException();
        }

        public override void EndQuery()
        {
            throw new NotImplementedException();
        }

        public override object Query(string key)
        {
            throw new NotImplementedException();
        }


        public override object Query(string key, int index)
        {
            throw new NotImplementedException();
        }

        public override bool RespondsTo(string key)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// There is no finalizer here, so the COM object is released only when Dispose is called.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
        }

        private void Dispose(bool disposing)
        {
            if (_isDisposed) return;
            
            if (disposing)
            {
            }

            if (_task != null) Marshal.ReleaseComObject(_task);

            _task = null;

            _isDisposed = true;
        }

        public override Task RetrieveOlItems(string[,] fieldMappings, CancellationToken token)
        {
            throw new NotImplementedException();
        }

        public override Outlook.Folder GetCurrentFolder()
        {
            throw new NotImplementedException();
        }
    }
}
