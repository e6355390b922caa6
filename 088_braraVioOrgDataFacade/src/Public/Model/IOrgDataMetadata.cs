/*
 * Describes how one application member maps to a database table and column, with its type,
 * default, lookup name, size and precision limits, and validation expression and message key.
 * CanValidateOnClient, ConvertOnSave and UniqueId are read-only; the rest can be set.
 */
namespace braraVio.OrgDataFacade.Public.Model {
  public interface IOrgDataMetadata {
    #region Properties

    string AppMember { get; set; }
    string AppMemberType { get; set; }
    string AppType { get; set; }
    bool CanValidateOnClient { get; }
    string ConvertOnSave { get; }
    string DatabaseColumn { get; set; }
    string DatabaseTable { get; set; }

    string DatabaseType {
      get;
      set;
    }

    string DefaultValue { get; set; }
    bool IsReadonly { get; set; }
    string LookupName { get; set; }
    int MaxSize { get; set; }
    int MinSize { get; set; }
    int Precision { get; set; }
    int UniqueId { get; }
    string ValidationErrorMessageKey { get; set; }
    string ValidationExpression { get; set; }

    #endregion Properties
  }
}
