// Stand-in for the running OneNote: its notebooks, section groups, sections and pages, held in
// memory as OneNote's hierarchy XML and kept in the notebook file that the setting (environment
// variable) ONENOTE_NOTEBOOKS names; a page keeps its content (title, outlines) inside its element:
//   <one:Notebooks xmlns:one="http://schemas.microsoft.com/office/onenote/2013/onenote">
//     <one:Notebook name="Kunden" path="C:\Notebooks\Kunden" isCurrentlyViewed="true">
//       <one:Section name="Karteikarten" isCurrentlyViewed="true">
//         <one:Page name="Besprechung" isCurrentlyViewed="true">
//           <one:Title><one:OE><one:T><![CDATA[Besprechung]]></one:T></one:OE></one:Title>
//         </one:Page>
// An element without an ID gets one when the file is read. The object marked isCurrentlyViewed is
// what OneNote's window shows (else the first page); navigating moves the mark. Every change is
// written back to the file at once. A setting that names another file is another OneNote start.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using System.Xml.Linq;

namespace Microsoft.Office.Interop.OneNote
{
    internal sealed partial class RunningOneNote
    {
        public const string NotebooksSetting = "ONENOTE_NOTEBOOKS";
        internal static readonly XNamespace One = "http://schemas.microsoft.com/office/onenote/2013/onenote";
        private static readonly string[] HierarchyLevels = { "Notebooks", "Notebook", "SectionGroup", "Section", "Page" };
        private static readonly object Lock = new object();
        private static RunningOneNote _running;

        private readonly string _file;
        private readonly XDocument _notebooks;

        /// <summary>The objects that navigation went to, in order.</summary>
        internal readonly List<string> Navigations = new List<string>();

        private RunningOneNote(string file)
        {
            _file = file;
            _notebooks = !string.IsNullOrEmpty(file) && File.Exists(file) ? XDocument.Load(file) : new XDocument(new XElement(One + "Notebooks"));
            foreach (var element in _notebooks.Root.Descendants().Where(e => e.Name.Namespace == One && HierarchyLevels.Contains(e.Name.LocalName) && e.Attribute("ID") == null))
                element.SetAttributeValue("ID", NewId());
            foreach (var page in Pages.Where(p => p.Attribute("lastModifiedTime") == null))
                Stamp(page);
        }

        /// <summary>The running OneNote (started on the file that the setting names), which new automation objects attach to.</summary>
        internal static RunningOneNote Attach()
        {
            var file = Environment.GetEnvironmentVariable(NotebooksSetting);
            lock (Lock)
            {
                if (_running != null && string.Equals(_running._file, file, StringComparison.Ordinal)) return _running;
                _running?.ShutDown();
                _running = new RunningOneNote(file);
            }
            _running.StartAddIns();
            return _running;
        }

        private IEnumerable<XElement> Pages => _notebooks.Root.Descendants(One + "Page");

        internal static string NewId() => "{" + Guid.NewGuid().ToString().ToUpperInvariant() + "}{1}{B0}";

        internal static COMException NotFound(string id) => new COMException("The object " + id + " does not exist.", unchecked((int)0x80042014));

        private XElement Find(string id)
            => _notebooks.Root.Descendants().FirstOrDefault(e => e.Name.Namespace == One && (string)e.Attribute("ID") == id) ?? throw NotFound(id);

        private XElement FindPage(string id) => Pages.FirstOrDefault(p => (string)p.Attribute("ID") == id) ?? throw NotFound(id);

        private void Save()
        {
            if (!string.IsNullOrEmpty(_file)) _notebooks.Save(_file);
        }

        private static void Stamp(XElement page)
        {
            var now = DateTime.UtcNow.ToString("yyyy-MM-ddTHH:mm:ss.fffZ", CultureInfo.InvariantCulture);
            if (page.Attribute("dateTime") == null) page.SetAttributeValue("dateTime", now);
            page.SetAttributeValue("lastModifiedTime", now);
        }

        /// <summary>
        /// The hierarchy below the object (all notebooks for none) as far as the scope reaches:
        /// itself, its children, down to the notebooks, the sections or the pages.
        /// </summary>
        internal string Hierarchy(string startId, HierarchyScope scope)
        {
            var start = string.IsNullOrEmpty(startId) ? _notebooks.Root : Find(startId);
            var depth = HierarchyLevels.ToList();
            var deepest = scope == HierarchyScope.hsNotebooks ? "Notebook" : scope == HierarchyScope.hsSections ? "Section" : "Page";
            XElement Copy(XElement e, int level) => new XElement(e.Name, e.Attributes(),
                e.Elements().Where(c => depth.Contains(c.Name.LocalName)
                        && (scope == HierarchyScope.hsChildren ? level == 0 : scope != HierarchyScope.hsSelf && depth.IndexOf(c.Name.LocalName) <= depth.IndexOf(deepest)))
                    .Select(c => Copy(c, level + 1)));
            var copy = Copy(start, 0);
            copy.SetAttributeValue(XNamespace.Xmlns + "one", One.NamespaceName);
            return copy.ToString();
        }

