using System.Collections.Generic;
using System.Linq;

namespace braraVio.CRM.Attributes
{
	/// <summary>
	/// Represents an object that stores results of importing or exporting attributes.
	/// </summary>
	public class Results
	{

		/// <summary>
		/// Gets or sets a list of failed record IDs.
		/// </summary>
		public FailedAttribute FailedAttributeRecords;

		/// <summary>
		/// Gets or sets number of attributes added.
		/// </summary>
		public int AddedCount;

		/// <summary>
		/// Gets or sets number of attributes updated.
		/// </summary>
		public int UpdatedCount;

		/// <summary>
		/// Gets or sets number of attributes deleted.
		/// </summary>
		public int DeletetCount;

		/// <summary>
		/// Gets or sets a list failed attribute values.
		/// </summary>
		public IList<FailedAttribute> FailedAttributeList = new List<FailedAttribute>();

        /// <summary>
        /// FailedAttributeRecords is a struct field, so it starts with a null list. Creating the
        /// list here lets Merge and AddResults read Count and Concat without a null check.
        /// </summary>
        public Results()
        {
            FailedAttributeRecords.FailedRecords = new List<string>();
        }

        /// <summary>
        /// Value type: assigning or adding it to a list copies the struct. The copy still points at
        /// the same FailedRecords list instance.
        /// </summary>
        public struct FailedAttribute
        {
            public string AttributeValue;
            public IList<string> FailedRecords;
        }

        /// <summary>
        /// Merges the specified results into this instance.
        /// </summary>
        /// <param name="results">The results to be merged to this instance.</param>
        public void Merge(Results results)
		{
			AddedCount += results.AddedCount;
			UpdatedCount += results.UpdatedCount;
			DeletetCount += results.DeletetCount;

			// Builds a new list, so a list the caller obtained from FailedAttributeList before the
			// merge is not modified.
			FailedAttributeList = FailedAttributeList.Concat(results.FailedAttributeList).ToList();

            // Counts are summed and both failure lists are appended in order. Duplicates are kept,
            // not merged.
            if (results.FailedAttributeRecords.FailedRecords.Count > 0 || !string.IsNullOrEmpty(results.FailedAttributeRecords.AttributeValue))
            {
                FailedAttributeList.Add(results.FailedAttributeRecords);
            }
        }

        /// <summary>
        /// Adds the specified results to this instance.
        /// Normaly for accumulation of failed records.
        /// </summary>
        /// <param name="results">The results to be added to this instance.</param>
        public void AddResults(Results results)
        {
            // Unlike Merge, this leaves FailedAttributeList alone and pools only the loose failed
            // record IDs. The AttributeValue of the incoming record is dropped.
            AddedCount += results.AddedCount;
            UpdatedCount += results.UpdatedCount;
            DeletetCount += results.DeletetCount;

            // Concat reads both lists, so results must also have been built by the Results
            // constructor. With a default struct its FailedRecords is null and this throws.
            var concatFailedAttributeRecords = FailedAttributeRecords.FailedRecords.Concat(results.FailedAttributeRecords.FailedRecords).ToList();
            // Assigning through the field writes into this instance's own struct, not a copy, so
            // the new list sticks.
            FailedAttributeRecords.FailedRecords = concatFailedAttributeRecords; 
        }

    }
}
