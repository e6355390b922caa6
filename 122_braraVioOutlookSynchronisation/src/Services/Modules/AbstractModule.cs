namespace braraVio.Outlook.Synchronisation.Services.Modules
{
    /// <summary>
    /// Contains the method responsible for displaying higher level information of synchronization result.
    /// </summary>
    internal abstract class AbstractModule
    {
        /// <summary>
        /// Collects and concatenates information from different processes of a <see cref="Shared.Enums.Syncing.SyncingModule"/>.
        /// </summary>
        /// <param name="viewModel">The <see cref="braraVio.Outlook.Synchronisation.Contracts.UIInfrastructure.ViewModels.NotificationArea.INotifyIconPresenter"/> interface is used to simply forward information.</param>
        /// <param name="balloonTipText">A message according to the synchronization module.</param>
        /// <param name="ex">If there's an exception passed, the synchronization is cancelled with a user message and <see cref="System.Exception.Message"/>.</param>
        protected void SetSyncResult(Contracts.UIInfrastructure.ViewModels.NotificationArea.INotifyIconPresenter viewModel,
                                         string balloonTipText,
                                         System.Exception ex = null)
        {
            // The counts are read from the view model at this point, so the counters must be final
            // before this is called.
            string syncResultMessage = $"Von insgesamt {viewModel.SubmittedNumber} Datensätzen wurden {viewModel.SyncedNumber} geänderte Datensätze synchronisiert.";
            if (viewModel.WrongNumber > 0)
            {
                string syncedWrongenMessage = $"\r\n{viewModel.WrongNumber} Datensätze konnten aufgrund von Fehlern nicht synchronisiert werden.";
                syncResultMessage += syncedWrongenMessage;
            }
            // The task completion source is completed exactly once per run: SetResult on success,
            // SetException on failure. A second call on the same source would throw.
            if (ex == null)
            {
                viewModel.BalloonTipText = balloonTipText + syncResultMessage;
                // The token source is disposed before the waiting task is released, so no code may
                // use its Token after this method returns.
                viewModel.CancellationTokenSource.Dispose();
                viewModel.IsBusy = false;
                viewModel.TaskCompletionSource.SetResult(syncResultMessage);
            }
            else
            {
                string exMessage = syncResultMessage + "\r\n" + ex.Message;
                // When cancellation was requested, the failure surfaces as
                // OperationCanceledException with the token, so awaiting code can tell a cancel
                // from an error.
                System.Exception taskException = viewModel.CancellationTokenSource.IsCancellationRequested
                                                    ? new System.OperationCanceledException(exMessage, viewModel.CancellationTokenSource.Token)
                                                    : new System.Exception(exMessage, ex);
                viewModel.BalloonTipText = balloonTipText + exMessage;
                viewModel.CancellationTokenSource.Dispose();
                viewModel.IsBusy = false;
                viewModel.TaskCompletionSource.SetException(taskException);
            }
        }
    }
}
