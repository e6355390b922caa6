/*
 * Identifies a record by id and table name, and carries a description and display name for showing
 * it. Equality, hashing and the == and != operators use only the id and table, while ordering uses
 * only Description. Two links can therefore be equal and still compare as non-zero.
 */
using System;
using System.ComponentModel;
 
namespace braraVio.AddOns.TaskManager.Model
{
    [Serializable]
    public class RecordLink : IEquatable<RecordLink>, IComparable<RecordLink>, IComparable
    {
        /// <summary>
        /// A shared instance with all four fields empty, returned by EmptyRecordLink.
        /// </summary>
        private static RecordLink _empty = new RecordLink(string.Empty, string.Empty, string.Empty, string.Empty);
 
        public RecordLink(string recordIdOrOid, string recordTable, string recordDescription, string recordDisplayName)
        {
            RecordIdOrOid = recordIdOrOid;
            TableName = recordTable;
            Description = recordDescription;
            // A null or empty display name falls back to the table name. For example, ("7",
            // "Orders", "x", "") gives DisplayName "Orders".
            if (!string.IsNullOrEmpty(recordDisplayName))
            {
                DisplayName = recordDisplayName;
            }
            else
            {
                DisplayName = recordTable;
            }
        }
 
        /// <summary>
        /// Uses ==, which falls through to value equality, so any link with an empty id and an
        /// empty table counts as empty, not only the shared instance.
        /// </summary>
        public bool IsEmpty { get { return this == _empty; } }
 
        // Gets the really Empty (===) RecordLink
        public static RecordLink EmptyRecordLink { get { return _empty; } }
 
        public string TableName { get; private set; }
 
        public string RecordIdOrOid { get; private set; }

        public string Description { get; private set; }

        public string DisplayName { get; private set; }

        #region IEquatable<RecordLink> Members

        public override bool Equals(object obj)
        {
            if (obj is null)
            {
                return base.Equals(obj);
            }

            var hyperLink = obj as RecordLink;
            return Equals(hyperLink);
        }
 
        public override int GetHashCode()
        {
            // Concatenating id and table keeps hashing consistent with Equals. Different pairs
            // such as "1"+"23" and "12"+"3" share a hash, which hashing allows.
            return (RecordIdOrOid + TableName).GetHashCode();
        }

        public bool Equals(RecordLink other)
        {
            if (other is null)
            {
                return false;
            }
            return RecordIdOrOid == other.RecordIdOrOid && TableName == other.TableName;
        }

        public static bool operator ==(RecordLink leftHandValue, RecordLink rightHandValue)
        {
            // ReferenceEquals and the is-null checks avoid calling this operator again, which
            // would recurse without end.
            if (ReferenceEquals(leftHandValue, rightHandValue))
            {
                return true;
            }

            if ((leftHandValue is null) || (rightHandValue is null))
            {
                return false;
            }

            return leftHandValue.Equals(rightHandValue);
        }
 
        public static bool operator !=(RecordLink leftHandValue, RecordLink rightHandValue)
        {
            return !(leftHandValue == rightHandValue);
        }

        #endregion

        #region IComparable<RecordLink> Members

        public int CompareTo(RecordLink other)
        {
            if (other == null)
            {
                throw new ArgumentNullException("other");
            }

            // String.CompareTo compares culture-sensitively, and a null Description on this link
            // throws NullReferenceException.
            return this.Description.CompareTo(other.Description);
        }
        #endregion

        #region IComparable Members

        public int CompareTo(object obj)
        {
            if (obj == null)
            {
                throw new ArgumentNullException("obj");
            }

            var other = obj as RecordLink;
            // This == is the overloaded operator, and it is true when the as-cast failed, so an
            // argument that is not a RecordLink raises ArgumentException.
            if (other == (RecordLink)null)
            {
                throw new ArgumentException("Argument \"obj\" must be of type " + GetType().Name, "obj");
            }
            return CompareTo(other);
        }
        #endregion

        public override string ToString()
        {
            return Description;
        }
    }
}
