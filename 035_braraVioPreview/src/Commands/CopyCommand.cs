using System;
using System.Collections.Specialized;
using System.Windows.Input;

namespace braraVio.Preview.Commands
{
    /// <summary>
    /// Puts the document of a list entry on the clipboard as a file, as dragging it out of the list
    /// does: a document without a file path is written to a temporary file first.
    /// </summary>
    public class CopyCommand : ICommand
    {
        private readonly IViewModelBase _document;

        public CopyCommand(IViewModelBase document)
        {
            _document = document;
        }

        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public bool CanExecute(object parameter)
        {
            return _document.SizeInBytes > 0 && _document.PreviewAllowed;
        }

        public void Execute(object parameter)
        {
            var path = _document.FilePath;
            if (string.IsNullOrEmpty(path))
                path = _document.SaveOnTempPath(_document.FileExtension);

            System.Windows.Forms.Clipboard.SetFileDropList(new StringCollection { path });
        }
    }
}
