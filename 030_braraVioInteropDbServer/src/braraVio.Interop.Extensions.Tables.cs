// braraVio.Interop.Extensions: the record label and record type of a table as parser requests, and
// a table of a database whose Tables collection is released at once; the ePost filing (077) reads
// them for its selection steps and its search.
using System.Runtime.InteropServices;
using braraVio.Interop.DbServer;

namespace braraVio.Interop.Extensions
{
    public static class TableRequests
    {
        /// <summary>
        /// The table's property ItemExpression when it parses, else the table's first field (a table
        /// without fields gives an empty text).
        /// </summary>
        public static ParserRequest GetRecordLabelPrq(this Table table)
        {
            Parser parser = table.Parent.Parent.Parser;
            string expression = table.Properties.IsItem("ItemExpression") ? table.Properties["ItemExpression"].Value as string : null;
            if (string.IsNullOrEmpty(expression) || parser.CheckExpression(expression, out int _) != -1)
                expression = table.Fields.Count > 0 ? table.Name + "->" + table.Fields[0].Name : "\"\"";
            return parser.CreateRequest(expression, OrgDbCreateRequestEnum.OrgDbCreateRequestClassical);
        }

        /// <summary>
        /// The table's property ItemNamePrq when it parses, else its ItemName as a text, else the
        /// given default.
        /// </summary>
        public static ParserRequest GetRecordTypePrq(this Table table, string defaultValue = "Datensatz")
        {
            Parser parser = table.Parent.Parent.Parser;
            string expression = string.Empty;
            if (table.Properties.IsItem("ItemNamePrq"))
            {
                expression = table.Properties["ItemNamePrq"].Value as string;
                if (parser.CheckExpression(expression, out int _) != -1) expression = string.Empty;
            }
            else if (table.Properties.IsItem("ItemName"))
            {
                expression = "\"" + table.Properties["ItemName"].Value + "\"";
            }

            if (string.IsNullOrEmpty(expression)) expression = "\"" + defaultValue + "\"";
            return parser.CreateRequest(expression, OrgDbCreateRequestEnum.OrgDbCreateRequestClassical);
        }

        /// <summary>
        /// The table of this name; the Tables collection that it is read from is released.
        /// </summary>
        public static Table GetTableWithCleanUp(this Database database, string name)
        {
            Tables tables = database.Tables;
            try
            {
                return tables[name];
            }
            finally
            {
                if (Marshal.IsComObject(tables)) Marshal.ReleaseComObject(tables);
            }
        }
    }
}
