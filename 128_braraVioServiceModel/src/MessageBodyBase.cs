/*
 * Gives a serializable payload class a round trip to and from BinaryFormatter bytes and Json.NET
 * text. The static CreateFrom overloads rebuild a T from bytes or a string, and the instance
 * ToBinaryArray and ToJson methods produce those forms from the current object. Every conversion
 * logs its failure through log4net and then rethrows the exception.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using braraVio.Common.Diagnostics;
using Newtonsoft.Json;
using log4net;
using System.Runtime.Serialization.Formatters.Binary;

namespace braraVio.ServiceModel
{
    [Serializable]
    [SuppressMessage("Microsoft.Design", "CA1063:ImplementIDisposableCorrectly", Justification = "No un-mananged resource expecting to be cleaned up.")]
    public class MessageBodyBase<T> where T : class
    {
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(MessageBodyBase<T>));

        /// <summary>
        /// The cast to T throws InvalidCastException when the bytes hold another type; that is
        /// logged and rethrown like any deserialization error.
        /// </summary>
        public static T CreateFrom(byte[] binaryData)
        {
            try
            {
                var binaryFormatter = new BinaryFormatter { Binder = braraVio.Common.ServiceModel.MessageTypeBinder.Instance };
                using (var stream = new MemoryStream(binaryData))
                {
                    return (T)binaryFormatter.Deserialize(stream);
                }
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED de-serializing from binary array!");

                // A bare throw keeps the original stack trace for the caller.
                throw;
            }
        }

        public static T CreateFrom(string jsonString)
        {
            try
            {
                // TypeNameHandling.All reads the type names that ToJson writes, and the binder is
                // consulted when those names are resolved to types.
                return JsonConvert.DeserializeObject<T>(jsonString, new JsonSerializerSettings
                {
                    TypeNameHandling = TypeNameHandling.All,
                    SerializationBinder = braraVio.Common.ServiceModel.MessageTypeBinder.Instance
                });
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED de-serializing from JSON string!");

                throw;
            }
        }

        [SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate", Justification = "Does not seem to be very appropriate.")]
        public virtual byte[] ToBinaryArray()
        {
            try
            {
                var binaryFormatter = new BinaryFormatter();
                using (var stream = new MemoryStream())
                {
                    // Serializes this, so the runtime type and every field it holds must be
                    // serializable, not only this base class.
                    binaryFormatter.Serialize(stream, this);
                    return stream.ToArray();
                }
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED serializing to binary array!");

                throw;
            }
        }

        public virtual string ToJson()
        {
            try
            {
                return JsonConvert.SerializeObject(this, new JsonSerializerSettings
                {
                    TypeNameHandling = TypeNameHandling.All
                });
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED serializing to JSON string!");

                throw;
            }
        }
    }
}
