/*
 * Holds one data operation failure: an int error code, exception type name, message and message
 * key, table and field.
 */
namespace braraVio.OrgDataFacade.Public.ComponentModel {
  public interface IDataOperationError {
    #region Properties

    int ComError { get; set; }
    string ExceptionTypename { get; set; }
    string Fieldname { get; set; }
    string Message { get; set; }
    string MessageKey { get; set; }
    string Tablename { get; set; }

    #endregion Properties
  }
}
