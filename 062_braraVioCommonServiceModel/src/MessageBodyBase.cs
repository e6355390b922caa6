/*
 * Turns an instance into a byte array with BinaryFormatter or into a JSON string with Json.NET,
 * and rebuilds a T from either form through the static CreateFrom overloads. Both readers attach
 * MessageTypeBinder.Instance to resolve the type names found in the payload. Each method logs a
 * failure with a resource message and then rethrows the original exception, so callers still
 * receive it with its stack trace.
 */
using log4net;
using Newtonsoft.Json;
using braraVio.Common.Diagnostics;
using braraVio.Common.ServiceModel.Properties;
using System;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;

namespace braraVio.Common.ServiceModel
{
    /// <summary>Base class to support multiple message formatters.</summary>
    /// <typeparam name="T">Any type.</typeparam>
    [Serializable]
    public class MessageBodyBase<T>
        where T : class
    {
        private static readonly ILog _logger =
            LoggerExtensions.Logger(typeof(MessageBodyBase<T>));

        // --- CONSTRUCTORS ---

        /// <summary>Initializes a new instance of the <see cref="MessageBodyBase{T}"/> class.</summary>
        public MessageBodyBase()
        {
        }

        /// <summary>Creates from binary data.</summary>
        /// <param name="binaryData">The binary data.</param>
        /// <returns></returns>
        public static T CreateFrom(byte[] binaryData)
        {
            try
            {
                using var ms = new MemoryStream(binaryData);

                // The deserialized graph is cast to T, so a payload whose root is another type
                // throws InvalidCastException, which is logged and rethrown.
                return (T)new BinaryFormatter { Binder = MessageTypeBinder.Instance }.Deserialize(ms);
            }
            catch (Exception err)
            {
                _logger.Error(err, Resources.Error_FailedDeserializeFromBinary);
                throw;
            }
        }

        /// <summary>Creates from a Json string.</summary>
        /// <param name="jsonString">The json string.</param>
        /// <returns></returns>
        public static T CreateFrom(string jsonString)
        {
            try
            {
                // With TypeNameHandling.Auto, $type names embedded in the JSON are honoured and
                // are resolved through the binder.
                return JsonConvert.DeserializeObject<T>(jsonString,
                    new JsonSerializerSettings()
                    {
                        TypeNameHandling = TypeNameHandling.Auto,
                        SerializationBinder = MessageTypeBinder.Instance
                    });
            }
            catch (Exception err)
            {
                _logger.Error(err, Resources.Error_FailedDeserializingFromJson);
                throw;
            }
        }

        /// <summary>Encodes this instance into a byte array.</summary>
        /// <returns></returns>
        public virtual byte[] ToBinaryArray()
        {
            try
            {
                using var ms  = new MemoryStream();
                var binFormat = new BinaryFormatter();

                // Serializes the runtime object, so a derived type must also be marked
                // Serializable, or Serialize throws; that exception is logged and rethrown.
                binFormat.Serialize(ms, this);

                return ms.ToArray();
            }
            catch (Exception err)
            {
                _logger.Error(err, Resources.Error_FailedSerializingToBinary);
                throw;
            }
        }

        /// <summary>Encodes this instance into a Json string.</summary>
        /// <returns></returns>
        public virtual string ToJson()
        {
            try
            {
                // TypeNameHandling.Auto writes $type only where a member's runtime type differs
                // from its declared type, and CreateFrom(string) needs these names to restore such
                // members.
                return JsonConvert.SerializeObject(this, new JsonSerializerSettings()
                    {
                        TypeNameHandling = TypeNameHandling.Auto
                    });
            }
            catch (Exception err)
            {
                _logger.Error(err, Resources.Error_FailedSerializingToJson);
                throw;
            }
        }
    }
}
