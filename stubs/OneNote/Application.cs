// Stand-in for OneNote's automation object (Microsoft.Office.Interop.OneNote.Application and its
// coclass). OneNote runs once per machine: every Application made here works on the same running
// OneNote (Notebooks.cs), which holds its notebooks, sections and pages in memory and keeps them
// in the notebook file that the setting ONENOTE_NOTEBOOKS names. Page content is read and written
// as OneNote's page XML; the hierarchy is given as OneNote's hierarchy XML.
using System;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.OneNote
{
    public enum HierarchyScope { hsSelf = 0, hsChildren = 1, hsNotebooks = 2, hsSections = 3, hsPages = 4 }

    public enum XMLSchema { xs2007 = 0, xs2010 = 1, xs2013 = 2, xsCurrent = 2 }

    public enum PageInfo { piBasic = 0 }

    public enum NewPageStyle { npsDefault = 0 }

    [ComImport, Guid("452AC71A-B655-4967-A208-A4CC39DD7949"), CoClass(typeof(ApplicationClass))]
    public interface Application
    {
        void GetHierarchy(string bstrStartNodeID, HierarchyScope hsScope, out string pbstrHierarchyXmlOut, XMLSchema xsSchema = XMLSchema.xs2013);
        void CreateNewPage(string bstrSectionID, out string pbstrPageID, NewPageStyle npsNewPageStyle = NewPageStyle.npsDefault);
        void GetPageContent(string bstrPageID, out string pbstrPageXmlOut, PageInfo pageInfoToExport = PageInfo.piBasic, XMLSchema xsSchema = XMLSchema.xs2013);
        void UpdatePageContent(string bstrPageChangesXmlIn, DateTime dateExpectedLastModified = default, XMLSchema xsSchema = XMLSchema.xs2013, bool force = false);
        void DeletePageContent(string bstrPageID, string bstrObjectID, DateTime dateExpectedLastModified = default, bool force = false);
        void NavigateTo(string bstrHierarchyObjectID, string bstrObjectID = "", bool fNewWindow = false);
        void GetHyperlinkToObject(string bstrHierarchyID, string bstrPageContentObjectID, out string pbstrHyperlinkOut);
        IQuickFilingDialog QuickFiling();
        Windows Windows { get; }
        object COMAddIns { get; }
    }

    public class ApplicationClass : Application
    {
        private readonly RunningOneNote _oneNote = RunningOneNote.Attach();

        public void GetHierarchy(string bstrStartNodeID, HierarchyScope hsScope, out string pbstrHierarchyXmlOut, XMLSchema xsSchema = XMLSchema.xs2013)
            => pbstrHierarchyXmlOut = _oneNote.Hierarchy(bstrStartNodeID, hsScope);

        public void CreateNewPage(string bstrSectionID, out string pbstrPageID, NewPageStyle npsNewPageStyle = NewPageStyle.npsDefault)
            => pbstrPageID = _oneNote.CreatePage(bstrSectionID);

        public void GetPageContent(string bstrPageID, out string pbstrPageXmlOut, PageInfo pageInfoToExport = PageInfo.piBasic, XMLSchema xsSchema = XMLSchema.xs2013)
            => pbstrPageXmlOut = _oneNote.PageContent(bstrPageID);

        public void UpdatePageContent(string bstrPageChangesXmlIn, DateTime dateExpectedLastModified = default, XMLSchema xsSchema = XMLSchema.xs2013, bool force = false)
            => _oneNote.UpdatePage(bstrPageChangesXmlIn);

        public void DeletePageContent(string bstrPageID, string bstrObjectID, DateTime dateExpectedLastModified = default, bool force = false)
            => _oneNote.DeletePageObject(bstrPageID, bstrObjectID);

        /// <summary>
        /// Only the hierarchy ID is used here; OneNote itself also goes to bstrObjectID on the page
        /// and opens a new window when fNewWindow is set.
        /// </summary>
        public void NavigateTo(string bstrHierarchyObjectID, string bstrObjectID = "", bool fNewWindow = false)
            => _oneNote.NavigateTo(bstrHierarchyObjectID);

        /// <summary>
        /// bstrPageContentObjectID is ignored in this stub, so the link names only the hierarchy
        /// object; OneNote links to the page content object when one is given.
        /// </summary>
        public void GetHyperlinkToObject(string bstrHierarchyID, string bstrPageContentObjectID, out string pbstrHyperlinkOut)
            => pbstrHyperlinkOut = _oneNote.Hyperlink(bstrHierarchyID);

        public IQuickFilingDialog QuickFiling() => new QuickFilingDialog(_oneNote);

        public Windows Windows => new Windows(_oneNote);

        public object COMAddIns => _oneNote.AddIns;
    }

    /// <summary>OneNote's windows: the one window of the running OneNote, active, on the page last navigated to.</summary>
    public class Windows : System.Collections.IEnumerable
    {
        private readonly RunningOneNote _oneNote;
        internal Windows(RunningOneNote oneNote) { _oneNote = oneNote; }
        /// <summary>
        /// A fixed count of 1 here, where OneNote counts its open windows.
        /// </summary>
        public int Count => 1;
        public System.Collections.IEnumerator GetEnumerator() { yield return new Window(_oneNote); }
    }

    public class Window
    {
        private readonly RunningOneNote _oneNote;
        internal Window(RunningOneNote oneNote) { _oneNote = oneNote; }
        public bool Active => true;
        public string CurrentNotebookId => _oneNote.CurrentId("Notebook");
        public string CurrentSectionGroupId => _oneNote.CurrentId("SectionGroup");
        public string CurrentSectionId => _oneNote.CurrentId("Section");
        public string CurrentPageId => _oneNote.CurrentId("Page");
    }
}
