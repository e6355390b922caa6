// Stand-in for Word's document, application and selection (Microsoft.Office.Interop.Word): the
// editor of a mail window; the selection inserts a file at the caret and types a backspace.
namespace Microsoft.Office.Interop.Word
{
    public interface Document
    {
        Application Application { get; }
    }

    public interface Application
    {
        Selection Selection { get; }
    }

    public interface Selection
    {
        void InsertFile(string FileName, ref object Range, ref object ConfirmConversions, ref object Link, ref object Attachment);
        void TypeBackspace();
    }
}
