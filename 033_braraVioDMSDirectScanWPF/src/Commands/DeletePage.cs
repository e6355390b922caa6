/*
 * Asks for confirmation and then deletes the pages selected in the thumbnail view from the image
 * in the shared edit control. It is enabled only while an image is loaded and the view model does
 * not lock the UI for a background thread, and WPF re-checks this through
 * CommandManager.RequerySuggested.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Input;

using ImageComponents.WPF.ImgEdit;

using System.Windows;


namespace braraVio.DMS_DirectScanWPF.Commands
{
    class DeletePage : ICommand
    {
        private ViewModel viewModel;


        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public DeletePage(ViewModel viewModel)
        {
            this.viewModel = viewModel;
        }

        public bool CanExecute(object parameter)
        {

            return (viewModel.ImageProperties != null) && !viewModel.LockAllUiElementsDuringThreadExecution;
        }

        public void Execute(object parameter)
        {
            // The question shows the edit control's selected page plus one, so index 0 reads as
            // page 1. Cancel, or a null or empty thumbnail selection, deletes nothing.
            MessageBoxResult result = MessageBox.Show(
            "Wollen Sie die selektierte Seite " + (viewModel.ICImgEdit.SelectedPage + 1).ToString() + " \ndes Dokumentes wirklich entfernen ?",
            "Hinweis",
                MessageBoxButton.OKCancel,                
                MessageBoxImage.Warning
            );

            // Process message box results
            if (result == MessageBoxResult.OK)
            {
                // User pressed OK
                if (viewModel.ICImgThumbnails.SelectedThumbnails != null && viewModel.ICImgThumbnails.SelectedThumbnails.Count > 0)
                {
                    // Pages are deleted from the highest index down so that each deletion leaves
                    // the lower pending indexes where they are. For a selection {1, 3}, page 3
                    // goes first and then page 1; deleting 1 first would move the old page 3 to
                    // index 2.
                    IOrderedEnumerable<int> orderedEnum = viewModel.ICImgThumbnails.SelectedThumbnails.OrderByDescending(c => c);
                    List<int> sortedThumbsPagesList = orderedEnum.ToList();                     
                    for (int i = 0; i < sortedThumbsPagesList.Count; i++)
                    {
                        viewModel.ICImgEdit.DeletePage(sortedThumbsPagesList[i]);
                    }                                                            
                }
            }
        }                
    }
}
