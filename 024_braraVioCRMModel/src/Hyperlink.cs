using System;

namespace braraVio.CRM.Model
{
    public class Hyperlink
    {
        public string Table { get; private set; }
        public string IdOid { get; private set; }
        public string Description { get; set; }
        public string WsGroup { get; set; }
        public string Workspace { get; set; }

        public Hyperlink(string table, string idOid, string description)
        {
            this.Table = table;
            this.IdOid = idOid;
            this.Description = description;
        }

        /// <summary>
        /// Builds an HTML anchor for the braravio protocol, e.g. Table=CU_File&amp;OID=... plus
        /// optional WSG and WS parameters.
        /// </summary>
        public string GetBraraVioUrl()
        {
            string hyperlinkFormat = "<a href=\"braravio://braravio/?{0}\">{1}</a>";
            try
            {
                // Strips braces only from a 38-character value that starts with '{' and ends with
                // '}', keeping the 36 inner characters. Any other value, including a bare
                // 36-character GUID, passes unchanged. A null IdOid throws here, and the catch
                // rethrows it.
                var oid = (this.IdOid.Length == 38 && this.IdOid.StartsWith("{") && this.IdOid.EndsWith("}")) ? this.IdOid.Substring(1, 36) : this.IdOid;
                string urlString = "Table=" + this.Table + "&OID=" + oid;
                // WSG and WS are each appended only when set, in that order, for example
                // Table=T&OID=x&WSG=G&WS=W.
                if (!String.IsNullOrEmpty(this.WsGroup))
                {
                    urlString += "&WSG=" + this.WsGroup;
                }
                if (!String.IsNullOrEmpty(this.Workspace))
                {
                    urlString += "&WS=" + this.Workspace;
                }
                return String.Format(hyperlinkFormat, urlString, this.Description);
            }
            catch
            {
                throw;
            }
        }

        public static string GetEmail(string email)
        {
            // The placeholder appears twice, so the address is both the mailto target and the link
            // text.
            const string format = "<a href=\"mailto:{0}\">{0}</a>";
            return String.Format(format, email);
        }

        public static string GetUrl(string url)
        {
            const string format = "<a href=\"{0}\">{0}</a>";
            return String.Format(format, url);
        }
    }
}
