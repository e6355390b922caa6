/*
 * Exception for failed database operations; every constructor turns a caught exception into
 * message text only and does not keep it as InnerException.
 */
using System;

namespace braraVio.OrgDataFacade.Diagnostics
{
    public class OrgDbDataException : Exception
    {
        public OrgDbDataException() : base("An operation on the OrgDb has FAILED!")
        {
        }

        public OrgDbDataException(Exception ex)
            : base($"{ex.GetType().Name} was thrown with message:\n{ex.Message}")
        {
        }

        /// <summary>
        /// For a FormatException with op 'Save', field 'Datum' and table 'Aktivitaeten', the
        /// message reads "FormatException was thrown [op='Save' | field='Datum' |
        /// table='Aktivitaeten']" followed by the original message; the three values also stay
        /// available as properties.
        /// </summary>
        public OrgDbDataException(Exception ex, string operation, string fieldName, string tableName)
            : base(string.Format("{0} was thrown [op='{1}' | field='{2}' | table='{3}']\n Original message:\n{4}", ex.GetType().Name, operation, fieldName, tableName, ex.Message))
        {
            this.FieldName = fieldName;
            this.Operation = operation;
            this.TableName = tableName;
        }

        public string FieldName { get; set; }

        public string Operation { get; set; }

        public string TableName { get; set; }
    }
}
