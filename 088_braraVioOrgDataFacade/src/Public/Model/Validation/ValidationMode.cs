using System.Runtime.Serialization;

namespace braraVio.OrgDataFacade.Public.Model.Validation
{
  /// <summary>
  /// Whether a rule runs on the client or has to be checked by the server.
  /// </summary>
  [DataContract]
  public enum ValidationMode
  {
    /// <summary>
    /// The local validation mode.
    /// </summary>
    [EnumMember]
    LocalValidation,
    /// <summary>
    /// The remote validation mode. 
    /// </summary>
    [EnumMember]
    RemoteValidation,
    XPathLike = LocalValidation
  }
}
