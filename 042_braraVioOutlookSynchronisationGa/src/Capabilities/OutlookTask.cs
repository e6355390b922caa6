/*
 * Wraps an Outlook task item: it exposes the task's subject as Text, creates further wrappers that
 * share the same factory, and releases the COM object when disposed.
 */
using System;
using System.Threading;
using System.Threading.Tasks;
using System.Runtime.InteropServices;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;

namespace braraVio.Outlook.Synchronisation.Gateways.Capabilities
{
    using System.Windows.Media;
    using Microsoft.Office.Interop.Outlook;

    internal sealed class OutlookTask : BaseFileable, IOutlookTask
    {
        private TaskItem _task;
        private bool     _isDisposed;

        public OutlookTask(IInstanceFactory factory)
            : base(factory) { }

        public OutlookTask(TaskItem task, IInstanceFactory factory)
            : this(factory)
        {
            _task = task;
        }

        public override string DataType => "Task";
        public override ImageSource Image => throw new NotImplementedException();
        /// <summary>
        /// Reads the subject from the COM object on every access rather than caching it.
        /// </summary>
        public override string Text => _task.Subject;

        public override Task BeginQuery(object importType)
        {
            throw new NotImplementedException();
        }

        public override Task<object> Query(string key)
        {
            throw new NotImplementedException();
        }

        public override Task<object> Query(string key, int index)
        {
            throw new NotImplementedException();
        }

        public override bool RespondsTo(string key)
        {
            throw new NotImplementedException();
        }

        public override void EndQuery()
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Explicit implementation, so this method is reachable only through an IDisposable
        /// reference, such as a using statement.
        /// </summary>
        void IDisposable.Dispose()
        {
            Dispose(true);
        }

        #region Overrides of BaseGateway

        public override Task RetrieveOlItems(string[,] fieldMappings, CancellationToken token)
        {
            throw new NotImplementedException();
        }

        public override Folder GetCurrentFolder()
        {
            throw new NotImplementedException();
        }

        #endregion

        #region Implementation of ICreator<out IOutlookTask,in TaskItem>

        /// <summary>
        /// Builds a separate wrapper for the given item that shares this instance's factory, and
        /// leaves this instance's own task untouched.
        /// </summary>
        public IOutlookTask CreateItem(TaskItem item)
        {
            return new OutlookTask(item, Factory);
        }

        #endregion

        /// <summary>
        /// Releases the runtime wrapper of the COM task only once. The flag turns later calls into
        /// no-ops, and nulling _task stops this wrapper from reaching the released object.
        /// </summary>
        void Dispose(bool disposing)
        {
            if (_isDisposed)
                return;
            
            if (_task is not null && Marshal.IsComObject(_task))
                Marshal.ReleaseComObject(_task);

            _task = null;

            _isDisposed = true;
        }
    }
}
