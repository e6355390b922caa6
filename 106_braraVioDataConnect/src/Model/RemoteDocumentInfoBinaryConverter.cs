/*
 * Json.NET converter that writes a byte array as a base64 string and reads it back. CanConvert
 * accepts any type, so it is meant only for a member it is attached to, such as
 * RemoteDocumentResponse.DocData.
 */
using System;
using Newtonsoft.Json;

namespace braraVio.DataConnect.Model
{
   /// <summary>
   ///    See =&gt; https://github.com/JamesNK/Newtonsoft.Json/issues/1414
   /// </summary>
   public class RemoteDocumentInfoBinaryConverter : JsonConverter
   {
      public override bool CanConvert(Type objectType)
      {
         return true;
      }

      public override object ReadJson(JsonReader reader,
                                      Type objectType,
                                      object existingValue,
                                      JsonSerializer serializer)
      {
         // A JSON null gives null; any other token must be a base64 string, or the cast or the
         // decoding throws.
         var value = reader.Value;

         return value == null
                   ? null
                   : Convert.FromBase64String((string) value);
      }

      public override void WriteJson(JsonWriter writer,
                                     object value,
                                     JsonSerializer serializer)
      {
         var docAsBase64 = Convert.ToBase64String((byte[]) value);
         serializer.Serialize(writer, docAsBase64);
      }
   }
}
