/*
 * Serializable results of remote data operations, carrying a success flag, the result object, its
 * type name and a list of errors that can cross binary and JSON transfer. The generic subclass
 * exposes Result as T by casting and presets Typename from T. Its CreateFrom methods rebuild an
 * instance from bytes or JSON and log and rethrow any failure. The copying constructor turns any
 * IDataOperationResult into this transferable form and wraps each error in a RemoteOperationError.
 * RemoteOperationResultErrorsConverter lets the interface-typed error list round-trip through JSON
 * as concrete RemoteOperationError objects.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.Serialization.Formatters.Binary;
using log4net;
using Newtonsoft.Json;
using braraVio.Common.Diagnostics;
using braraVio.OrgDataFacade.Public.ComponentModel;

namespace braraVio.DataConnect.Model
{
   [Serializable]
   public class RemoteOperationResult<T> : RemoteOperationResult where T : class
   {
      private static readonly ILog _logger = LoggerExtensions.Logger(typeof(RemoteOperationResult<T>));

      /// <summary>
      /// The getter throws InvalidCastException if the stored Result is not a T; a null Result
      /// reads as null.
      /// </summary>
      public new T Result
      {
         get { return (T) base.Result; }
         set { base.Result = value; }
      }

      public static RemoteOperationResult<T> CreateFrom(byte[] binaryArray)
      {
         try
         {
            // Deserialization goes through the non-generic message body type, so the object
            // produced must actually be a RemoteOperationResult<T>, or this cast throws and the
            // error is logged.
            return (RemoteOperationResult<T>) Common.ServiceModel.MessageBodyBase<RemoteOperationResult>.CreateFrom(binaryArray);
         }
         catch (Exception ex)
         {
            _logger.Error(ex, "FAILED de-serializing from binary array!");
            throw;
         }
      }

      public static RemoteOperationResult<T> CreateFrom(string jsonString)
      {
         try
         {
            return JsonConvert.DeserializeObject<RemoteOperationResult<T>>(jsonString);
         }
         catch (Exception ex)
         {
            _logger.Error(ex, "FAILED de-serializing from JSON string!");
            throw;
         }
      }

      public RemoteOperationResult()
      {
         Typename = typeof(T).AssemblyQualifiedName;
      }
   }

   [Serializable]
   public class RemoteOperationResult : Common.ServiceModel.MessageBodyBase<RemoteOperationResult>,
                                        IDataOperationResult
   {
      [JsonConverter(typeof(RemoteOperationResultErrorsConverter))]
      public IList<IDataOperationError> Errors
      {
         // The getter never returns null: a missing or null list is replaced by a new empty one on
         // the first read.
         get { return _errors ?? (_errors = new List<IDataOperationError>()); }
         set { _errors = value; }
      }

      public object Result { get; set; }

      public bool Success { get; set; }

      public string Typename { get; set; }

      public RemoteOperationResult()
      {
      }

      public RemoteOperationResult(IDataOperationResult result)
      {
         foreach (var error in result.Errors)
            Errors.Add(new RemoteOperationError(error));

         Result = result.Result;
         Success = result.Success;

         // Typename records the runtime type of Result; for example, a List<string> result gives
         // that type's assembly-qualified name. A null Result leaves Typename null.
         if (Result != null)
            Typename = Result.GetType().AssemblyQualifiedName;
      }

      private IList<IDataOperationError> _errors;
   }

   [Serializable]
   public class RemoteOperationError : IDataOperationError
   {
      public int ComError { get; set; }

      public string ExceptionTypename { get; set; }

      public string Fieldname { get; set; }

      public string Message { get; set; }

      public string MessageKey { get; set; }

      public string Tablename { get; set; }

      public RemoteOperationError()
      {
      }

      public RemoteOperationError(IDataOperationError error)
      {
         ComError = error.ComError;
         ExceptionTypename = error.ExceptionTypename;
         Fieldname = error.Fieldname;
         Message = error.Message;
         MessageKey = error.MessageKey;
         Tablename = error.Tablename;
      }
   }

   public class RemoteOperationResultErrorsConverter : JsonConverter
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
         // Json.NET cannot fill an interface-typed list directly, so the array is read as concrete
         // RemoteOperationError items and copied into an IDataOperationError list. A JSON null
         // gives an empty list.
         var opErrors = serializer.Deserialize<List<RemoteOperationError>>(reader);

         var errors = new List<IDataOperationError>();
         if (opErrors != null)
            errors.AddRange(opErrors);

         return errors;
      }

      public override void WriteJson(JsonWriter writer,
                                     object value,
                                     JsonSerializer serializer)
      {
         var ilist = value as IList<IDataOperationError>;
         if (ilist == null)
         {
            serializer.Serialize(writer, value);
            return;
         }

         // Only RemoteOperationError entries are written; any other IDataOperationError
         // implementations in the list are left out of the JSON.
         var optErrors = ilist.OfType<RemoteOperationError>().ToList();
         serializer.Serialize(writer, optErrors);
      }
   }
}
