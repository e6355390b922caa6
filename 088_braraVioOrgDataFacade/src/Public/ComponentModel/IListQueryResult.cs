using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.ServiceModel;
using braraVio.OrgDataFacade.Public.Model;

namespace braraVio.OrgDataFacade.Public.ComponentModel
{
  /// <summary>
  /// A datacontract holding a part of the full list
  /// </summary>
  public interface IListQueryResult
  {
    #region Properties

    /// <summary>
    /// Gets the number of records in the list.
    /// </summary>
    /// <value>
    /// The number of records in the list.
    /// </value>
    [DataMember]
    int CountRecords {
      // Number of records in the full list, not only those held in List.
      get;
      set;
    }

    /// <summary>
    /// Gets the current record.
    /// </summary>
    /// <value>
    /// The current record.
    /// </value>
    [DataMember]
    int CurrentRecord {
      // Position of the current record within the full list.
      get;
      set;
    }

    /// <summary>
    /// Gets the index.
    /// </summary>
    /// <value>
    /// The index.
    /// </value>
    [DataMember]
    string Index {
      // Name of the index the list is ordered by, as a string.
      get;
      set;
    }

    /// <summary>
    /// Gets the oid.
    /// </summary>
    /// <value>
    /// The oid.
    /// </value>
    [DataMember]
    string Oid {
      // Identifier of the current record, carried as a string here, whereas
      // IOrgDataIdentification.Oid is a Guid.
      get;
      set;
    }

    /// <summary>
    /// Gets a value indicating whether success.
    /// </summary>
    /// <value>
    /// true if success, false if not.
    /// </value>
    [DataMember]
    bool Success {
      // Whether the query succeeded; read this before using List or the counts.
      get;
      set;
    }

    /// <summary>
    /// Gets the table.
    /// </summary>
    /// <value>
    /// The table.
    /// </value>
    [DataMember]
    string Table {
      // Source table name for the records in List.
      get;
      set;
    }

    /// <summary>
    /// Gets the type.
    /// </summary>
    /// <value>
    /// The type.
    /// </value>
    [DataMember]
    Type Type { get; }

    /// <summary>
    /// Gets the value.
    /// </summary>
    /// <value>
    /// The value.
    /// </value>
    [DataMember]
    string Value {
      // The lookup value the query was positioned on, kept as a string.
      get;
      set;
    }

    /// <summary>
    /// Gets the list.
    /// </summary>
    /// <value>
    /// The list.
    /// </value>
    [DataMember]
    IEnumerable List {
      // Untyped view of the records; the generic interface hides this with a typed List.
      get;
      set;
    }

    #endregion Properties
  }

  /// <summary>
  /// Provides the contract data for querying OrgData records on the 
  /// client side. 
  /// </summary>
  public interface IListQueryResult<T>: IListQueryResult where T:IOrgDataIdentification
  {
    #region Properties

    /// <summary>
    /// Gets the list.
    /// </summary>
    /// <value>
    /// The list.
    /// </value>
    new IEnumerable<T> List {
      // Hides the non-generic List with the same name; implementations need to keep both views
      // pointing at the same records.
      get;
      set;
    }

    #endregion Properties

    #region Methods

    /// <summary>
    /// Binary form of the result for transport or storage.
    /// </summary>
    byte[] ToBinaryArray();

    /// <summary>
    /// JSON form of the result.
    /// </summary>
    string ToJson();

    #endregion Methods
  }
}
