/*
 * Groups the validators for one field, pairing Fieldname with a MappedFieldname and a culture, and
 * can serialize itself to bytes or JSON.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Runtime.Serialization;
using System.ServiceModel;
using braraVio.OrgDataFacade.Public.Model;
using Newtonsoft.Json;

namespace braraVio.OrgDataFacade.Public.Model.Validation
{
  public interface IOrgDataMemberValidator {
    [DataMember]
    CultureInfo Culture { get; set; }

    [DataMember]
    string Fieldname { get; set; }

    [DataMember]
    string MappedFieldname { get; set; }

    [DataMember]
    ICollection<IOrgDataValidator> Validators { get; set; }
    byte[] ToBinaryArray();

    string ToJson();
  }
}
