/*
 * Reads document metadata for one record from a SQL Server database. For each requested field
 * name, it looks up the document OID stored in that field of the given table and returns the
 * matching document rows as DocumentProperty objects. One connection is created in the
 * constructor, opened at the start of each GetDocumentPropertyList call and closed in its finally
 * block. Errors are not thrown; they are added to the list as an entry with ExceptionOccurred set.
 */
using braraVio.Interop.DbServer;
using braraVio.Preview.Resources.Localization;

using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Reflection;
using log4net;

namespace braraVio.Preview.ExternalDocuments
{
    public class ExternalDocumentProvider
    {
        private static readonly ILog _log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        private readonly SqlConnection _sqlConnection;

        public ExternalDocumentProvider(String connectionString)
        {
            _sqlConnection = new SqlConnection(connectionString);
        }

        public List<DocumentProperty> GetDocumentPropertyList(String recOid, List<String> fields, String table)
        {
            var documentPropertyList = new List<DocumentProperty>();
            try
            {
                SqlDataReader reader = null;
                String query = "";
                _sqlConnection.Open();
                if (_log.IsInfoEnabled)
                {
                    _log.Info("Sql connection established");
                }
                foreach (String fieldName in fields)
                {
                    // The subquery reads the field's value for the record and uses it as DocOid,
                    // so a field holding no matching OID adds no rows for that field.
                    query = String.Format("select DocType, DocLink, DocCreationTime, DocModificationTime  from __Org_Documents where DocOid = (select {0} from {1} where __Org_RecordOID = @recOid) ", fieldName, table);
                    var com = new SqlCommand(query, _sqlConnection);
                    // A null record OID is sent as an empty string.
                    com.Parameters.AddWithValue("@recOid", recOid ?? String.Empty);
                    reader = com.ExecuteReader();
                    while (reader.Read())
                    {
                        var type = (OrgDbDocTypesEnum) Convert.ToInt16(reader[0]);
                        var docLink = reader[1].ToString();
                        Boolean docLinkIsFile = false;
                        // Only linked rows with a non-blank link are parsed as a URI. A link that
                        // is not an absolute URI makes the Uri constructor throw, which ends the
                        // whole read in the catch block.
                        if (type == OrgDbDocTypesEnum.OrgDbDocTypeLinked && !String.IsNullOrWhiteSpace(docLink))
                        {
                            var uri = new Uri(docLink);
                            docLinkIsFile = uri.IsFile;
                        }
                        var documentProperty = new DocumentProperty
                        {
                            IsLinked = type == OrgDbDocTypesEnum.OrgDbDocTypeLinked,
                            FilePath = docLink,
                            CreationTime = Convert.ToDateTime(reader[2]),
                            ModificationTime = Convert.ToDateTime(reader[3]),
                            FieldName = fieldName,
                            ExceptionOccurred = false,
                            IsUrl = !docLinkIsFile
                        };
                        documentPropertyList.Add(documentProperty);
                    }
                    // Each reader is closed before the next field's command runs on the same
                    // connection.
                    reader.Close();
                }
                if (_log.IsInfoEnabled)
                {
                    _log.InfoFormat("Query {0} processed", query);
                }
                if (_log.IsInfoEnabled)
                {
                    _log.Info("Sql connection disconnected");
                }
                return documentPropertyList;
            }
            catch (Exception ex)
            {
                if (_log.IsErrorEnabled)
                {
                    _log.Error(ex.ToString());
                }
                // The error entry is added after any rows already read, so callers must check
                // ExceptionOccurred on the entries rather than expect an empty list.
                var errorProperty = new DocumentProperty
                {
                    ExceptionOccurred = true,
                    Exception = ex
                };
                documentPropertyList.Add(errorProperty);
                return documentPropertyList;
            }
            finally
            {
                _sqlConnection.Close();
            }
        }
    }
}
