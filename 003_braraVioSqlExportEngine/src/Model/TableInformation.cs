using System;
using System.Collections.Generic;

namespace braraVio.SqlExport.Engine.Model
{
    /// <summary>
    /// Describes the information on a specific database table.
    /// </summary>
    public class TableInformation
    {
        #region ValueTypes
        /// <summary>
        /// The members come in pairs of aliases, so there are only two distinct cycles. FIRST and
        /// ONE are 0, and TWO and LAST are 1. MAX and SIZE are both 2, so SIZE is the cycle count
        /// used to size the per-cycle arrays.
        /// </summary>
        public enum TransformationCycleEnum
        {
            /// <summary>
            /// Cycle indices start at 0 because each value is cast straight to an array index.
            /// </summary>
            TRANSFORMATION_CYCLE_FIRST = 0,
            TRANSFORMATION_CYCLE_ONE = TRANSFORMATION_CYCLE_FIRST,
            TRANSFORMATION_CYCLE_TWO,
            /// <summary>
            /// MAX must stay directly after the last real cycle so that its value equals the number
            /// of cycles. A cycle inserted after MAX would lie outside the arrays.
            /// </summary>
            TRANSFORMATION_CYCLE_MAX,
            TRANSFORMATION_CYCLE_LAST = TRANSFORMATION_CYCLE_TWO,
            TRANSFORMATION_CYCLE_SECOND = TRANSFORMATION_CYCLE_TWO,
            /// <summary>
            /// This is used as an array length, so it must be one more than LAST. With LAST = 1
            /// that gives 2.
            /// </summary>
            TRANSFORMATION_CYCLE_SIZE = TRANSFORMATION_CYCLE_MAX
        } ;
        #endregion

        #region Fields
        /// <summary>
        /// A flattened set of field type information which should be added to the SQL table.
        /// <para>The information is provided per transformation cycle.</para>
        /// </summary>
        private readonly IDictionary<string, string>[] _dictAddFieldTypes = new IDictionary<string, string>[(int)TransformationCycleEnum.TRANSFORMATION_CYCLE_SIZE];

        /// <summary>
        /// A flattened set of field default value information which should be added to the SQL table.
        /// <para>The information is provided per transformation cycle.</para>
        /// </summary>
        private readonly IDictionary<string, string>[] _dictAddFieldDefaults = new IDictionary<string, string>[(int)TransformationCycleEnum.TRANSFORMATION_CYCLE_SIZE];

        /// <summary>
        /// A flattened set of field default value information, which were already defined for the SQL table.
        /// <para>This is helpful when changing existing field types w/o losing any SQL constants.</para>
        /// </summary>
        private IDictionary<string, string> _dictExistingFieldDefaults;

        /// <summary>
        /// A flattened set of field information which shall be dropped from the database.
        /// <para>The information is provided per transformation cycle.</para>
        /// </summary>
        private readonly IDictionary<string, string>[] _dictDropFields = new IDictionary<string, string>[(int)TransformationCycleEnum.TRANSFORMATION_CYCLE_SIZE];

        /// <summary>
        /// A flattened set of field information which shall be renamed.
        /// <para>The information is provided per transformation cycle.</para>
        /// </summary>
        private readonly IDictionary<string, string>[] _dictRenameFields = new IDictionary<string, string>[(int)TransformationCycleEnum.TRANSFORMATION_CYCLE_SIZE];

        /// <summary>
        /// Field dictionary; Key = field key oid, Value = Sql-Name field names.
        /// </summary>
        private IDictionary<string, string> _fieldsDictionary;

        /// <summary>
        /// Index dictionary; Key = index oid prefixed static with 'IPO/' tag for each custom index,
        /// Value = index source expression.
        /// </summary>
        private IDictionary<string, string> _indexesDictionary;

        /// <summary>
        /// Detailed index information dictionary; Key = index name, Value = index information
        /// </summary>
        private IDictionary<string, IndexInformation> _indexesInformation;

        /// <summary>
        /// Trigger dictionary; Key = trigger oid prefixed static with 'TID/' tag for each trigger,
        /// Value = trigger source expression.
        /// </summary>
        private IDictionary<string, string> _triggersDictionary;

        /// <summary>
        /// New trigger dictionary; Key = trigger oid prefixed static with 'TID/' tag for each trigger,
        /// Value = trigger source expression.
        /// </summary>
        private IDictionary<string, string> _newTriggersDictionary;

