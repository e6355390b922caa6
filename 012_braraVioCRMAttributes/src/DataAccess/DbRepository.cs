/*
 * Reads and writes attribute data for records of a host database through its COM table interface:
 * groups contain attributes, attributes contain values, and chosen values are stored as rows
 * attached to a parent record, while named attribute sets bundle groups, attributes or values for
 * reuse. The constructor picks one of two modes from the active table's properties: assigning
 * attributes to the selected parent record, or editing attribute sets when the active table is
 * itself one of the configured group, attribute or value tables. Reads fetch columns in bulk
 * through a fixed field request order (FieldArray) that the Read helpers index by FieldPosition,
 * so the two must stay in step. Many lookups depend on table cursors: a master table is positioned
 * first and its detail table is read afterwards, so the order of FindOid and GetValues calls
 * matters. Writes that touch several rows run inside a database transaction that is rolled back on
 * any exception.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml.Serialization;
using braraVio.CRM.Attributes.DataModel;
using braraVio.CRM.Model;
using braraVio.CRM.OSWFG;
using Application = braraVio.Interop.Data.Application;
using Attribute = braraVio.CRM.Attributes.DataModel.Attribute;
using User = braraVio.CRM.Model.User;

namespace braraVio.CRM.Attributes.DataAccess
{
    public class DbRepository
    {
        /// <summary>
        /// Names of custom table properties; a table carrying all three is treated as
        /// attribute-bearing, and each property's value is the name of its group, attribute or
        /// value table.
        /// </summary>
        private const String _propertyGroupTable = "AttributeGroupConfigTable";
        private const String _propertyAttributeTable = "AttributesConfigTable";
        private const String _propertyAttributeValuesTable = "AttributeValuesConfigTable";

        /// <summary>
        /// Session database given to the constructor; all reads and writes here go through it,
        /// while the application's own database is used only to evaluate the parent's item
        /// expression and to jump to the record in ShowLinkedRecord.
        /// </summary>
        private Interop.DbServer.Database _database;
        private Application _orgData;
        /// <summary>
        /// Table holding the attribute rows assigned to parent records; it and the two fields below
        /// are set only in attribute mode, so GetCurrentAttributeValues, AddAttribute,
        /// UpdateAttribute and RemoveAttribute need that mode.
        /// </summary>
        private Interop.DbServer.Table _activeTable;
        /// <summary>
        /// Master table of _activeTable, on whose records attribute rows are added; its cursor is
        /// moved by AddAttribute and read by GetActiveMasterRecordInfo.
        /// </summary>
        private Interop.DbServer.Table _activeTableParent;
        /// <summary>
        /// Oid of the parent record selected when the repository was created; AddAttribute without
        /// an explicit oid and GetCurrentAttributeValues navigate back to it.
        /// </summary>
        private String _activeTableParentOid;
        /// <summary>
        /// OSWFG repository over the same session, used to create processes or workflows for new
        /// attribute rows and to look up workflow responsibility while values are read.
        /// </summary>
        private OSWFG.DbRepository _oswfgRepository;
        /// <summary>
        /// True when the active table is one of the configured group, attribute or value tables;
        /// then attribute sets are listed regardless of validity dates and set members come back as
        /// placeholders instead of expanded values.
        /// </summary>
        private Boolean _editAttributeSets;
        /// <summary>
        /// UI state captured from the initial state so ShowLinkedRecord can restore workspace
        /// group, workspace and table layout before jumping to the parent record.
        /// </summary>
        private Interop.Data.WorkspaceGroup _activeWSGroup;
        private Interop.Data.Workspace _activeWS;
        private Interop.Data.TableLayout _activeTL;

        /// <summary>
        /// Names of the group, attribute and value tables read from the properties; AttributeTable
        /// resolves categories through them.
        /// </summary>
        private String _groupTableName;
        private String _attributeTableName;
        private String _attributeValuesTableName;

        /// <summary>
        /// Name of the table carrying the three properties; attribute sets store it in their
        /// Tabelle field and GetAttributeSetList keeps only sets whose Tabelle matches it.
        /// </summary>
        private String _tableWithAttributesName;

        /// <summary>
        /// Raised once per processed record while AddAttribute runs over marked records, with the
        /// fraction done; after the third of four marked records the argument is built from 3.0 / 4
        /// = 0.75.
        /// </summary>
        public event EventHandler<UpdateProgressEventArgs> UpdateProgress;

        /// <summary>
        /// Throws ArgumentNullException when application is null and a plain Exception when the
        /// active table fits neither mode, its master's ItemExpression cannot be evaluated, or no
        /// parent oid is given; every exception is rethrown unchanged.
        /// </summary>
        public DbRepository(Application application, Interop.DbServer.Database dbNewSession, InitialState initialState)
        {
            try
            {
                if (application == null)
                {
                    throw new ArgumentNullException("orgData application");
                }
                this._orgData = application;

                // The captured UI objects are only stored here; they take effect in
                // ShowLinkedRecord.
                this._activeWSGroup = initialState.ActiveWSGroup;
                this._activeWS = initialState.ActiveWS;
                this._activeTL = initialState.ActiveTL;

                Interop.DbServer.Database database = dbNewSession;
                Interop.DbServer.Table activeTable = initialState.ActiveTable;

                // Set-editing mode starts off and is switched on only when the active table turns
                // out to be one of the configured attribute tables.
                this._editAttributeSets = false;
                // The active table qualifies directly when it has all three properties; it is then
                // the table whose records receive attributes, and its current ID is kept as
                // SelectedRecordId.
                if (this.TableHasAttributeProperties(activeTable))
                {
                    this.SetAttributeTableNames(activeTable);
                    this.SelectedRecordId = activeTable.Fields["ID"].Value.ToString();
                }
                else
                {
                    // Otherwise every table of the session database is checked, and the first one
                    // whose three property values name the active table, compared
                    // case-insensitively, supplies the table names and switches to set-editing
                    // mode; an active table named "values" matches a property value "Values".
                    foreach (Interop.DbServer.Table table in database.Tables)
                    {
                        if (TableHasAttributeProperties(table))
                        {
                            if (activeTable.Name.ToLower() == (table.Properties[_propertyGroupTable].Value as String).ToLower() ||
                                activeTable.Name.ToLower() == (table.Properties[_propertyAttributeTable].Value as String).ToLower() ||
                                activeTable.Name.ToLower() == (table.Properties[_propertyAttributeValuesTable].Value as String).ToLower())
                            {
                                this._editAttributeSets = true;
                                this.SetAttributeTableNames(table);
                                // Stops at the first match, so if several attribute-bearing tables
                                // name the same table, the earliest in enumeration order wins.
                                break;
                            }
                        }
                    }
                    if (!this._editAttributeSets)
                    {
                        // The active table neither carries the properties nor is named by any
                        // table that does.
                        throw new Exception(String.Format("Table {0} is not supported", activeTable.Name));
                    }
                }

                // The session is stored only now; mode detection above used it through the local
                // variable.
                this._database = dbNewSession;
                // Parent information, active table, parent table and parent oid are needed only
                // for assigning attributes to a record, so set-editing mode skips them.
                if (!this._editAttributeSets)
                {
                    try
                    {
                        // The description of the parent comes from evaluating the master table's
                        // ItemExpression property with the application's parser; any failure
                        // during creation or evaluation is replaced by a message naming the master
                        // table.
                        this.ParentRecordInfo = application.Database.Parser.CreateRequest(activeTable.ActiveMaster.Properties["ItemExpression"].Value as String, Interop.DbServer.OrgDbCreateRequestEnum.Orgdbcreatereq_Var).Evaluate(Interop.DbServer.OrgDbFieldEvalModesEnum.Orgdbfieldevalmodes_Requesting).ToString();
                    }
                    catch (Exception)
                    {
                        throw new Exception(String.Format("Tables {0} property ItemExpression value is invalid", activeTable.ActiveMaster.Name));
                    }
                    // Active table and master are looked up by name in the session database, so
                    // later reads and writes go through the session rather than through the table
                    // objects in initialState.
                    this._activeTable = this._database.Tables[activeTable.Name];
                    this._activeTableParent = this._database.Tables[activeTable.ActiveMaster.Name];
                    this._activeTableParentOid = initialState.ActiveTableParentOid;
                    // A null parent oid means no parent record is available, and construction
                    // fails.
                    if (this._activeTableParentOid == null)
                    {
                        throw new Exception(string.Format("Table {0} has no records or record is not selected.", activeTable.ActiveMaster.Name));
                    }
                }
                // The OSWFG repository and the user list need _database, so both come after it is
                // assigned; later reads hand out the cached Users list instead of querying the
                // database again.
                this._oswfgRepository = new OSWFG.DbRepository(this._database);

                this.Users = this.GetUsers();
            }
            catch 
            {
                throw;
            }
        }

        /// <summary>
        /// Builds a new User object from the session's current user on every access.
        /// </summary>
        public User CurrentUser
        {
            get
            {
                return new User(this._database.Users.CurrentUser.Name, this._database.Users.CurrentUser.FullName);
            }
        }
        /// <summary>
        /// Every database user captured once at construction; not refreshed afterwards.
        /// </summary>
        public IList<User> Users { get; private set; }
        /// <summary>
        /// Text produced by the master table's ItemExpression; stays null in set-editing mode.
        /// </summary>
        public String ParentRecordInfo { get; private set; }
        /// <summary>
        /// ID of the active record when the active table carries the attribute properties; null
        /// otherwise.
        /// </summary>
        public String SelectedRecordId { get; private set; }

        /// <summary>
        /// Restores the captured workspace group, workspace and table layout first, then positions
        /// the application's master table (not the session's) on the saved parent oid; needs
        /// attribute mode, since _activeTableParent is set only there.
        /// </summary>
        public void ShowLinkedRecord()
        {
            try
            {
                this._orgData.WorkspaceGroups.ActiveWorkspaceGroup = this._activeWSGroup;
                this._orgData.Workspaces.ActiveWorkspace = this._activeWS;
                this._orgData.TableLayouts.ActiveTableLayout = this._activeTL;
                this._orgData.Database.Tables[this._activeTableParent.Name].FindOid(this._activeTableParentOid, Interop.DbServer.OrgDbNavEnum.Orgdbnav_First);
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Reads every row of the group table in one GetValues call; the result has one column per
        /// record in its second dimension and one row per requested field, and an upper bound of -1
        /// on the second dimension means no records, giving an empty list.
        /// </summary>
        public IList<DataModel.Group> GetGroups()
        {
            try
            {
                Interop.DbServer.Table groupTable = this.AttributeTable(AttributeCategory.Group);
                Array fieldArray = this.FieldArray(AttributeCategory.Group);
                object[,] arrValues = groupTable.GetValues(ref fieldArray, -1, Interop.DbServer.OrgDbGetValuesEnum.Orgdbgetvalues_Text) as object[,];

                if (arrValues.GetUpperBound(1) > -1)
                {
                    return this.ReadGroups(arrValues);
                }
                else
                {
                    return new List<DataModel.Group>();
                }
            }
            catch
            {
                throw;
            }
        }
        /// <summary>
        /// The group table is positioned on the group before the attribute table is read, and
        /// ReadAttributes assigns every row read to that group, so the result depends on this
        /// order; a group without Id returns an empty list without touching any table.
        /// </summary>
        public IList<DataModel.Attribute> GetAttributes(DataModel.Group group)
        {
            try
            {
                if (string.IsNullOrEmpty(group.Id) == false)
                {
                    this.AttributeTable(AttributeCategory.Group).FindOid(group.Oid, Interop.DbServer.OrgDbNavEnum.Orgdbnav_NoRefresh);
                    Interop.DbServer.Table attributeTable = this.AttributeTable(AttributeCategory.Attribute);
                    Array fieldArray = this.FieldArray(AttributeCategory.Attribute);
                    object[,] arrValues = attributeTable.GetValues(ref fieldArray, -1, Interop.DbServer.OrgDbGetValuesEnum.Orgdbgetvalues_Text) as object[,];

                    // Same emptiness test as in GetGroups: -1 means the attribute table returned
                    // no rows.
                    if (arrValues.GetUpperBound(1) > -1)
                    {
                        return this.ReadAttributes(arrValues, group);
                    }
                    else
                    {
                        return new List<DataModel.Attribute>();
                    }
                }
                else
                {
                    return new List<DataModel.Attribute>();
                }
            }
            catch
            {
                throw;
            }
        }
        /// <summary>
        /// Same pattern one level down: the attribute table is positioned on the attribute, then
        /// the value table is read; ReadAttributeValues may turn a placeholder row into one value
        /// per user or a single date value.
        /// </summary>
        public IList<DataModel.AttributeValue> GetAttributeValues(DataModel.Attribute attribute)
        {
            try
            {
                if (!String.IsNullOrEmpty(attribute.Id))
                {
                    // The value rows read below are assigned to this attribute, so the attribute
                    // table must be positioned first.
                    this.AttributeTable(AttributeCategory.Attribute).FindOid(attribute.Oid, Interop.DbServer.OrgDbNavEnum.Orgdbnav_NoRefresh);
                    Interop.DbServer.Table tblAttributeValues = this.AttributeTable(AttributeCategory.Value);
                    Array fieldArray = this.FieldArray(AttributeCategory.Value);
                    object[,] arrValues = tblAttributeValues.GetValues(ref fieldArray, -1, Interop.DbServer.OrgDbGetValuesEnum.Orgdbgetvalues_Text) as object[,];

                    if (arrValues.GetUpperBound(1) > -1)
                    {
                        return this.ReadAttributeValues(arrValues, attribute);
                    }
                    else
                    {
                        return new List<DataModel.AttributeValue>();
                    }
                }
                else
                {
                    return new List<DataModel.AttributeValue>();
                }
            }
            catch
            {
                throw;
            }
        }
        /// <summary>
        /// Returns the attribute rows already stored for the saved parent record, or null rather
        /// than an empty list when that parent can no longer be found, so callers can tell a
        /// missing record from a record without attributes.
        /// </summary>
        public IList<DataModel.AttributeValue> GetCurrentAttributeValues()
        {
            try
            {
                if (this._activeTableParent.FindOid(this._activeTableParentOid,
                    Interop.DbServer.OrgDbNavEnum.Orgdbnav_NoRefresh))
                {
                    // This layout puts other fields into the FieldPosition slots (Beschreibung in
                    // Process, GültigVom in WorkflowId and so on); ReadAddedAttributeValues reads
                    // them back by the same mapping.
                    Array fieldArray = this.FieldArray(this._activeTable, AttributeCategory.CurrentAttribute);
                    Interop.DbServer.Table tblCurrentAttributeValues = this._activeTable;
                    object[,] arrValues = tblCurrentAttributeValues.GetValues(ref fieldArray, -1,
                        Interop.DbServer.OrgDbGetValuesEnum.Orgdbgetvalues_Text) as object[,];

                    if (arrValues.GetUpperBound(1) > -1)
                    {
                        return this.ReadAddedAttributeValues(arrValues);
                    }
                    else
                    {
                        return new List<DataModel.AttributeValue>();
                    }
                }
                else
                {
                    return null;
                }
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// With markedRecords false the value goes to the saved parent only; with true it is added
        /// to each marked record of the parent table inside one transaction and the per-record
        /// results are merged. Unique-index clashes count as failures per record and do not stop
        /// the loop, while any other exception rolls back every insert of the batch.
        /// </summary>
        public Results AddAttribute(DataModel.AttributeValue attValue, Boolean markedRecords)
        {
            if (!markedRecords)
            {
                return this.AddAttribute(attValue);
            }
            else
            {
                Interop.DbServer.Access transaction = this._database.get_Access(Interop.DbServer.OrgDbTransactionTypesEnum.Orgdbtranstypes_NonKeepingCurrent);
                try
                {
                    Interop.DbServer.Table tblOrder = this._activeTableParent;
                    // The current index is kept for restoring afterwards; with the ID index active
                    // and only marked records shown, the walk from GoTop to Eof visits the marked
                    // records in ID order.
                    Interop.DbServer.Index initialIndex = tblOrder.Indexes.ActiveIndex;
                    tblOrder.Indexes.SetActiveIndex("ID", Interop.DbServer.OrgDbNavEnum.Orgdbnav_First);
                    tblOrder.SetShowMarked(true, Interop.DbServer.OrgDbNavEnum.Orgdbnav_NoRefresh);
                    tblOrder.SetShowNotMarked(false, Interop.DbServer.OrgDbNavEnum.Orgdbnav_NoRefresh);
                    tblOrder.GoTop(Interop.DbServer.OrgDbNavEnum.Orgdbnav_NoRefresh);
                    // The transaction begins after the navigation, so only the inserts below are
                    // inside it.
                    transaction.BeginTransaction();
                    Int32 recordCounter = 0;
                    var results = new Results();
                    while (!tblOrder.Eof)
                    {
                        // The oid passed is the cursor's own record, so the single-record overload
                        // finds the parent already positioned and does not call FindOid; the
                        // cursor is therefore still on this record when Skip(1) advances it.
                        results.AddResults(this.AddAttribute(attValue, tblOrder.RecordOid));
                        tblOrder.Skip(1, Interop.DbServer.OrgDbNavEnum.Orgdbnav_NoRefresh);
                        recordCounter++;
                        if (this.UpdateProgress != null)
                        {
                            // Division in Double, so 1 of 3 gives about 0.333 instead of the
                            // integer result 0.
                            this.UpdateProgress.Invoke(this, new UpdateProgressEventArgs((Double)recordCounter / tblOrder.MarkedRecCount));
                        }
                    }
                    transaction.Commit();
                    // After the commit the saved index is reactivated and unmarked records are
                    // shown again.
                    tblOrder.Indexes.SetActiveIndex(initialIndex, Interop.DbServer.OrgDbNavEnum.Orgdbnav_First);
                    tblOrder.SetShowNotMarked(true, Interop.DbServer.OrgDbNavEnum.Orgdbnav_NoRefresh);
                    return results;
                }
                catch
                {
                    transaction.Rollback();
                    throw;
                }
            }
        }
        public Results AddAttribute(DataModel.AttributeValue attValue)
        {
            return this.AddAttribute(attValue, this._activeTableParentOid);
        }
        /// <summary>
        /// Inserts one attribute row for the parent with the given oid and reports it in Results:
        /// AddedCount 1 on success, a failure entry when the parent cannot be found or the insert
        /// violates a unique index, and an empty Results for a null value.
        /// </summary>
        public Results AddAttribute(DataModel.AttributeValue attValue, String activeTableParentOid)
        {
            Interop.DbServer.Table tblAttributeValues = this._activeTable;
            var results = new Results();
            if (attValue == null)
            {
                return results;
            }
            Boolean findResult = true;
            // The parent is repositioned only when it is at Eof or sits on another record; when it
            // is already on the requested oid the cursor stays untouched, which the marked-records
            // loop relies on.
            if (this._activeTableParent.Eof || ((this._activeTableParent.Eof == false) && this._activeTableParent.RecordOid != activeTableParentOid))
            {
                findResult = this._activeTableParent.FindOid(activeTableParentOid, Interop.DbServer.OrgDbNavEnum.Orgdbnav_NoRefresh);
            }
            if (!findResult)
            {
                //Record can not be added
                results.FailedAttributeRecords.FailedRecords.Add(String.Format("{0}: EOF", this._activeTableParent.Name));
                // The failure text is the parent table name followed by ": EOF", and nothing is
                // inserted.
                return results;
            }
            try
            {
                // Starts a fresh record from the table's defaults; fields not set below, such as
                // validity dates the value lacks, keep those defaults, and the parent must already
                // be positioned since no parent reference is written here.
                tblAttributeValues.Record = tblAttributeValues.get_DefaultRecord(false);
                tblAttributeValues.Fields["Gruppe"].Value = attValue.Attribute.Group.Name;
                tblAttributeValues.Fields["Merkmal"].Value = attValue.Attribute.Name;
                // A value named ContentPicker is the date placeholder produced by
                // ReadAttributeValues for CurrentDate attributes; for it the chosen date in
                // DateValue is stored instead of the placeholder name.
                if (attValue.Name == DataModel.DefaultNames.ContentPicker)
                {
                    tblAttributeValues.Fields["Wert"].Value = attValue.DateValue;
                }
                else
                {
                    tblAttributeValues.Fields["Wert"].Value = attValue.Name;
                }
                tblAttributeValues.Fields["Beschreibung"].Value = attValue.Memo;
                if (attValue.ValidFrom.HasValue)
                {
                    tblAttributeValues.Fields["GültigVom"].Value = attValue.ValidFrom.Value;
                }
                if (attValue.ValidTo.HasValue)
                {
                    tblAttributeValues.Fields["GültigBis"].Value = attValue.ValidTo.Value;
                }
                tblAttributeValues.Insert(Interop.DbServer.OrgDbNavEnum.Orgdbnav_First);
                // The new row's ID and oid are written back into the value so UpdateAttribute and
                // RemoveAttribute can later find this row by AddedOid.
                attValue.AddedId = tblAttributeValues.Fields["ID"].Value.ToString();
                attValue.AddedOid = tblAttributeValues.RecordOid;
                // An exception from AddProcess propagates after the row has been inserted; only in
                // the marked-records path is there a surrounding transaction that rolls it back.
                if (attValue.CreateLinkedProcess)
                {
                    this.AddProcess(attValue);
                }
                results.AddedCount = 1;
                return results;
            }
            catch (COMException COMex)
            {
                // A duplicate under a unique index is reported as a failure describing the parent
                // record, built by GetActiveMasterRecordInfo, instead of being thrown; any other
                // COM error is rethrown.
                if (COMex.ErrorCode == (int)Interop.DbServer.OrgDbErrorEnum.ORGDB_E_UNIQUEINDEX)
                {
                    results.FailedAttributeRecords.FailedRecords.Add(this.GetActiveMasterRecordInfo());
                    return results;
                }
                else
                {
                    throw;
                }
            }
            catch
            {
                throw;
            }
        }
        /// <summary>
        /// Finds the stored row by AddedOid and overwrites group name, attribute name, value name
        /// and memo, plus each validity date that is set; a date without value keeps what the row
        /// already holds, and a missing row leaves Results empty rather than failing.
        /// </summary>
        public Results UpdateAttribute(DataModel.AttributeValue attValue)
        {
            Interop.DbServer.Table tblAttributeValues = this._activeTable;
            var results = new Results();
            try
            {
                if (attValue == null)
                {
                    return results;
                }
                if (tblAttributeValues.FindOid(attValue.AddedOid, Interop.DbServer.OrgDbNavEnum.Orgdbnav_NoRefresh))
                {
                    tblAttributeValues.Fields["Gruppe"].Value = attValue.Attribute.Group.Name;
                    tblAttributeValues.Fields["Merkmal"].Value = attValue.Attribute.Name;
                    tblAttributeValues.Fields["Wert"].Value = attValue.Name;
                    tblAttributeValues.Fields["Beschreibung"].Value = attValue.Memo;
                    if (attValue.ValidFrom.HasValue)
                    {
                        tblAttributeValues.Fields["GültigVom"].Value = attValue.ValidFrom.Value;
                    }
                    if (attValue.ValidTo.HasValue)
                    {
                        tblAttributeValues.Fields["GültigBis"].Value = attValue.ValidTo.Value;
                    }
                    // Writes the changed fields back to the current record.
                    tblAttributeValues.Write(Interop.DbServer.OrgDbNavEnum.Orgdbnav_NoHead);
                    results.UpdatedCount = 1;
                    return results;
                }
                else
                {
                    return results;
                }
            }
            catch (COMException COMex)
            {
                // Same unique-index handling as in AddAttribute: the clash becomes a failure entry
                // for the parent record.
                if (COMex.ErrorCode == (int)Interop.DbServer.OrgDbErrorEnum.ORGDB_E_UNIQUEINDEX)
                {
                    results.FailedAttributeRecords.FailedRecords.Add(this.GetActiveMasterRecordInfo());
                    return results;
                }
                else
                {
                    throw;
                }
            }
            catch
            {
                throw;
            }
        }
        /// <summary>
        /// Deletes the stored row found by AddedOid; DeletetCount is 1 only when the row existed,
        /// so 0 tells the caller nothing was removed.
        /// </summary>
        public Results RemoveAttribute(DataModel.AttributeValue attValue)
        {
            Interop.DbServer.Table tblAttributeValues = this._activeTable;
            var results = new Results();
            try
            {
                if (attValue == null)
                {
                    return results;
                }
                if (tblAttributeValues.FindOid(attValue.AddedOid, Interop.DbServer.OrgDbNavEnum.Orgdbnav_NoRefresh))
                {
                    tblAttributeValues.Delete(Interop.DbServer.OrgDbNavEnum.Orgdbnav_First);
                    results.DeletetCount = 1;
                    return results;
                }
                else
                {
                    return results;
                }
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Returns null without touching the database for an empty name or a null list. The set row
        /// is inserted before its value rows so they are written while the new set is the current
        /// record, and both steps share one transaction that is rolled back on any failure.
        /// </summary>
        public DataModel.AttributeSet AddAttributeSet(String setName, DateTime? validFrom, DateTime? validTo, IList<DataModel.AttributeValue> attributeValues)
        {
            if (string.IsNullOrEmpty(setName) || attributeValues == null)
            {
                return null;
            }
            Interop.DbServer.Access transaction = this._database.get_Access(Interop.DbServer.OrgDbTransactionTypesEnum.Orgdbtranstypes_NonKeepingCurrent);
            try
            {
                Interop.DbServer.Table tblAttributeSets = this._database.Tables["Merkmalsets"];
                transaction.BeginTransaction();
                tblAttributeSets.Record = tblAttributeSets.get_DefaultRecord(false);
                tblAttributeSets.Fields["Name"].Value = setName;
                if (validFrom.HasValue)
                {
                    tblAttributeSets.Fields["GültigVom"].Value = validFrom.Value;
                }
                if (validTo.HasValue)
                {
                    tblAttributeSets.Fields["GültigBis"].Value = validTo.Value;
                }
                // Ties the set to the attribute-bearing table so GetAttributeSetList shows it only
                // for that table.
                tblAttributeSets.Fields["Tabelle"].Value = this._tableWithAttributesName;
                tblAttributeSets.Insert(Interop.DbServer.OrgDbNavEnum.Orgdbnav_First);
                // AddAttributeSetValues receives a copy, so values it drops for RemoveRequired
                // remain in attributeValues, and that original list is what the returned set
                // carries.
                this.AddAttributeSetValues(attributeValues.ToList());
                transaction.Commit();
                // ID and oid are read from the inserted set row, which is still current because
                // AddAttributeSetValues moves only the Merkmalsetwerte table.
                return new DataModel.AttributeSet(tblAttributeSets.Fields["Name"].Value.ToString(), tblAttributeSets.Fields["ID"].Value.ToString(), tblAttributeSets.RecordOid, attributeValues, validFrom, validTo);
            }
            catch
            {
                transaction.Rollback();
                throw;
            }
        }
        /// <summary>
        /// Updating is done as delete and re-insert in one transaction: the old set row, if found
        /// by oid, is removed and a new one with the same name, the given dates and the current
        /// values is written, so the returned set has a new ID and oid and callers must use it
        /// instead of the old object. A null set or one without values returns null.
        /// </summary>
        public DataModel.AttributeSet UpdateAttributeSet(DataModel.AttributeSet attributeSet, DateTime? validFrom, DateTime? validTo)
        {
            if (attributeSet == null || attributeSet.AttributeValues.Count == 0)
            {
                return null;
            }
            Interop.DbServer.Access transaction = this._database.get_Access(Interop.DbServer.OrgDbTransactionTypesEnum.Orgdbtranstypes_NonKeepingCurrent);
            try
            {
                Interop.DbServer.Table tblAttributeSets = this._database.Tables["Merkmalsets"];
                transaction.BeginTransaction();
                // A set that no longer exists is not an error; the new row is inserted anyway.
                if (tblAttributeSets.FindOid(attributeSet.Oid, Interop.DbServer.OrgDbNavEnum.Orgdbnav_First))
                {
                    tblAttributeSets.Delete(Interop.DbServer.OrgDbNavEnum.Orgdbnav_First);
                }
                tblAttributeSets.Record = tblAttributeSets.get_DefaultRecord(false);
                tblAttributeSets.Fields["Name"].Value = attributeSet.Name;
                if (validFrom.HasValue)
                {
                    tblAttributeSets.Fields["GültigVom"].Value = validFrom.Value;
                }
                if (validTo.HasValue)
                {
                    tblAttributeSets.Fields["GültigBis"].Value = validTo.Value;
                }
                tblAttributeSets.Fields["Tabelle"].Value = this._tableWithAttributesName;
                tblAttributeSets.Insert(Interop.DbServer.OrgDbNavEnum.Orgdbnav_First);
                // Here the set's own list is passed, so entries marked RemoveRequired are removed
                // from attributeSet.AttributeValues itself.
                this.AddAttributeSetValues(attributeSet.AttributeValues);
                transaction.Commit();
                return new DataModel.AttributeSet(tblAttributeSets.Fields["Name"].Value.ToString(), tblAttributeSets.Fields["ID"].Value.ToString(), tblAttributeSets.RecordOid, attributeSet.AttributeValues, validFrom, validTo);
            }
            catch
            {
                transaction.Rollback();
                throw;
            }
        }
        /// <summary>
        /// Walks all sets in ID order and keeps those whose Tabelle equals this table; outside
        /// set-editing mode only sets valid today are kept, an empty date counting as open-ended.
        /// Each kept set loads its members, and the list is sorted by name.
        /// </summary>
        public IList<DataModel.AttributeSet> GetAttributeSetList()
        {
            try
            {
                IList<DataModel.AttributeSet> results = new List<DataModel.AttributeSet>();
                Interop.DbServer.Table tblAttributeSets = this._database.Tables["Merkmalsets"];
                tblAttributeSets.Indexes.SetActiveIndex("ID");
                tblAttributeSets.GoTop(Interop.DbServer.OrgDbNavEnum.Orgdbnav_First);
                // Only the date part is compared, so a set valid to today still counts for the
                // whole day.
                DateTime currentDate = DateTime.Now.Date;
                while (!tblAttributeSets.Eof)
                {
                    String setName = tblAttributeSets.Fields["Name"].Value.ToString();
                    // Empty dates come back as the zero OLE Automation date and become null here.
                    DateTime? validFrom = this.GetValueAsNullableDate((DateTime)tblAttributeSets.Fields["GültigVom"].Value);
                    DateTime? validTo = this.GetValueAsNullableDate((DateTime)tblAttributeSets.Fields["GültigBis"].Value);
                    if (tblAttributeSets.Fields["Tabelle"].Value.ToString() == this._tableWithAttributesName)
                    {
                        // Example: validFrom null and validTo yesterday fail the second test, so
                        // the set is hidden unless sets are being edited; validFrom tomorrow fails
                        // the first test the same way.
                        if (this._editAttributeSets == true || 
                            ((validFrom == null || validFrom <= currentDate) 
                             && 
                             (validTo == null || currentDate <= validTo)))
                        {
                            String setOid = tblAttributeSets.RecordOid;
                            String setId = tblAttributeSets.Fields["ID"].Value.ToString();
                            List<DataModel.AttributeValue> condensedValues = new List<DataModel.AttributeValue>();
                            // GetAttributeSetValues moves this table to setOid, which is already
                            // the current record, so the Skip below continues from the right row;
                            // condensedValues receives the expanded values alongside the returned
                            // list.
                            IList<DataModel.AttributeValue> values = this.GetAttributeSetValues(setOid, ref condensedValues);
                            results.Add(new DataModel.AttributeSet(setName, setId, setOid, values, validFrom, validTo, condensedValues));
                        }
                    }
                    // Advances for every row, matching or not, so the loop ends at Eof.
                    tblAttributeSets.Skip(1, Interop.DbServer.OrgDbNavEnum.Orgdbnav_First);
                }
                // OrderBy is stable, so sets with equal names keep their ID order.
                return new List<DataModel.AttributeSet>(results.OrderBy(x => x.Name).ToList());
            }
            catch
            {
                throw;
            }
        }
        /// <summary>
        /// Throws for a null set; returns false rather than throwing when no row with its oid
        /// exists.
        /// </summary>
        public Boolean RemoveAttributeSet(DataModel.AttributeSet attributeSet)
        {
            if (attributeSet == null)
            {
                throw new ArgumentNullException("attributeSet", "attribute set is null");
            }
            try
            {
                Interop.DbServer.Table tblAttributeSets = this._database.Tables["Merkmalsets"];
                if (tblAttributeSets.FindOid(attributeSet.Oid, Interop.DbServer.OrgDbNavEnum.Orgdbnav_First))
                {
                    tblAttributeSets.Delete(Interop.DbServer.OrgDbNavEnum.Orgdbnav_First);
                    return true;
                }
                else
                {
                    //Record already deleted
                    return false;
                }
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Copies name and full name of every database user into new User objects, in the order the
        /// database enumerates them.
        /// </summary>
        public IList<User> GetUsers()
        {
            try
            {
                IList<User> results = new List<User>();
                foreach (Interop.DbServer.User user in this._database.Users)
                {
                    results.Add(new User(user.Name, user.FullName));
                }
                return results;
            }
            catch
            {
                throw;
            }
        }

        //Privates
        private Boolean TableHasAttributeProperties(Interop.DbServer.Table table)
        {
            // A table counts as attribute-bearing only when all three properties exist; their
            // values are not checked here.
            return (table.Properties.IsItem(_propertyGroupTable) &&
                table.Properties.IsItem(_propertyAttributeTable) &&
                table.Properties.IsItem(_propertyAttributeValuesTable));
        }
        /// <summary>
        /// In attribute mode this is the active table itself; in set-editing mode it is the table
        /// whose properties name the active table, so _tableWithAttributesName refers to the
        /// attribute-bearing table in both modes.
        /// </summary>
        private void SetAttributeTableNames(Interop.DbServer.Table table)
        {
            this._groupTableName = table.Properties[_propertyGroupTable].Value as String;
            this._attributeTableName = table.Properties[_propertyAttributeTable].Value as String;
            this._attributeValuesTableName = table.Properties[_propertyAttributeValuesTable].Value as String;
            this._tableWithAttributesName = table.Name;
        }
        /// <summary>
        /// Writes one Merkmalsetwerte row per value for the currently positioned set; entries with
        /// RemoveRequired are taken out of the list instead of being written.
        /// </summary>
        private void AddAttributeSetValues(IList<DataModel.AttributeValue> values)
        {
            try
            {
                Interop.DbServer.Table tblAttributeSetValues = this._database.Tables["Merkmalsetwerte"];
                for (Int32 i = 0; i < values.Count; i++)
                {
                    var attValue = values[i];
                    // Removing shifts later items down by one, so i steps back to visit the item
                    // that moved into this slot: for [A (remove), B], A goes at i 0, i becomes -1,
                    // the loop raises it to 0 and B is written.
                    if (attValue.RemoveRequired)
                    {
                        values.Remove(attValue);
                        i--;
                    }
                    else
                    {
                        tblAttributeSetValues.Record = tblAttributeSetValues.get_DefaultRecord(false);
                        // Only the most specific reference is stored: the value ID when present,
                        // otherwise the attribute ID, otherwise the group ID; GetAttributesFromSet
                        // tests them in the same order to decide what a row stands for.
                        if (!string.IsNullOrEmpty(attValue.Id))
                        {
                            tblAttributeSetValues.Fields["WertID"].Value = attValue.Id;
                        }
                        else if (!string.IsNullOrEmpty(attValue.Attribute.Id))
                        {
                            tblAttributeSetValues.Fields["MerkmalID"].Value = attValue.Attribute.Id;
                        }
                        else if (!string.IsNullOrEmpty(attValue.Attribute.Group.Id))
                        {
                            tblAttributeSetValues.Fields["GruppeID"].Value = attValue.Attribute.Group.Id;
                        }
                        if (attValue.ValidFrom.HasValue)
                        {
                            tblAttributeSetValues.Fields["GültigVom"].Value = attValue.ValidFrom.Value;
                        }
                        if (attValue.ValidTo.HasValue)
                        {
                            tblAttributeSetValues.Fields["GültigBis"].Value = attValue.ValidTo.Value;
                        }
                        // For user and date values the referenced value row is only a placeholder,
                        // so the chosen value, its type and memo are serialized as XML into Memo;
                        // GetAttributesFromSet recognises the XML declaration and restores name
                        // and memo from it.
                        if (attValue.ValueType == DataModel.AttributeValue.ValueTypeEnum.Date || attValue.ValueType == DataModel.AttributeValue.ValueTypeEnum.User)
                        {
                            AttributeValueSerialization serialization = new AttributeValueSerialization(attValue.ValueType, attValue.Name, attValue.Memo);
                            XmlSerializer xmlSerializer = new XmlSerializer(typeof(AttributeValueSerialization));
                            StringWriter stringWritter = new StringWriter();
                            xmlSerializer.Serialize(stringWritter, serialization);
                            tblAttributeSetValues.Fields["Memo"].Value = stringWritter.ToString();
                        }
                        else if (!String.IsNullOrEmpty(attValue.Memo))
                        {
                            tblAttributeSetValues.Fields["Memo"].Value = attValue.Memo;
                        }
                        tblAttributeSetValues.Insert(Interop.DbServer.OrgDbNavEnum.Orgdbnav_First);
                        // Flags are reset only after a successful insert; an exception leaves them
                        // set for this and all later values.
                        attValue.IsNewInSet = false;
                        attValue.IsDirty = false;
                    }
                }
            }
            catch
            {
                throw;
            }
        }
        /// <summary>
        /// Reads the Merkmalsetwerte rows of the set positioned by GetAttributeSetValues and turns
        /// each into values. A row with a value ID yields one concrete value, added to results and
        /// attValuesExtended; a row with only an attribute or group ID is expanded into all its
        /// values in attValuesExtended, or, when noValues is true, represented by one placeholder
        /// value in results.
        /// </summary>
        private IList<DataModel.AttributeValue> GetAttributesFromSet(ref List<AttributeValue> attValuesExtended, Boolean noValues)
        {
            try
            {
                DateTime currentDate = DateTime.Now.Date;
                var results = new List<DataModel.AttributeValue>();

                Interop.DbServer.Table tblGroups = this.AttributeTable(AttributeCategory.Group);
                Interop.DbServer.Table tblAttributes = this.AttributeTable(AttributeCategory.Attribute);
                Interop.DbServer.Table tblAttributeValues = this.AttributeTable(AttributeCategory.Value);
                Interop.DbServer.Table tblAttributeSetValues = this._database.Tables["Merkmalsetwerte"];
                // The walk starts from the top of Merkmalsetwerte and treats every row it reaches
                // as a member of the current set.
                tblAttributeSetValues.GoTop(Interop.DbServer.OrgDbNavEnum.Orgdbnav_First);
                while (!tblAttributeSetValues.Eof)
                {
                    String valueId = tblAttributeSetValues.Fields["WertID"].Value.ToString();
                    String attId = tblAttributeSetValues.Fields["MerkmalID"].Value.ToString();
                    String groupId = tblAttributeSetValues.Fields["GruppeID"].Value.ToString();
                    if (!String.IsNullOrEmpty(valueId))
                    {
                        // The value is found by ID, then its attribute through the field named by
                        // the value table's first master relation's detail index, and the group
                        // the same way from the attribute, leaving all three tables on matching
                        // records.
                        tblAttributeValues.Indexes.SetActiveIndex("ID");
                        tblAttributeValues.Find(valueId, Interop.DbServer.OrgDbNavEnum.Orgdbnav_First);
                        tblAttributes.Indexes.SetActiveIndex("ID");
                        tblAttributes.Find(tblAttributeValues.Fields[tblAttributeValues.MasterRelations[0].DetailIndex.Name].Value.ToString(), Interop.DbServer.OrgDbNavEnum.Orgdbnav_First);
                        tblGroups.Indexes.SetActiveIndex("ID");
                        tblGroups.Find(tblAttributes.Fields[tblAttributes.MasterRelations[0].DetailIndex.Name].Value.ToString(), Interop.DbServer.OrgDbNavEnum.Orgdbnav_First);

                        // Dates and memo stored with the set take precedence; an empty date or
                        // memo falls back to the value table's own GültigVom, GültigBis or
                        // Beschreibung.
                        DateTime? valueValidFrom = this.GetValueAsNullableDate((DateTime)tblAttributeSetValues.Fields["GültigVom"].Value);
                        DateTime? valueValidTo = this.GetValueAsNullableDate((DateTime)tblAttributeSetValues.Fields["GültigBis"].Value);

                        String memo = tblAttributeSetValues.Fields["Memo"].Value.ToString();
                        AttributeValue.ValueTypeEnum valueType = AttributeValue.ValueTypeEnum.Regular;
                        if (valueValidFrom == null)
                        {
                            valueValidFrom = this.GetValueAsNullableDate((DateTime)tblAttributeValues.Fields["GültigVom"].Value);
                        }
                        if (valueValidTo == null)
                        {
                            valueValidTo = this.GetValueAsNullableDate((DateTime)tblAttributeValues.Fields["GültigBis"].Value);
                        }
                        if (string.IsNullOrEmpty(memo))
                        {
                            memo = tblAttributeValues.Fields["Beschreibung"].Value.ToString();
                        }
                        // Same validity test as for sets: in edit mode every value is kept,
                        // otherwise, for example, a value valid from tomorrow is left out.
                        if (this._editAttributeSets == true || 
                            ((valueValidFrom == null || valueValidFrom <= currentDate) 
                             &&
                             (valueValidTo == null || currentDate <= valueValidTo)))
                        {
                            String valueAttId = tblAttributeValues.Fields["ID"].Value.ToString();
                            String valueAttOid = tblAttributeValues.RecordOid;
                            String valueName = tblAttributeValues.Fields["Wert"].Value.ToString();
                            //Store type information in memo
                            if (valueName == DataModel.DefaultNames.Username || valueName == DataModel.DefaultNames.CurrentDate)
                            {
                                // The XML holds the concrete user name or date and its memo as
                                // written by AddAttributeSetValues; they replace the placeholder
                                // name and the memo read above, and the value type is set to
                                // match.
                                if (memo.Contains("<?xml version"))
                                {
                                    if (valueName == DataModel.DefaultNames.Username)
                                    {
                                        valueType = AttributeValue.ValueTypeEnum.User;
                                    }
                                    else if (valueName == DataModel.DefaultNames.CurrentDate)
                                    {
                                        valueType = AttributeValue.ValueTypeEnum.Date;
                                    }
                                    XmlSerializer xmlSerializer = new XmlSerializer(typeof(AttributeValueSerialization));
                                    TextReader stringReader = new StringReader(memo);
                                    AttributeValueSerialization serialization = (AttributeValueSerialization)xmlSerializer.Deserialize(stringReader);
                                    valueName = serialization.Value;
                                    memo = serialization.Memo;
                                }
                                else
                                {
                                    // A placeholder row without serialized XML has no chosen user
                                    // or date and is skipped; the cursor has to advance before
                                    // continue, or the loop would read the same row again.
                                    tblAttributeSetValues.Skip(1, Interop.DbServer.OrgDbNavEnum.Orgdbnav_First);
                                    continue;
                                }
                            }
                            String process = tblAttributeValues.Fields["OSWFG_Vorgang"].Value.ToString();
                            String workflowId = tblAttributeValues.Fields["OSWFG_WorkflowID"].Value.ToString();
                            String workflowName = tblAttributeValues.Fields["OSWFG_WorkflowName"].Value.ToString();
                            // The cast expects Position to hold an Int32; any other type throws
                            // and ends the whole read.
                            Int32 position = (Int32)tblAttributeValues.Fields["Position"].Value;
                            Model.User responsible = null;
                            IList<Model.User> users = null;
                            // For a value with a workflow, the responsible user is looked up, and
                            // when the lookup reports the responsibility as disabled the full
                            // Users list is attached to the value.
                            if (!String.IsNullOrEmpty(workflowId))
                            {
                                Boolean disabled;
                                Boolean isSingle;
                                responsible = this._oswfgRepository.GetWorkflowResponsibility(workflowId, out disabled, out isSingle);
                                if (disabled)
                                {
                                    users = this.Users;
                                }
                            }
                            tblGroups.Indexes.SetActiveIndex("ID");
                            // Group, attribute and value objects are built from the current
                            // records of the three tables positioned above.
                            var group = new DataModel.Group(tblGroups.Fields["Gruppe"].Value.ToString(), tblGroups.Fields["ID"].Value.ToString(), tblGroups.Fields["OSWFG_Vorgang"].Value.ToString(), tblGroups.Fields["OSWFG_WorkflowID"].Value.ToString(), tblGroups.Fields["OSWFG_WorkflowName"].Value.ToString(), (Int32)tblGroups.Fields["Position"].Value, tblGroups.RecordOid);
                            var att = new DataModel.Attribute(tblAttributes.Fields["Merkmal"].Value.ToString(), tblAttributes.Fields["ID"].Value.ToString(), group, tblAttributes.Fields["OSWFG_Vorgang"].Value.ToString(), tblAttributes.Fields["OSWFG_WorkflowID"].Value.ToString(), tblAttributes.Fields["OSWFG_WorkflowName"].Value.ToString(), (Int32)tblAttributes.Fields["Position"].Value, tblAttributes.RecordOid);
                            var attValue = new DataModel.AttributeValue(valueName, valueId, memo, valueValidFrom, valueValidTo, att, process, workflowId, workflowName, position, valueAttOid, responsible, users);
                            attValue.IsNew = true;
                            attValue.IsInSet = true;
                            attValue.ValueType = valueType;
                            results.Add(attValue);
                            // The concrete value goes into both lists, unlike attribute and group
                            // rows below, which fill only one of them.
                            attValuesExtended.Add(attValue);
                        }
                    }
                    else if (!String.IsNullOrEmpty(attId))
                    {
                        tblAttributes.Indexes.SetActiveIndex("ID");
                        tblAttributes.Find(attId, Interop.DbServer.OrgDbNavEnum.Orgdbnav_First);
                        tblGroups.Indexes.SetActiveIndex("ID");
                        tblGroups.Find(tblAttributes.Fields[tblAttributes.MasterRelations[0].DetailIndex.Name].Value.ToString(), Interop.DbServer.OrgDbNavEnum.Orgdbnav_First);
                        var group = new DataModel.Group(tblGroups.Fields["Gruppe"].Value.ToString(), tblGroups.Fields["ID"].Value.ToString(), tblGroups.Fields["OSWFG_Vorgang"].Value.ToString(), tblGroups.Fields["OSWFG_WorkflowID"].Value.ToString(), tblGroups.Fields["OSWFG_WorkflowName"].Value.ToString(), (Int32)tblGroups.Fields["Position"].Value, tblGroups.RecordOid);
                        var att = new DataModel.Attribute(tblAttributes.Fields["Merkmal"].Value.ToString(), tblAttributes.Fields["ID"].Value.ToString(), group, tblAttributes.Fields["OSWFG_Vorgang"].Value.ToString(), tblAttributes.Fields["OSWFG_WorkflowID"].Value.ToString(), tblAttributes.Fields["OSWFG_WorkflowName"].Value.ToString(), (Int32)tblAttributes.Fields["Position"].Value, tblAttributes.RecordOid);
                        att.IsInSet = true;
                        // With noValues true the attribute itself is listed through a placeholder
                        // value; otherwise all its values go into attValuesExtended only.
                        // GetAttributeValues moves the attribute table, which does not affect
                        // later rows because each row looks up its records again.
                        if (!noValues)
                        {
                            attValuesExtended.AddRange(this.GetAttributeValues(att).ToList());
                        }
                        else
                        {
                            results.Add(new AttributeValue(att));
                        }
                    }
                    else if (!String.IsNullOrEmpty(groupId))
                    {
                        tblGroups.Indexes.SetActiveIndex("ID");
                        tblGroups.Find(groupId, Interop.DbServer.OrgDbNavEnum.Orgdbnav_First);
                        var group = new DataModel.Group(tblGroups.Fields["Gruppe"].Value.ToString(), tblGroups.Fields["ID"].Value.ToString(), tblGroups.Fields["OSWFG_Vorgang"].Value.ToString(), tblGroups.Fields["OSWFG_WorkflowID"].Value.ToString(), tblGroups.Fields["OSWFG_WorkflowName"].Value.ToString(), (Int32)tblGroups.Fields["Position"].Value, tblGroups.RecordOid);
                        group.IsInSet = true;
                        // For a group row the expansion runs over every attribute of the group and
                        // every value of each attribute.
                        if (!noValues)
                        {
                            foreach (var attribute in this.GetAttributes(group))
                            {
                                attValuesExtended.AddRange(this.GetAttributeValues(attribute).ToList());
                            }
                        }
                        else
                        {
                            // The placeholder wraps an attribute built from the group alone.
                            results.Add(new AttributeValue(new DataModel.Attribute(group)));
                        }
                    }
                    // Every path that does not skip early ends here, so rows with none of the
                    // three IDs are passed over.
                    tblAttributeSetValues.Skip(1, Interop.DbServer.OrgDbNavEnum.Orgdbnav_First);
                }

                return results;
            }
            catch
            {
                throw;
            }
        }
        /// <summary>
        /// The process takes precedence: a value with both process and workflow ID creates only the
        /// process, and with neither nothing is created.
        /// </summary>
        private void AddProcess(DataModel.AttributeValue attValue)
        {
            try
            {
                if (!String.IsNullOrEmpty(attValue.Process))
                {
                    this._oswfgRepository.CreateProcess(attValue.Process);
                }
                else if (!string.IsNullOrEmpty(attValue.WorkflowId))
                {
                    this._oswfgRepository.CreateWorkflow(attValue.WorkflowId, attValue.WorkflowResponsible);
                }
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Resolves a category to its table by the names read from the properties; CurrentAttribute
        /// has no configured table and yields null, so its reads pass _activeTable explicitly.
        /// </summary>
        private Interop.DbServer.Table AttributeTable(AttributeCategory cat)
        {
            switch (cat)
            {
                case AttributeCategory.Group:
                    return this._database.Tables[this._groupTableName];
                case AttributeCategory.Attribute:
                    return this._database.Tables[this._attributeTableName];
                case AttributeCategory.Value:
                    return this._database.Tables[this._attributeValuesTableName];
                default:
                    return null;
            }
        }
        /// <summary>
        /// Usable only for Group, Attribute and Value; with CurrentAttribute the null table would
        /// make the field lookups fail.
        /// </summary>
        private Array FieldArray(AttributeCategory cat)
        {
            Interop.DbServer.Table tbl = this.AttributeTable(cat);
            return this.FieldArray(tbl, cat);
        }
        /// <summary>
        /// Builds the field request list for GetValues; the index of each field in the list is the
        /// row at which its data comes back, and AddRequestToList checks it against the
        /// FieldPosition the readers use, so adding or reordering a field needs the same change in
        /// FieldPosition and in the reader.
        /// </summary>
        private Array FieldArray(Interop.DbServer.Table tbl, AttributeCategory cat)
        {
            List<Object> requests = new List<object>();
            switch (cat)
            {
                case AttributeCategory.Group:
                    this.AddRequestToList(requests, tbl.Fields["Gruppe"], FieldPosition.Name);
                    this.AddRequestToList(requests, tbl.Fields["ID"], FieldPosition.Id);
                    this.AddRequestToList(requests, tbl.Fields["OSWFG_Vorgang"], FieldPosition.Process);
                    this.AddRequestToList(requests, tbl.Fields["OSWFG_WorkflowID"], FieldPosition.WorkflowId);
                    this.AddRequestToList(requests, tbl.Fields["OSWFG_WorkflowName"], FieldPosition.WorkflowName);
                    this.AddRequestToList(requests, tbl.Fields["Position"], FieldPosition.Position);
                    break;
                case AttributeCategory.Attribute:
                    this.AddRequestToList(requests, tbl.Fields["Merkmal"], FieldPosition.Name);
                    this.AddRequestToList(requests, tbl.Fields["ID"], FieldPosition.Id);
                    this.AddRequestToList(requests, tbl.Fields["OSWFG_Vorgang"], FieldPosition.Process);
                    this.AddRequestToList(requests, tbl.Fields["OSWFG_WorkflowID"], FieldPosition.WorkflowId);
                    this.AddRequestToList(requests, tbl.Fields["OSWFG_WorkflowName"], FieldPosition.WorkflowName);
                    this.AddRequestToList(requests, tbl.Fields["Position"], FieldPosition.Position);
                    break;
                case AttributeCategory.Value:
                    // Only the value layout requests memo and validity dates, since only
                    // ReadAttributeValue reads those rows.
                    this.AddRequestToList(requests, tbl.Fields["Wert"], FieldPosition.Name);
                    this.AddRequestToList(requests, tbl.Fields["ID"], FieldPosition.Id);
                    this.AddRequestToList(requests, tbl.Fields["OSWFG_Vorgang"], FieldPosition.Process);
                    this.AddRequestToList(requests, tbl.Fields["OSWFG_WorkflowID"], FieldPosition.WorkflowId);
                    this.AddRequestToList(requests, tbl.Fields["OSWFG_WorkflowName"], FieldPosition.WorkflowName);
                    this.AddRequestToList(requests, tbl.Fields["Position"], FieldPosition.Position);
                    this.AddRequestToList(requests, tbl.Fields["Beschreibung"], FieldPosition.Memo);
                    this.AddRequestToList(requests, tbl.Fields["GültigVom"], FieldPosition.ValidFrom);
                    this.AddRequestToList(requests, tbl.Fields["GültigBis"], FieldPosition.ValidTo);
                    break;
                // Stores Beschreibung, GültigVom, GültigBis, Merkmal and Gruppe in the slots named
                // Process through Memo, in that order.
                case AttributeCategory.CurrentAttribute:
                    this.AddRequestToList(requests, tbl.Fields["Wert"], FieldPosition.Name);
                    this.AddRequestToList(requests, tbl.Fields["ID"], FieldPosition.Id);
                    this.AddRequestToList(requests, tbl.Fields["Beschreibung"], FieldPosition.Process);
                    this.AddRequestToList(requests, tbl.Fields["GültigVom"], FieldPosition.WorkflowId);
                    this.AddRequestToList(requests, tbl.Fields["GültigBis"], FieldPosition.WorkflowName);
                    this.AddRequestToList(requests, tbl.Fields["Merkmal"], FieldPosition.Position);
                    this.AddRequestToList(requests, tbl.Fields["Gruppe"], FieldPosition.Memo);
                    break;
            }
            // A category with no case produces an empty request array.
            return requests.ToArray();
        }
        /// <summary>
        /// The check runs only in debug builds, where it catches a request added out of
        /// FieldPosition order.
        /// </summary>
        private void AddRequestToList(List<Object> requests, Object request, FieldPosition expectedPosition)
        {
            Debug.Assert(requests.Count == (int)expectedPosition);
            requests.Add(request);
        }
        /// <summary>
        /// Reads one group per column of the array. The oid comes from row FieldPosition.Oid (-2),
        /// so the code relies on the returned array's first dimension starting at -2 or below; a
        /// Position that does not parse as an integer becomes 0.
        /// </summary>
        private IList<DataModel.Group> ReadGroups(Object[,] groupArray)
        {
            var results = new List<DataModel.Group>();
            for (Int32 i = 0; i <= groupArray.GetUpperBound(1); i++)
            {
                String oid = (string)groupArray[(int)FieldPosition.Oid, i];
                String name = (string)groupArray[(int)FieldPosition.Name, i];
                String id = (string)groupArray[(int)FieldPosition.Id, i];
                String process = (string)groupArray[(int)FieldPosition.Process, i];
                String workflowId = (string)groupArray[(int)FieldPosition.WorkflowId, i];
                String workflowName = (string)groupArray[(int)FieldPosition.WorkflowName, i];
                Int32 position;
                Int32.TryParse(groupArray[(int)FieldPosition.Position, i].ToString(), out position);
                results.Add(new DataModel.Group(name, id, process, workflowId, workflowName, position, oid));
            }
            return results;
        }
        /// <summary>
        /// Same column layout as ReadGroups; every attribute read is assigned to the given group.
        /// </summary>
        private IList<DataModel.Attribute> ReadAttributes(Object[,] attributesArray, DataModel.Group group)
        {
            var results = new List<DataModel.Attribute>();
            for (Int32 i = 0; i <= attributesArray.GetUpperBound(1); i++)
            {
                String oid = (string)attributesArray[(int)FieldPosition.Oid, i];
                String name = (string)attributesArray[(int)FieldPosition.Name, i];
                String id = (string)attributesArray[(int)FieldPosition.Id, i];
                String process = (string)attributesArray[(int)FieldPosition.Process, i];
                String workflowId = (string)attributesArray[(int)FieldPosition.WorkflowId, i];
                String workflowName = (string)attributesArray[(int)FieldPosition.WorkflowName, i];
                Int32 position = 0;
                Int32.TryParse(attributesArray[(int)FieldPosition.Position, i].ToString(), out position);
                results.Add(new DataModel.Attribute(name, id, group, process, workflowId, workflowName, position, oid));
            }
            return results;
        }
        /// <summary>
        /// Only the first row decides the shape: the Username placeholder gives one value per
        /// database user, each with the placeholder's ID, oid and dates and a Position equal to the
        /// user's index (0, 1, 2 ...); the CurrentDate placeholder gives a single ContentPicker
        /// value of type Date; anything else turns every row into a regular value. In the two
        /// placeholder cases further rows are not read.
        /// </summary>
        private IList<DataModel.AttributeValue> ReadAttributeValues(Object[,] attributeValuesArray, DataModel.Attribute attribute)
        {
            var attVal = this.ReadAttributeValue(attributeValuesArray, 0, attribute);
            List<DataModel.AttributeValue> values = new List<DataModel.AttributeValue>();
            if (attVal.Name == DataModel.DefaultNames.Username)
            {
                var users = this.Users;
                Int32 i = 0;
                foreach (var user in users)
                {
                    var att = new DataModel.AttributeValue(user.Name, attVal.Id, attVal.Memo, attVal.ValidFrom, attVal.ValidTo, attVal.Attribute, attVal.Process, attVal.WorkflowId, attVal.WorkflowName, i, attVal.Oid);
                    att.ValueType = AttributeValue.ValueTypeEnum.User;
                    values.Add(att);
                    i++;
                }
            }
            else if (attVal.Name == DataModel.DefaultNames.CurrentDate)
            {
                var att = new DataModel.AttributeValue(DataModel.DefaultNames.ContentPicker, attVal.Id, attVal.Memo, attVal.ValidFrom, attVal.ValidTo, attVal.Attribute, attVal.Process, attVal.WorkflowId, attVal.WorkflowName, attVal.Position, attVal.Oid);
                att.ValueType = AttributeValue.ValueTypeEnum.Date;
                values.Add(att);
            }
            else
            {
                for (Int32 i = 0; i <= attributeValuesArray.GetUpperBound(1); i++)
                {
                    values.Add(this.ReadAttributeValue(attributeValuesArray, i, attribute));
                }
            }
            return values;
        }
        /// <summary>
        /// Builds one value from column position. Process, workflow ID and workflow name are
        /// inherited as one unit: the value's own when it has a workflow ID or a process, else the
        /// attribute's, else the group's; a value with neither under an attribute with workflow W
        /// gets W together with the attribute's process and workflow name.
        /// </summary>
        private DataModel.AttributeValue ReadAttributeValue(Object[,] attributeValuesArray, Int32 position, DataModel.Attribute attribute)
        {
            String oid = (string)attributeValuesArray[(int)FieldPosition.Oid, position];
            String name = (string)attributeValuesArray[(int)FieldPosition.Name, position];
            String id = (string)attributeValuesArray[(int)FieldPosition.Id, position];
            String process = (string)attributeValuesArray[(int)FieldPosition.Process, position];
            String workflowId = (string)attributeValuesArray[(int)FieldPosition.WorkflowId, position];
            String workflowName = (string)attributeValuesArray[(int)FieldPosition.WorkflowName, position];
            Int32 attrPosition = 0;
            Int32.TryParse(attributeValuesArray[(int)FieldPosition.Position, position].ToString(), out attrPosition);
            String memo = (string)attributeValuesArray[(int)FieldPosition.Memo, position];
            // Empty dates come back as the zero OLE Automation date and become null.
            DateTime? validFrom = this.GetValueAsNullableDate((DateTime)attributeValuesArray[(int)FieldPosition.ValidFrom, position]);
            DateTime? validTo = this.GetValueAsNullableDate((DateTime)attributeValuesArray[(int)FieldPosition.ValidTo, position]);
            Model.User responsible = null;
            IList<Model.User> users = null;
            String currentProcess = null;
            String currentWorkflowId = null;
            String currentWorkflowName = null;
            // Without an OSWFG repository no process or workflow is attached, not even the value's
            // own.
            if (this._oswfgRepository != null)
            {
                if (!string.IsNullOrEmpty(workflowId) || !string.IsNullOrEmpty(process))
                {
                    currentProcess = process;
                    currentWorkflowId = workflowId;
                    currentWorkflowName = workflowName;
                }
                else if (!string.IsNullOrEmpty(attribute.WorkflowId) || !string.IsNullOrEmpty(attribute.Process))
                {
                    currentProcess = attribute.Process;
                    currentWorkflowId = attribute.WorkflowId;
                    currentWorkflowName = attribute.WorkflowName;
                }
                else if (!string.IsNullOrEmpty(attribute.Group.WorkflowId) || !string.IsNullOrEmpty(attribute.Group.Process))
                {
                    currentProcess = attribute.Group.Process;
                    currentWorkflowId = attribute.Group.WorkflowId;
                    currentWorkflowName = attribute.Group.WorkflowName;
                }
                if (!string.IsNullOrEmpty(currentWorkflowId))
                {
                    Boolean disabled;
                    Boolean isSingle;
                    // Responsibility is looked up for the inherited workflow too, so a value can
                    // get a responsible user from its attribute or group.
                    responsible = this._oswfgRepository.GetWorkflowResponsibility(currentWorkflowId, out disabled, out isSingle);
                    if (disabled)
                    {
                        users = this.Users;
                    }
                }
            }
            return new DataModel.AttributeValue(name, id, memo, validFrom, validTo, attribute, currentProcess, currentWorkflowId, currentWorkflowName, attrPosition, oid, responsible, users);
        }
        /// <summary>
        /// Reads stored rows in the CurrentAttribute layout and builds detached values: group and
        /// attribute are stubs holding only their names, Id and Oid are empty, and the row's own ID
        /// and oid go into AddedId and AddedOid so UpdateAttribute and RemoveAttribute can find the
        /// row.
        /// </summary>
        private IList<DataModel.AttributeValue> ReadAddedAttributeValues(Object[,] attributeValuesArray)
        {
            List<DataModel.AttributeValue> attValues = new List<DataModel.AttributeValue>();
            for (Int32 i = 0; i <= attributeValuesArray.GetUpperBound(1); i++)
            {
                String oid = (string)attributeValuesArray[(int)FieldPosition.Oid, i];
                String name = (string)attributeValuesArray[(int)FieldPosition.Name, i];
                String id = (string)attributeValuesArray[(int)FieldPosition.Id, i];
                // The slot names come from the shared enum; under the CurrentAttribute layout
                // Process holds the memo, WorkflowId and WorkflowName the dates, Position the
                // attribute name and Memo the group name.
                String memo = (string)attributeValuesArray[(int)FieldPosition.Process, i];
                DateTime? validFrom = this.GetValueAsNullableDate((DateTime)attributeValuesArray[(int)FieldPosition.WorkflowId, i]);
                DateTime? validTo = this.GetValueAsNullableDate((DateTime)attributeValuesArray[(int)FieldPosition.WorkflowName, i]);
                String attName = (string)attributeValuesArray[(int)FieldPosition.Position, i];
                String groupName = (string)attributeValuesArray[(int)FieldPosition.Memo, i];
                var baseAtt = new DataModel.AttributeValue(name, String.Empty, memo, validFrom, validTo, new DataModel.Attribute(attName, String.Empty, new DataModel.Group(groupName, String.Empty, String.Empty, String.Empty, String.Empty, 0, String.Empty), String.Empty, String.Empty, String.Empty, 0, String.Empty), String.Empty, String.Empty, String.Empty, 0, String.Empty);
                baseAtt.IsAdded = true;
                baseAtt.AddedId = id;
                baseAtt.AddedOid = oid;
                attValues.Add(baseAtt);
            }
            return attValues;
        }
        /// <summary>
        /// Positions Merkmalsets on the set so that GetAttributesFromSet walks that set's member
        /// rows; in set-editing mode attribute and group members come back as placeholders instead
        /// of being expanded.
        /// </summary>
        private IList<AttributeValue> GetAttributeSetValues(String setOid, ref List<AttributeValue> attributeValuesExtended)
        {
            if (String.IsNullOrEmpty(setOid))
            {
                throw new ArgumentNullException("attributeSet", "attribute set is null");
            }

            this._database.Tables["Merkmalsets"].FindOid(setOid, Interop.DbServer.OrgDbNavEnum.Orgdbnav_First);
            if (!this._editAttributeSets)
            {
                return this.GetAttributesFromSet(ref attributeValuesExtended, false);
            }
            else
            {
                return this.GetAttributesFromSet(ref attributeValuesExtended, true);
            }
        }
        /// <summary>
        /// The zero OLE Automation date marks an empty date in the values read here and becomes
        /// null; every other value, including a time on that same day, is returned unchanged.
        /// </summary>
        private DateTime? GetValueAsNullableDate(DateTime value)
        {
            if (value == DateTime.FromOADate(0))
                return null;
            else
                return value;
        }
        /// <summary>
        /// Returns the table named by a property of another table, or null when the table is null,
        /// the property name is empty or the property is absent.
        /// </summary>
        private Interop.DbServer.Table TableFromPropety(Interop.DbServer.Table tableWithProperty, String propertyName)
        {
            if (tableWithProperty == null || string.IsNullOrEmpty(propertyName) || !tableWithProperty.Properties.IsItem(propertyName))
            {
                return null;
            }
            return this._database.Tables[tableWithProperty.Properties[propertyName].Value];
        }
        /// <summary>
        /// Describes the parent record for failure lists: "master name: " when the parent's active
        /// master has a Name field, then first name, name and Zusatz of the parent, the first two
        /// each followed by a space; master "North", Vorname "Ann", Name "Lee", no Zusatz gives
        /// "North: Ann Lee ". Only when nothing was found does it fall back to "ID: " plus the
        /// parent's ID.
        /// </summary>
        private String GetActiveMasterRecordInfo()
        {
            String recordInfo = "";
            if (this._activeTableParent.ActiveMaster != null && this._activeTableParent.ActiveMaster.Fields.IsItem("Name"))
            {
                recordInfo = String.Format("{0}: ", this._activeTableParent.ActiveMaster.Fields["Name"].Value);
            }
            if (this._activeTableParent.Fields.IsItem("Vorname"))
            {
                recordInfo += String.Format("{0} ", this._activeTableParent.Fields["Vorname"].Value);
            }
            if (this._activeTableParent.Fields.IsItem("Name"))
            {
                recordInfo += String.Format("{0} ", this._activeTableParent.Fields["Name"].Value);
            }
            if (this._activeTableParent.Fields.IsItem("Zusatz"))
            {
                recordInfo += this._activeTableParent.Fields["Zusatz"].Value.ToString();
            }
            if (string.IsNullOrEmpty(recordInfo) && this._activeTableParent.Fields.IsItem("ID"))
            {
                recordInfo = "ID: " + this._activeTableParent.Fields["ID"].Value.ToString();
            }
            return recordInfo;
        }

        /// <summary>
        /// Selects the configured table and field layout; CurrentAttribute stands for the stored
        /// attribute rows of the active table.
        /// </summary>
        private enum AttributeCategory
        {
            Group,
            Attribute,
            Value,
            CurrentAttribute
        }
        //Field positions defined in FieldArray() methods
        private enum FieldPosition
        {
            /// <summary>
            /// Row of the record oid in arrays returned by GetValues, lying below the requested
            /// fields.
            /// </summary>
            Oid = -2,
            /// <summary>
            /// Name through ValidTo (0 to 8) must follow the order in which FieldArray requests
            /// fields.
            /// </summary>
            Name = 0,
            Id,
            Process,
            WorkflowId,
            WorkflowName,
            Position,
            Memo,
            ValidFrom,
            ValidTo,
            AddedAttribute = 9,
            AddedGroup
        }
    }
}
