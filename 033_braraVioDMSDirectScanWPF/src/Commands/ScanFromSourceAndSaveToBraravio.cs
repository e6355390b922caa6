/*
 * Runs the view model's scan command and, once that scan reports it has finished, runs the view
 * model's save command, so one action both scans and stores. The two commands are linked only
 * through the ScanFromSource_Finished event.
 */
using System;
using System.Windows.Input;


using ImageComponents.WPF.ImgScan;


namespace braraVio.DMS_DirectScanWPF.Commands
{
    class ScanFromSourceAndSaveToBraravio : ICommand
    {
        private ViewModel viewModel;

        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public ScanFromSourceAndSaveToBraravio(ViewModel viewModel)
        {
            this.viewModel = viewModel;
        }

        public bool CanExecute(object parameter)
        {
            // Unlike the editing commands, this needs no loaded image, only an unlocked UI,
            // because the scan produces the image.
            return !viewModel.LockAllUiElementsDuringThreadExecution;
        }

        public void Execute(object parameter)
        {
            if (viewModel.ScanFromSource.CanExecute(null))
            {
                // The handler is attached for each run and removed when the scan finishes, saved
                // or not; a run whose scan never started is replaced, not added to.
                viewModel.ScanFromSource.ScanFromSource_Finished -= ScanFromSourceAndSaveToBraravio_ScanFromSource_Finished;
                viewModel.ScanFromSource.ScanFromSource_Finished += ScanFromSourceAndSaveToBraravio_ScanFromSource_Finished;
                viewModel.ScanFromSource.Execute(null);
                // Makes WPF re-query every command's CanExecute right after the scan starts
                // instead of waiting for the next input event.
                CommandManager.InvalidateRequerySuggested();
            }
        }

        void ScanFromSourceAndSaveToBraravio_ScanFromSource_Finished(object sender, EventArgs e)
        {
            // The handler detaches itself first, so a scan started on its own later does not also
            // save. If the save command cannot execute, nothing is saved.
            this.viewModel.ScanFromSource.ScanFromSource_Finished -= ScanFromSourceAndSaveToBraravio_ScanFromSource_Finished;
            if (this.viewModel.SaveToBraravio.CanExecute(null))
            {
                    this.viewModel.SaveToBraravio.Execute(null);
            }
        }
    }
}
