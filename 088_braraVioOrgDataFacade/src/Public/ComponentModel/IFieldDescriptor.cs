/*
 * Pairs a field name with a settable expression string.
 */
namespace braraVio.OrgDataFacade.Public.ComponentModel {
  public interface IFieldDescriptor {
    #region Properties

    string Expression { get; set; }
    string Name { get; set; }

    #endregion Properties
  }
}
