/*
 * Reads a JSON array of validators as concrete OrgDataValidator objects and copies them into a
 * Collection<IOrgDataValidator>, so the interface-typed Validators property can be filled without
 * type names in the JSON; writing hands the value back to the serializer unchanged.
 */
using System.Collections.ObjectModel;

namespace braraVio.OrgDataFacade.Model.Validation
{
    using System;
    using Common.Extensions;
    using Newtonsoft.Json;
    using Public.Model.Validation;

    public class ValidatorListConverter : JsonConverter
    {
        public override bool CanConvert(Type objectType) => true;

        public override object ReadJson(JsonReader reader, Type objectType, object existingValue,
            JsonSerializer serializer)
        {
            var validators = serializer.Deserialize<Collection<OrgDataValidator>>(reader);
            var vlist = new Collection<IOrgDataValidator>();
            validators.ForEach(vlist.Add);
            return vlist;
        }

        public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
        {
            serializer.Serialize(writer, value);
        }
    }
}
