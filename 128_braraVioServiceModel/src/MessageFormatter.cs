/*
 * Turns MessageBodyBase payloads into WCF messages and back, as binary or JSON bodies.
 * CreateMessage writes the body in the given or process-wide current format and stores that mode's
 * name under the property key; CreateFromMessage reads the property to pick a decoder and falls
 * back to CurrentFormat when it is absent. Sender and receiver need matching CurrentFormat values
 * only for messages that lack the property.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using System.ServiceModel.Channels;
using Newtonsoft.Json;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.ServiceModel.ComponentModel;

namespace braraVio.ServiceModel
{
    [SuppressMessage("Microsoft.Naming", "CA1724:TypeNamesShouldNotMatchNamespaces", Justification = "MessageFormatter name type matching namespace is deliberate choice.")]
    public class MessageFormatter
    {
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(MessageFormatter));

        /// <summary>
        /// Public and not readonly, so changing it at runtime changes the key that both
        /// CreateMessage and CreateFromMessage use.
        /// </summary>
        public static string Property = "braraVioFormat";

        /// <summary>
        /// Shared by every caller in the process; it only decides outgoing messages with no
        /// explicit mode and incoming ones without the property.
        /// </summary>
        private static FormatterMode _currentFormat = FormatterMode.JSON;

        public static string CurrentFormatString
        {
            get
            {
                return CurrentFormat.ToString();
            }
        }

        public static FormatterMode CurrentFormat
        {
            get
            {
                return _currentFormat;
            }

            set
            {
                _currentFormat = value;
            }
        }

        public static T CreateFromMessage<T>(Message responseMessage, bool closeMessage = false) where T : class
        {
            try
            {
                // Enum.Parse takes the property's string, so "Binary" gives FormatterMode.Binary;
                // an unknown name throws ArgumentException, which is logged and rethrown below.
                var messageMode = (responseMessage.Properties.ContainsKey(Property)) ? (FormatterMode)Enum.Parse(typeof(FormatterMode), responseMessage.Properties[Property].ToString()) : CurrentFormat;

                switch (messageMode)
                {
                    case FormatterMode.Binary:
                        // True when T derives from MessageBodyBase<T>, as in class Order :
                        // MessageBodyBase<Order>; such types use the shared CreateFrom helpers,
                        // and others are decoded inline with the same binder.
                        if (typeof(MessageBodyBase<T>).IsAssignableFrom(typeof(T)))
                        {
                            return MessageBodyBase<T>.CreateFrom(responseMessage.GetBody<byte[]>());
                        }
                        else
                        {
                            var data = responseMessage.GetBody<byte[]>();
                            var binaryFormatter = new BinaryFormatter { Binder = braraVio.Common.ServiceModel.MessageTypeBinder.Instance };
                            using (var stream = new MemoryStream(data))
                            {
                                // Unlike the cast in MessageBodyBase.CreateFrom, as returns null
                                // rather than throwing when the payload is another type.
                                return binaryFormatter.Deserialize(stream) as T;
                            }
                        }

                    case FormatterMode.JSON:
                        if (typeof(MessageBodyBase<T>).IsAssignableFrom(typeof(T)))
                        {
                            return MessageBodyBase<T>.CreateFrom(responseMessage.GetBody<string>());
                        }
                        else
                        {
                            return JsonConvert.DeserializeObject<T>(responseMessage.GetBody<string>(), new JsonSerializerSettings
                            {
                                TypeNameHandling = TypeNameHandling.All,
                                SerializationBinder = braraVio.Common.ServiceModel.MessageTypeBinder.Instance
                            });
                        }

                    default:
                        throw new InvalidOperationException(string.Format("Unknown format: {0}", messageMode));
                }
            }
            catch (Exception ex)
            {
                _logger.Error(ex, string.Format("FAILED de-serializing type '{0}'!", typeof(T).FullName));

                throw;
            }
            finally
            {
                // Runs after success and after failure alike, so when closeMessage is set the
                // message is closed even if decoding throws.
                if (closeMessage)
                {
                    responseMessage.Close();
                }
            }
        }

        public static Message CreateMessage<T>(MessageVersion version, string action, MessageBodyBase<T> content) where T : class
        {
            return CreateMessage<T>(version, action, content, CurrentFormat);
        }

        public static Message CreateMessage<T>(MessageVersion version, string action, MessageBodyBase<T> content, FormatterMode mode) where T : class
        {
            var message = (mode == FormatterMode.JSON) ? Message.CreateMessage(version, action, content.ToJson()) : Message.CreateMessage(version, action, content.ToBinaryArray());
            // The stored value is the enum name, the form that Enum.Parse expects in
            // CreateFromMessage.
            message.Properties.Add(Property, mode.ToString());
            return message;
        }
    }
}
