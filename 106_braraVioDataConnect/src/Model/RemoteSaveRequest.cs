/*
 * Serializable save request carrying an arbitrary value together with its type name and its result
 * and error codes. Because the value is declared as object, reading JSON leaves a complex value as
 * a JObject. The generic RemoteSaveRequest<T>.CreateFrom therefore reads the base request,
 * converts such a JObject into the type named by Typename and exposes it as T.
 */
using System;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using braraVio.Web.Public;

namespace braraVio.DataConnect.Model
{
   [Serializable]
   public class RemoteSaveRequest<T> : RemoteSaveRequest where T : class
   {
      public new T Value
      {
         get { return (T) base.Value; }
         set { base.Value = value; }
      }

      public static RemoteSaveRequest<T> CreateFrom(string jsonString)
      {
         // The base CreateFrom parses the JSON; the result is then handed to the converting copy
         // constructor.
         return new RemoteSaveRequest<T>(Common.ServiceModel.MessageBodyBase<RemoteSaveRequest>.CreateFrom(jsonString));
      }

      public RemoteSaveRequest()
      {
         Typename = typeof(RemoteSaveRequest).AssemblyQualifiedName;
      }

      public RemoteSaveRequest(object value)
      {
         // value must be non-null, because its runtime type supplies Typename.
         Typename = value.GetType().AssemblyQualifiedName;
         base.Value = value;
      }

      protected RemoteSaveRequest(RemoteSaveRequest request)
      {
         ComError = request.ComError;
         ErrorCode = request.ErrorCode;
         Result = request.Result;
         Typename = request.Typename;
         var jObj = request.Value as JObject;
         // Only a JObject is converted, using the type resolved from Typename; primitives and
         // other tokens are kept as read.
         base.Value = jObj != null
                         ? ((JObject) request.Value).ToObject(Type.GetType(Typename))
                         : request.Value;
      }
   }

   [Serializable]
   public class RemoteSaveRequest : Common.ServiceModel.MessageBodyBase<RemoteSaveRequest>
   {
      public int ComError { get; set; }

      public ServiceConnectErrorCode ErrorCode { get; set; }

      public ServiceConnectResult Result { get; set; }

      public string Typename { get; set; }

      [JsonConverter(typeof(RemoteSaveRequestValueConverter))]
      public object Value { get; set; }

      public RemoteSaveRequest()
      {
         Typename = typeof(RemoteSaveRequest).AssemblyQualifiedName;
      }

      /// <summary>
      /// For example, passing a string sets Typename to the assembly-qualified name of
      /// System.String.
      /// </summary>
      public RemoteSaveRequest(object value)
      {
         Typename = value.GetType().AssemblyQualifiedName;
         Value = value;
      }
   }

   public class RemoteSaveRequestValueConverter : JsonConverter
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
         // No target type is given, so Json.NET returns a JObject, a JArray or a primitive value
         // rather than the original class.
         return serializer.Deserialize(reader);
      }

      public override void WriteJson(JsonWriter writer,
                                     object value,
                                     JsonSerializer serializer)
      {
         serializer.Serialize(writer, value);
      }
   }
}
