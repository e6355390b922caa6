/*
 * Describes an index by name, display name, title and Expresssion string.
 */
namespace braraVio.OrgDataFacade.Public.Model {
  public interface IOrgDataIndexDescriptor {
    string DisplayName { get; }
    string Expresssion { get; }
    string Name { get; set; }
    string Title { get; }
  }
}
