// Stand-in for OneNote's quick-filing dialog (QuickFiling), in which the user picks where to file
// something. Nobody sits in front of the stand-in: the dialog answers with the section that the
// setting (environment variable) ONENOTE_QUICKFILING_SECTION names (its ID, its name, or
// notebook/section), as if the user had picked it and pressed the first button; without the
// setting, or with a section that OneNote does not hold, the user closed it without a choice. As
// in OneNote, Run returns at once and the answer reaches the callback afterwards (through the
// caller's synchronization context when it has one, as a window's message loop does).
using System;
using System.Collections.Generic;
using System.Threading;

namespace Microsoft.Office.Interop.OneNote
{
    public enum HierarchyElement { heNone = 0, heNotebooks = 1, heSectionGroups = 2, heSections = 4, hePages = 8 }

    public enum RecentResultType { rrtNone = 0, rrtFiling = 1, rrtSearch = 2, rrtLinks = 3 }

    public interface IQuickFilingDialogCallback
    {
        void OnDialogClosed(IQuickFilingDialog dialog);
    }

    public interface IQuickFilingDialog
    {
        string Title { get; set; }
        string Description { get; set; }
        string CheckboxText { get; set; }
        bool CheckboxState { get; set; }
        HierarchyElement TreeDepth { get; set; }
        ulong ParentWindowHandle { get; set; }
        int PressedButton { get; }
        string SelectedItem { get; }
        void SetRecentResults(RecentResultType recentResults, bool fShowCurrentSection, bool fShowCurrentPage, bool fShowUnfiledNotes);
        void AddButton(string bstrText, HierarchyElement allowedElements, HierarchyElement allowedReadOnlyElements, bool fDefault);
        void Run(IQuickFilingDialogCallback piCallback);
    }

    public class QuickFilingDialog : IQuickFilingDialog
    {
        public const string SectionSetting = "ONENOTE_QUICKFILING_SECTION";
        private readonly RunningOneNote _oneNote;
        private readonly List<string> _buttons = new List<string>();

        internal QuickFilingDialog(RunningOneNote oneNote) { _oneNote = oneNote; }

        public string Title { get; set; }
        public string Description { get; set; }
        public string CheckboxText { get; set; }
        public bool CheckboxState { get; set; }
        public HierarchyElement TreeDepth { get; set; }
        public ulong ParentWindowHandle { get; set; }
        public int PressedButton { get; private set; } = -1;
        public string SelectedItem { get; private set; }

        public void SetRecentResults(RecentResultType recentResults, bool fShowCurrentSection, bool fShowCurrentPage, bool fShowUnfiledNotes) { }

        public void AddButton(string bstrText, HierarchyElement allowedElements, HierarchyElement allowedReadOnlyElements, bool fDefault) => _buttons.Add(bstrText);

        public void Run(IQuickFilingDialogCallback piCallback)
        {
            var section = Environment.GetEnvironmentVariable(SectionSetting);
            SelectedItem = string.IsNullOrEmpty(section) ? null : _oneNote.SectionNamed(section);
            PressedButton = SelectedItem != null && _buttons.Count > 0 ? 0 : -1;

            var context = SynchronizationContext.Current;
            if (context != null) context.Post(_ => piCallback.OnDialogClosed(this), null);
            else ThreadPool.QueueUserWorkItem(_ => { Thread.Sleep(100); piCallback.OnDialogClosed(this); });
        }
    }
}
