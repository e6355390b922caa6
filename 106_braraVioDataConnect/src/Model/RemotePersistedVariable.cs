/*
 * Serializable transfer form of a persisted variable, holding its name, OID, value type flags and
 * value, plus an optional string-array view of that value. The two CreateFrom methods rebuild an
 * instance from binary or JSON data. Both restrict the types they create through
 * VariableTypeBinder, which accepts a named type only if IsAllowedType passes. After loading, a
 * value flagged as both Binary and Array is also exposed as a string array in ValueAsArray.
 */
using System;
using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using log4net;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using braraVio.Common.Diagnostics;
using braraVio.OrgDataFacade.Public.Model;

namespace braraVio.DataConnect.Model
{
   [Serializable]
   public class RemotePersistedVariable : Common.ServiceModel.MessageBodyBase<RemotePersistedVariable>,
                                          IOrgDataPersistedVariable
   {
      private static readonly ILog _logger = LoggerExtensions.Logger(typeof(RemotePersistedVariable));

      public bool CanWrite { get; set; }

      public string Comment { get; set; }

      /// <summary>
      /// Gets/Sets the index value of this <see cref="RemotePersistedVariable"/>.
      /// </summary>
      /// <value>
      /// A <see cref="int"/> value
      /// </value>
      public int ItemIndex { get; set; }

      public string Name { get; set; }

      public string Oid { get; set; }

      public OrgDataValueTypes Type { get; set; }

      public bool UsedInIndex { get; set; }

      public object Value
      {
         get; set;
      }

      public Array ValueAsArray
      {
         get; set;
      }

      public void Drop()
      {
         throw new NotImplementedException();
      }

      public void Select(object varValue)
      {
         throw new NotImplementedException();
      }

      public void SelectIndex(int index)
      {
         throw new NotImplementedException();
      }

      /// <summary>
      /// Refactored de-serialization from binary array
      /// </summary>
      /// <param name="binaryData">
      /// A <see cref="Byte"/> array holding binary serialized data
      /// </param>
      /// <returns>
      /// A <see cref="RemotePersistedVariable"/> instance or NULL
      /// </returns>
      /// <exception cref="Exception">
      /// On processing errors
      /// </exception>
      /// <remarks>
      /// <para>
      ///    - WILL NOT modify the value of the de-serialized RemotePersistedVariable
      /// </para>
      /// </remarks>
      public static RemotePersistedVariable CreateFrom(byte[] binaryData)
      {
         try
         {
            // The binder is consulted for the types named in the stream, so a type outside the
            // allowed set stops deserialization with a SerializationException.
            var bf = new BinaryFormatter { Binder = new VariableTypeBinder() };
            using (var ms = new MemoryStream(binaryData))
            {
               // A root object of another type yields null rather than an exception.
               var obj = bf.Deserialize(ms) as RemotePersistedVariable;

               if (obj == null)
                  return null;

               // if this is an array then convert the loaded strings to a string array
               if (((obj.Type & OrgDataValueTypes.Binary) == OrgDataValueTypes.Binary) &&
                   ((obj.Type & OrgDataValueTypes.Array) == OrgDataValueTypes.Array))
               {
                  // Value must be a string here, or the cast throws. For example, "{a,b,c}" is
                  // trimmed to "a,b,c" and split into a, b and c. Inner spaces are kept, so "[a,
                  // b]" gives "a" and " b".
                  var s = ((string) obj.Value)
                     .Trim(new []{'[', ']', '{', '}', ' '})
                     .Split(new[] {','});
                  // Copies the pieces into a fresh string array that becomes ValueAsArray; Value
                  // keeps the original string.
                  var ar = new string[s.Length];
                  Array.Copy(s, ar, s.Length);

                  obj.ValueAsArray = ar;
               }

               return obj;
            }
         }
         catch (Exception ex)
         {
            _logger.Error(ex, "FAILED de-serializing from binary array!");
            throw;
         }
      }

      public static RemotePersistedVariable CreateFrom(string jsonString)
      {
         try
         {
            // TypeNameHandling.All makes Json.NET honour $type entries so that subclasses are
            // restored, while the binder limits which named types may be created.
            var remoteVariable = JsonConvert.DeserializeObject<RemotePersistedVariable>(jsonString,
                                                                                        new JsonSerializerSettings()
                                                                                        {
                                                                                           // be prepared to handle subclasses ;-)
                                                                                           //    e.g. ValueCountVariable
                                                                                           TypeNameHandling =
                                                                                              TypeNameHandling
                                                                                                 .All,
                                                                                           Binder = new VariableTypeBinder()
                                                                                        });

            // if this is an array then convert the loaded strings to a string array
            if (((remoteVariable.Type & OrgDataValueTypes.Binary) == OrgDataValueTypes.Binary) &&
                ((remoteVariable.Type & OrgDataValueTypes.Array) == OrgDataValueTypes.Array))
            {
               // ValueAsArray is filled only when Value arrived as a JArray; otherwise it stays
               // unset.
               var token = remoteVariable.Value as JArray;

               if (token != null)
               {
                  // Each array token is converted to its string value; for example, [1,"x"]
                  // becomes "1" and "x".
                  var jstrings = (from jToken in token select jToken.Value<string>()).ToList();
                  remoteVariable.ValueAsArray = jstrings.ToArray();
               }
            }
            return remoteVariable;

         }
         catch (Exception ex)
         {
            _logger.Error(ex, "FAILED de-serializing from JSON string!");
            throw;
         }
      }

      private static bool IsAllowedType(Type type)
      {
         // Array types are unwrapped to their innermost element type first, so int[][] is judged
         // as int.
         while (type.IsArray)
            type = type.GetElementType();
         // Allows primitives, enums, string, decimal, DateTime, Guid, TimeSpan, object,
         // RemotePersistedVariable and its subclasses, and generic types from
         // System.Collections.Generic whose type arguments all pass in turn. For example,
         // List<string> passes and List<Uri> fails.
         return type.IsPrimitive || type.IsEnum || type == typeof(string) || type == typeof(decimal) ||
                type == typeof(DateTime) || type == typeof(Guid) || type == typeof(TimeSpan) || type == typeof(object) ||
                typeof(RemotePersistedVariable).IsAssignableFrom(type) ||
                (type.IsGenericType && type.Namespace == "System.Collections.Generic" && type.GetGenericArguments().All(IsAllowedType));
      }

      private sealed class VariableTypeBinder : SerializationBinder
      {
         public override Type BindToType(string assemblyName, string typeName)
         {
            // Builds "typeName, assemblyName" when an assembly is given and uses the bare type
            // name otherwise. GetType is told not to throw, so an unresolvable name returns null.
            var type = System.Type.GetType(string.IsNullOrEmpty(assemblyName) ? typeName : typeName + ", " + assemblyName, false);
            // An unresolvable type and a disallowed type both end in the same
            // SerializationException.
            if (type == null || !IsAllowedType(type))
               throw new SerializationException("Type not permitted: " + typeName);
            return type;
         }
      }
   }
}
