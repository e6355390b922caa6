/*
 * Identifies a record by table name and id or oid, with optional workspace and workspace group
 * names. Equality, the == and != operators and the hash use only the id and the table name, so the
 * workspace names never affect comparison. A shared instance with two empty strings serves as the
 * empty link.
 */
namespace braraVio.CRM.Model
{
    using System;

    /// <summary>
    /// This class provides all needed informations for opening a record within
    /// braravio. The WorkspaceGroupName and the WorkspaceName are optional values.
    /// </summary>
    public class RecordLink : IEquatable<RecordLink>
    {
        /// <summary>
        /// Goes through the overloaded ==, so any link whose id and table are both empty strings
        /// counts as empty, not only the shared instance.
        /// </summary>
        public bool IsEmpty { get { return this == _empty; } }
        public static RecordLink EmptyRecordLink { get { return _empty; } }

        public string TableName { get; private set; }
        public string RecordIdOrOid { get; private set; }
        public string WorkspaceName { get; set; }
        public string WorkspaceGroupName { get; set; }

        public RecordLink(string recordIdOrOid, string recordTable)
        {
            this.RecordIdOrOid = recordIdOrOid;
            this.TableName = recordTable;
        }

        public RecordLink(string recordIdOrOid, string recordTable, string workspaceName)
            : this(recordIdOrOid, recordTable)
        {
            this.WorkspaceName = workspaceName;
        }

        public RecordLink(string recordIdOrOid, string recordTable, string workspace, string workspaceGroupName)
            : this(recordIdOrOid, recordTable, workspace)
        {
            this.WorkspaceGroupName = workspaceGroupName;
        }

        /// <summary>
        /// Null goes to base.Equals, which returns false. A non-RecordLink becomes null through the
        /// cast and also yields false.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return base.Equals(obj);
            }

            var otherObj = obj as RecordLink;
            return Equals(otherObj);
        }

        /// <summary>
        /// Hashes the joined strings, so equal links always share a hash. Different pairs such as
        /// ("ab","c") and ("a","bc") collide.
        /// </summary>
        public override int GetHashCode()
        {
            return (this.RecordIdOrOid + this.TableName).GetHashCode();
        }

        public bool Equals(RecordLink other)
        {
            if (other == null)
            {
                return false;
            }

            return this.RecordIdOrOid == other.RecordIdOrOid
                && this.TableName == other.TableName;
        }

        /// <summary>
        /// ReferenceEquals makes two nulls equal. The casts to object keep the null checks from
        /// calling this operator again.
        /// </summary>
        public static bool operator ==(RecordLink leftHandValue, RecordLink rightHandValue)
        {
            if (object.ReferenceEquals(leftHandValue, rightHandValue))
            {
                return true;
            }
            if (((object)leftHandValue == null) || ((object)rightHandValue == null))
            {
                return false;
            }

            return leftHandValue.Equals(rightHandValue);
        }

        public static bool operator !=(RecordLink leftHandValue, RecordLink rightHandValue)
        {
            return !(leftHandValue == rightHandValue);
        }

        public int CompareTo(object obj)
        {
            // Null and non-RecordLink arguments are rejected with argument exceptions before any
            // comparison.
            if (obj == null)
            {
                throw new ArgumentNullException("obj");
            }

            var recordLink = obj as RecordLink;
            if (recordLink == null)
            {
                throw new ArgumentException("Argument \"obj\" must be of type " + GetType().Name, "obj");
            }

            return CompareTo(recordLink);
        }

        /// <summary>
        /// Table name first, then the id, for example "CU_File&amp;123".
        /// </summary>
        public override string ToString()
        {
            return this.TableName + "&" + this.RecordIdOrOid;
        }

        /// <summary>
        /// Created once, at type initialization. EmptyRecordLink always returns this same instance.
        /// </summary>
        private static RecordLink _empty = new RecordLink(String.Empty, String.Empty);
    }
}
