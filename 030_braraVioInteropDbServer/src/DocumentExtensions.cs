// The parameterized property Document.DefaultExtension, which C# declares as an indexer: the
// C# callers (035, 110) ask for it as get_DefaultExtension(), the accessor that the type library
// gives it.
namespace braraVio.Interop.DbServer
{
    public static class DocumentExtensions
    {
        public static string get_DefaultExtension(this Document document, OrgDbDocSaveAsEnum Options = OrgDbDocSaveAsEnum.ORGDB_DOCSAVEAS_FILE)
        {
            return document[Options];
        }
    }
}
