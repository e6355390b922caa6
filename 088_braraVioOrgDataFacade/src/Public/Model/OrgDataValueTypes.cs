using System;
using System.Runtime.Serialization;

namespace braraVio.OrgDataFacade.Public.Model {
  /// <summary>
  /// Defines the value types of a data value.
  /// </summary>
  [DataContract]
  [Flags]
  public enum OrgDataValueTypes {
    [EnumMember]
    Long = 3,

    [EnumMember]
    Double = 5,

    [EnumMember]
    Date = 7,

    [EnumMember]
    Bstr = 8,

    [EnumMember]
    Bool = 11,

    [EnumMember]
    Array = 8192,

    String = Bstr,

    Binary = Bstr,

    DateTime = Date
  }
}
