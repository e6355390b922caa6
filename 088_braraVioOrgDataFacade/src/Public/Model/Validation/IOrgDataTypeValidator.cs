/*
 * Describes validation for a whole type: its name, culture, per-member validators and an overall
 * IsValid flag. GetRequiredValidators<T> takes field names for a type with an Oid and returns
 * another type validator; ToBinaryArray and ToJson serialize it.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Runtime.Serialization;
using System.ServiceModel;
using braraVio.OrgDataFacade.Public.Model;
using Newtonsoft.Json;

namespace braraVio.OrgDataFacade.Public.Model.Validation
{
  [ServiceKnownType(typeof(CultureInfo))]
  public interface IOrgDataTypeValidator {
    [DataMember]
    CultureInfo Culture { get; }

    IOrgDataTypeValidator GetRequiredValidators<T>(IEnumerable<string> fieldnames) 
      where T : IOrgDataIdentification;

    [DataMember]
    bool IsValid { get; }

    [DataMember]
    ICollection<IOrgDataMemberValidator> MemberValidators { get; }

    [DataMember]
    string Typename { get; }

    byte[] ToBinaryArray();

    string ToJson();
  }
}