        /// <summary>
        /// Index dictionary; Key = index oid prefixed static with 'IPO/' tag for each one field index,
        /// Value = index source expression.
        /// </summary>
        private IDictionary<string, IndexInformation> _oneFieldIndexesDictionary;

        /// <summary>
        /// Index dictionary; Key = index oid prefixed static with 'IPO/' tag for each redundant field index,
        /// Value = index source expression.
        /// </summary>
        private IDictionary<string, IndexInformation> _redundantFieldIndexesDictionary;
        #endregion

        #region Constructors
        /// <summary>
        /// Initializes a new instance of the <see cref="TableInformation"/> class.
        /// </summary>
        /// <param name="name">The name.</param>
        /// <param name="displayName">The display name.</param>
        public TableInformation(string name, string displayName)
        {
            // This constructor leaves ExpectedRecords at 0. ExpectedRecords has no setter, so a
            // table built here always reports 0 expected records for the export time estimate.
            this.DisplayName = displayName;
            this.Name = name;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableInformation"/> class.
        /// </summary>
        /// <param name="name">The name.</param>
        /// <param name="displayName">The display name.</param>
        /// <param name="expectedRecords">The expected records.</param>
        public TableInformation(string name, string displayName, int expectedRecords)
        {
            // Use this overload when a record count is known. ExpectedRecords is get-only and can
            // be set nowhere else.
            this.DisplayName = displayName;
            this.Name = name;
            this.ExpectedRecords = expectedRecords;
        } 
        #endregion

        #region Properties
        /// <summary>
        /// Gets or sets the name of the Entity where the cascading update commands are set (indexer, affecting field).
        /// </summary>
        public string CascadingUpdateCommands { get; set; }

        public string DestFieldNames { get; set; }

        /// <summary>
        /// Gets the display name.
        /// </summary>
        /// <value>The display name.</value>
        public string DisplayName { get; }

        /// <summary>
        /// Gets the expected records, this information is used for estimating the export duration.
        /// </summary>
        /// <value>The expected records.</value>
        public int ExpectedRecords { get; }

        /// <summary>
        /// Gets or sets a value indicating whether the content of this table shall be exported even if the
        /// checksums remain the same; this forces all indexes with old status (no longer contained in metadata)
        /// to be dropped and all still existing indexes to be rebuilded. 
        /// </summary>
        /// <value><c>true</c> if [force rebuild indexes]; otherwise, <c>false</c>.</value>
        public bool ForceRebuildIndexes { get; set; }

        /// <summary>
        /// Gets or sets the a value indicating whether the import/target table already exists in the target database
        /// <para>
        /// if <c>false</c> then the table will be created, otherwise it wil be adapted.
        /// </para>
        /// </summary>
        /// <value><c>true</c> if [table exists]; otherwise, <c>false</c>.</value>
        public bool ImportTableExists { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the table shall be imported as a view instead.
        /// </summary>
        /// <value><c>true</c> if [import view]; otherwise, <c>false</c>.</value>
        public bool ImportView { get; set; }

        /// <summary>
        /// Gets the source table name.
        /// </summary>
        /// <value>The name.</value>
        public string Name { get; }

        /// <summary>
        /// Gets or sets the object oid.
        /// </summary>
        /// <value>The object oid.</value>
        public string Oid { get; set; }

        /// <summary>
        /// Gets the parsed object id.
        /// </summary>
        /// <value>The object id.</value>
        public Guid ObjectId
        {
            // The Guid is parsed again on every read; it is not cached. A later change to Oid is
            // seen on the next read.
            get
            {
                // A null or empty Oid is treated as "no object" and yields Guid.Empty rather than
                // an exception.
                if (!string.IsNullOrEmpty(this.Oid))
                {
                    // Any other Oid must be in a Guid format that Guid.Parse accepts. Otherwise
                    // this getter throws a FormatException.
                    return Guid.Parse(this.Oid);
                }
                return Guid.Empty;
            }
        }

        /// <summary>
        /// Gets or sets the name of the Entity where the redundant trigger commands are set (indexer, affecting field).
        /// </summary>
        public string RedundantTriggerCommands { get; set; }

        /// <summary>
        /// Gets or sets the name of the Entity where the redundant update commands are set (indexer, affecting field).
        /// </summary>
        public string RedundantUpdateCommands { get; set; }

        /// <summary>
        /// Gets or sets the name of the Entity where the redundant update conditions are set (indexer, affecting field).
        /// </summary>
        public string RedundantUpdateConditions { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the indicated table (<see cref="DisplayName"/>) is
        /// reusing an already existing foreign table (instead of being an owner itself). 
        /// </summary>
        /// <value><c>true</c> if [reuse table]; otherwise, <c>false</c>.</value>
        public bool ReuseTable { get; set; }

        /// <summary>
        /// Gets or sets the name of the source table; this is the original table name which is being renamed
        /// in case the source table itself couldn't be adapted/created properly.
        /// </summary>
        /// <value>The name of the source table.</value>
        public string SourceTableName { get; set; }

        /// <summary>
        /// Gets or sets the source field names. comma separated source field names (not oid's!).
        /// these are db names.
        /// </summary>
        public string SourceFieldNames { get; set; }

        /// <summary>
        /// Gets a dictionary which provides field information for appending or exchanging fields; Key =
        /// field oid, Value = Sql-Name field name.
        /// </summary>
        public IDictionary<string, string> FieldsDictionary
        {
            // The dictionary is created lazily, so this getter never returns null. Assigning null
            // through the setter resets it, and the next read returns a new empty dictionary. The
            // same pattern holds for the other dictionary properties below.
            get { return _fieldsDictionary ?? (_fieldsDictionary = new Dictionary<string, string>()); }
            set { _fieldsDictionary = value; }
        }

        /// <summary>
        /// Gets the indexes information, which are provided in detail for an index.
        /// <para>The index name is used as the dictionary key.</para>
        /// </summary>
        /// <value>The indexes information.</value>
        public IDictionary<string, IndexInformation> IndexesInformation
        {
            // Lazily created like FieldsDictionary. Keys are index names, so adding two indexes
            // with the same name to the same table throws from Dictionary.Add.
            get { return _indexesInformation ?? (_indexesInformation = new Dictionary<string, IndexInformation>()); }
            set { _indexesInformation = value; }
        }

        /// <summary>
        /// Gets a dictionary which provides information on all indexes which shall be exported; Key =
        /// index oid, Value = source SQL expression.
        /// </summary>
        public IDictionary<string, string> IndexesDictionary
        {
            get { return _indexesDictionary ?? (_indexesDictionary = new Dictionary<string, string>()); }
            set { _indexesDictionary = value; }
        }

        /// <summary>
        /// Gets a dictionary which provides information on all triggers which shall be exported; Key =
        /// trigger oid, Value = source SQL expression.
        /// </summary>
        public IDictionary<string, string> TriggersDictionary
        {
            // Lazily created; never null on read.
            get { return _triggersDictionary ?? (_triggersDictionary = new Dictionary<string, string>()); }
            set { _triggersDictionary = value; }
        }

        /// <summary>
        /// Gets a dictionary which provides information on all new triggers which shall be exported; Key =
        /// trigger oid, Value = source SQL expression.
        /// </summary>
        public IDictionary<string, string> NewTriggersDictionary
        {
            // Lazily created and kept apart from TriggersDictionary.
            get { return _newTriggersDictionary ?? (_newTriggersDictionary = new Dictionary<string, string>()); }
            set { _newTriggersDictionary = value; }
        }

        /// <summary>
        /// Gets a dictionary which provides information on all one field indexes which shall be exported; Key
        /// = field oid, Value = one field index source SQL expression.
        /// </summary>
        public IDictionary<string, IndexInformation> OneFieldIndexesDictionary
        {
            // Lazily created; never null on read.
            get { return _oneFieldIndexesDictionary ?? (_oneFieldIndexesDictionary = new Dictionary<string, IndexInformation>()); }
            set { _oneFieldIndexesDictionary = value; }
        }

        /// <summary>
        /// Gets a dictionary which provides information on all redundant field indexes which shall be
        /// exported; Key = redundant index oid, Value = information object.
        /// </summary>
        public IDictionary<string, IndexInformation> RedundantFieldIndexesDictionary
        {
            // Lazily created; never null on read.
            get { return _redundantFieldIndexesDictionary ?? (_redundantFieldIndexesDictionary = new Dictionary<string, IndexInformation>()); }
            set { _redundantFieldIndexesDictionary = value; }
        }
        #endregion

        #region Public methods
        /// <summary>
        /// Gets a dictionary which provides field type information for appending fields; Key =
        /// field sql name, Value = sql field type expression.
        /// </summary>
        /// <param name="cycle">The transformation cycle.</param>
        /// <returns>A dictionary.</returns>
        public IDictionary<string, string> AddFieldTypesDictionary(TransformationCycleEnum cycle)
        {
            // Unlike the lazy properties, the per-cycle slots start as null and are never filled
            // here. This returns null for a cycle whose dictionary was never stored. Only
            // ONE/FIRST (0) and TWO/LAST (1) are valid. Passing MAX or SIZE (2) throws
            // IndexOutOfRangeException.
            return this._dictAddFieldTypes[(int)cycle];
        }

        /// <summary>
        /// This overload stores the field type dictionary for one cycle and shares its name with
        /// the getter. The reference is stored as given, so later changes by the caller are visible
        /// here, and null clears the slot.
        /// </summary>
        public void AddFieldTypesDictionary(TransformationCycleEnum cycle, IDictionary<string, string> value)
        {
            this._dictAddFieldTypes[(int)cycle] = value;
        }

        /// <summary>
        /// Gets a dictionary which provides field default values for appending fields; Key =
        /// field sql name, Value = sql default value expression.
        /// </summary>
        /// <param name="cycle">The transformation cycle.</param>
        /// <returns>A dictionary.</returns>
        public IDictionary<string, string> AddFieldDefaultsDictionary(TransformationCycleEnum cycle)
        {
            // Returns null for a cycle that was never set; the valid range is the same as for the
            // field types.
            return this._dictAddFieldDefaults[(int)cycle];
        }

        /// <summary>
        /// Stores the caller's reference for the given cycle; null clears the slot.
        /// </summary>
        public void SetAddFieldDefaultsDictionary(TransformationCycleEnum cycle, IDictionary<string, string> value)
        {
            this._dictAddFieldDefaults[(int)cycle] = value;
        }

        /// <summary>
        /// Gets a dictionary which provides field information for dropping fields; Key =
        /// field oid, Value = sql name.
        /// </summary>
        /// <param name="cycle">The transformation cycle.</param>
        /// <returns>A dictionary.</returns>
        public IDictionary<string, string> GetDropFieldsDictionary(TransformationCycleEnum cycle)
        {
            // Returns null for a cycle that was never set. Cycle 2 (MAX/SIZE) is outside the
            // array.
            return this._dictDropFields[(int)cycle];
        }

        /// <summary>
        /// Stores the caller's reference for the given cycle; null clears the slot.
        /// </summary>
        public void SetDropFieldsDictionary(TransformationCycleEnum cycle, IDictionary<string, string> value)
        {
            this._dictDropFields[(int)cycle] = value;
        }

        /// <summary>
        /// Gets a dictionary which provides field information for renaming fields; Key =
        /// current field sql name, Value = future field sql name.
        /// </summary>
        /// <param name="cycle">The transformation cycle.</param>
        /// <returns>A dictionary.</returns>
        public IDictionary<string, string> GetRenameFieldsDictionary(TransformationCycleEnum cycle)
        {
            // Returns null for a cycle that was never set; only cycles 0 and 1 are valid.
            return this._dictRenameFields[(int)cycle];
        }

        /// <summary>
        /// Stores the caller's reference for the given cycle; null clears the slot.
        /// </summary>
        public void SetRenameFieldsDictionary(TransformationCycleEnum cycle, IDictionary<string, string> value)
        {
            this._dictRenameFields[(int)cycle] = value;
        }

        /// <summary>
        /// Gets a dictionary which provides field default information for existing fields; Key =
        /// sql field name, Value = sql default value expression.
        /// </summary>
        /// <value>A dictionary.</value>
        public IDictionary<string, string> ExistingFieldDefaultsDictionary
        {
            // Lazily created and not split per cycle. These defaults cover the table as a whole
            // rather than a single transformation cycle.
            get { return _dictExistingFieldDefaults ?? (_dictExistingFieldDefaults = new Dictionary<string, string>()); }
            set { _dictExistingFieldDefaults = value; }
        }
        #endregion

        #region Overrides
        public override string ToString()
        {
            // Reading FieldsDictionary here creates the empty dictionary if none exists yet, so
            // logging a new table shows Fields=0. A table built with the two-argument constructor
            // also shows Records=0.
            return string.Format("TableInformation: {0}|Fields={1}|Records={2}", Name, FieldsDictionary?.Count ?? 0, ExpectedRecords);
        }
        #endregion
    }
}
