/*
 * Declares an empty internal class with only a parameterless constructor.
 */
namespace braraVio.CRM.Attributes.Gui {
  internal class GridViewDataContext {
    #region Constructors
    public GridViewDataContext() {
    }
    #endregion
  }
}
