/*
 * Shared base for the synchronisation modules that turns the view model's submitted, synced and
 * wrong counts into balloon text, then completes its TaskCompletionSource with either that summary
 * or an exception.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;
using System;
using System.Threading;
using System.Threading.Tasks;

namespace braraVio.Outlook.Synchronisation.Services.Modules
{
    internal abstract class AbstractModule
    {
        protected void SetSyncResult(INotifyIconPresenter viewModel, string balloonTipText, Exception ex = null, bool isInitialize = false)
        {
            var resultCounter = string.Format(ResourcesDecoder.SynchronizationResult, viewModel.SubmittedNumber, viewModel.SyncedNumber);
            // The error count is appended only when WrongNumber is positive, so a run with no
            // wrong records shows just the submitted and synced figures.
            if (viewModel.WrongNumber > 0)
            {
                var erCounter = string.Format(ResourcesDecoder.RecordsSynchronizedError, viewModel.WrongNumber);
                resultCounter += erCounter;
            }

            if (ex == null)
            {
                viewModel.BalloonTipText = balloonTipText + resultCounter;
                viewModel.IsBusy = false;
                viewModel.TaskCompletionSource.SetResult(resultCounter);
                return;
            }
            var exMessage = isInitialize ? ex.Message : resultCounter + "\r\n" + ex.Message;
            // After a cancellation request, the caller gets an OperationCanceledException on the
            // token, without the original exception as inner; otherwise a plain Exception wraps
            // the original.
            var sysEx = viewModel.CancellationTokenSource.IsCancellationRequested ? new OperationCanceledException(exMessage, viewModel.CancellationTokenSource.Token) : new Exception(exMessage, ex);

            viewModel.BalloonTipText = $"{balloonTipText} {exMessage}";
            viewModel.IsBusy = false;
            viewModel.TaskCompletionSource.SetException(sysEx);
        }
    }
}
