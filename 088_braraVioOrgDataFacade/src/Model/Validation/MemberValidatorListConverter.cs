/*
 * Lets Json.NET read a list of member validators into an interface-typed collection. The JSON
 * array is deserialized as concrete OrgDataMemberValidator items, which are then copied one by one
 * into a new Collection<IOrgDataMemberValidator>; writing simply hands the value back to the
 * serializer.
 */
using System;
using System.Collections.ObjectModel;
using braraVio.Common.Extensions;
using braraVio.OrgDataFacade.Public.Model.Validation;
using Newtonsoft.Json;

namespace braraVio.OrgDataFacade.Model.Validation
{
    public class MemberValidatorListConverter : JsonConverter
    {
        public override bool CanConvert(Type objectType) => true;

        public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
        {
            var validators = serializer.Deserialize<Collection<OrgDataMemberValidator>>(reader);
            var vlist = new Collection<IOrgDataMemberValidator>();
            validators.ForEach(vlist.Add);
            return vlist;
        }

        public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
        {
            serializer.Serialize(writer, value);
        }
    }
}
