/*
 * Two plain data holders for mail addressing. UserNameFullname pairs a name with a full name, both
 * starting empty. EMailAddress ties an address to the record it came from (table and record oid)
 * and, optionally, to a contact. Every member of EMailAddress is fixed at construction except
 * IsSent.
 */
using System.Windows;
using braraVio.Interop.DbServer;
using log4net;

namespace braraVio.Components.HTMLEMails.GUI
{
    public class UserNameFullname
    {
        public UserNameFullname()
        {
            Name = "";
            Fullname = "";
        }

        public string Name { get; set; }
        public string Fullname { get; set; }
    }

    public class EMailAddress
    {
        public EMailAddress()
        {
            Email = "";
            AddressID = "";
            AddressName = "";
            ContactID = "";
            ContactName = "";
            TableName = "";
            RecordOid = "";
        }

        /// <summary>
        /// The contact fields default to empty strings, so addresses without a contact need only
        /// five arguments. IsSent starts false.
        /// </summary>
        public EMailAddress(string email, string addressID, string addressName, string tableName, string recordOid, string contactID = "", string contactName ="")
        {
            Email = email;
            AddressID = addressID;
            AddressName = addressName;
            ContactID = contactID; 
            ContactName = contactName;
            TableName = tableName;
            RecordOid = recordOid;
            IsSent = false;
        }

        public string Email { get; }
        public string AddressID { get; }
        public string AddressName { get; }
        public string ContactID { get; }
        public string ContactName { get; }
        public string TableName { get; }
        public string RecordOid { get; }
        /// <summary>
        /// The only settable member, so a sent flag can be recorded while the address data stays
        /// unchanged.
        /// </summary>
        public bool IsSent { get; set; }
    }
}