        internal string CreatePage(string sectionId)
        {
            var section = Find(sectionId);
            if (section.Name != One + "Section") throw NotFound(sectionId);
            var page = new XElement(One + "Page", new XAttribute("ID", NewId()), new XAttribute("name", ""), new XAttribute("pageLevel", "1"));
            Stamp(page);
            section.Add(page);
            Save();
            return (string)page.Attribute("ID");
        }

        /// <summary>The page as OneNote gives it: its attributes (ID, name, dates) and its content.</summary>
        internal string PageContent(string pageId)
        {
            var page = FindPage(pageId);
            var content = new XElement(One + "Page", new XAttribute(XNamespace.Xmlns + "one", One.NamespaceName),
                page.Attributes().Where(a => a.Name != "isCurrentlyViewed"), page.Elements());
            return content.ToString();
        }

        /// <summary>
        /// Writes the changes of a page XML (in the 2010 or the 2013 schema): a title replaces the
        /// page's title and gives the page its name; an outline with the objectID of one on the page
        /// replaces it, any other outline is added.
        /// </summary>
        internal void UpdatePage(string changesXml)
        {
            var changes = XElement.Parse(changesXml);
            foreach (var element in changes.DescendantsAndSelf()) element.Name = One + element.Name.LocalName;
            foreach (var declaration in changes.DescendantsAndSelf().SelectMany(e => e.Attributes()).Where(a => a.IsNamespaceDeclaration).ToList()) declaration.Remove();
            var page = FindPage((string)changes.Attribute("ID"));
            var title = changes.Element(One + "Title");
            if (title != null)
            {
                page.Element(One + "Title")?.Remove();
                page.AddFirst(title);
                page.SetAttributeValue("name", PlainText(title));
            }
            foreach (var outline in changes.Elements(One + "Outline"))
            {
                var objectId = (string)outline.Attribute("objectID");
                var existing = objectId == null ? null : page.Elements(One + "Outline").FirstOrDefault(o => (string)o.Attribute("objectID") == objectId);
                if (existing != null) existing.ReplaceWith(outline);
                else
                {
                    outline.SetAttributeValue("objectID", NewId());
                    page.Add(outline);
                }
            }
            Stamp(page);
            Save();
        }

        internal void DeletePageObject(string pageId, string objectId)
        {
            var element = FindPage(pageId).Descendants().FirstOrDefault(e => (string)e.Attribute("objectID") == objectId) ?? throw NotFound(objectId);
            element.Remove();
            Stamp(FindPage(pageId));
            Save();
        }

        /// <summary>The text of a page element, without the HTML of its runs.</summary>
        internal static string PlainText(XElement element)
            => Regex.Replace(string.Join(" ", element.Descendants(One + "T").Select(t => t.Value)), "<[^>]*>", "").Trim();

        /// <summary>Navigation shows the object: it and the objects above it become the current ones.</summary>
        internal void NavigateTo(string id)
        {
            var target = Find(id);
            foreach (var viewed in _notebooks.Root.Descendants().Where(e => e.Attribute("isCurrentlyViewed") != null)) viewed.SetAttributeValue("isCurrentlyViewed", null);
            foreach (var shown in target.AncestorsAndSelf().Where(e => e.Parent != null)) shown.SetAttributeValue("isCurrentlyViewed", "true");
            Navigations.Add(id);
            Save();
        }

        /// <summary>The ID of the notebook, section group, section or page that the window shows.</summary>
        internal string CurrentId(string level)
        {
            var viewed = _notebooks.Root.Descendants(One + level).FirstOrDefault(e => (string)e.Attribute("isCurrentlyViewed") == "true")
                ?? (level == "Page" ? Pages.FirstOrDefault() : null);
            return viewed == null ? "" : (string)viewed.Attribute("ID");
        }

        /// <summary>A link that opens the object in OneNote: the section file and, for a page, its title and IDs.</summary>
        internal string Hyperlink(string id)
        {
            var target = Find(id);
            var section = target.AncestorsAndSelf(One + "Section").FirstOrDefault();
            var notebook = target.AncestorsAndSelf(One + "Notebook").FirstOrDefault();
            var folder = (string)notebook?.Attribute("path") ?? (string)notebook?.Attribute("name") ?? "";
            var link = "onenote:///" + (folder + "/" + (string)section?.Attribute("name") + ".one").Replace('\\', '/').Replace(" ", "%20") + "#";
            if (target.Name == One + "Page") link += ((string)target.Attribute("name")).Replace(" ", "%20") + "&";
            link += "section-id=" + (string)section?.Attribute("ID");
            if (target.Name == One + "Page") link += "&page-id=" + id;
            return link + "&end";
        }

        /// <summary>A section named by its ID, its name, or notebook/section.</summary>
        internal string SectionNamed(string name)
        {
            var section = _notebooks.Root.Descendants(One + "Section").FirstOrDefault(s =>
                (string)s.Attribute("ID") == name || string.Equals((string)s.Attribute("name"), name, StringComparison.OrdinalIgnoreCase)
                || string.Equals((string)s.Ancestors(One + "Notebook").FirstOrDefault()?.Attribute("name") + "/" + (string)s.Attribute("name"), name, StringComparison.OrdinalIgnoreCase));
            return (string)section?.Attribute("ID");
        }
    }
}
