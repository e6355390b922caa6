/*
 * Lets a model fill itself from a parsed JsonObjectTree.
 */
namespace braraVio.OrgDataFacade.Public.ComponentModel {
  public interface IJsonAware {
    #region Methods

    void FromJson(JsonObjectTree jsonData);

    #endregion Methods
  }
}
