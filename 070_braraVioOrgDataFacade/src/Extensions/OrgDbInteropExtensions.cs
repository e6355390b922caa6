/*
 * Exposes DbServer interop members as extension methods on Indexes, Index, Table and Field,
 * including the get_/set_ accessor pairs for the filter, default-value and save-check parser
 * requests.
 */
using System;
using braraVio.Interop.DbServer;

namespace braraVio.OrgDataFacade.Extensions
{
    public static class OrgDbInteropExtensions
    {
        public static Index ActiveIndex(this Indexes self)
        {
            return self.ActiveIndex;
        }

        public static ParserRequest FilterParserRequest(this Table self)
        {
            return self.get_FilterPrq();
        }

        /// <summary>
        /// A null or empty RecordOid gives Guid.Empty; any other text must be a valid Guid, or
        /// Guid.Parse throws FormatException.
        /// </summary>
        public static Guid ObjectId(this Table self)
        {
            if (string.IsNullOrEmpty(self.RecordOid))
            {
                return Guid.Empty;
            }
            return Guid.Parse(self.RecordOid);
        }

        public static ParserRequest ParserRequest(this Index self)
        {
            return self.ParserRequest;
        }

        public static void SetFilterParserRequest(this Table self, string expression)
        {
            self.set_FilterPrq(expression);
        }

        public static ParserRequest DefaultValueParserRequest(this Field self)
        {
            return self.get_DefaultValuePrq();
        }

        /// <summary>
        /// Assigns the interop Record property directly; no type check is made on value here.
        /// </summary>
        public static void SetRecord(this Table self, object value)
        { 
            self.Record = value;
        }

        public static ParserRequest SaveCheckParserRequest(this Field self)
        {
            return self.get_SaveCheckPrq();
        }
    }
}
