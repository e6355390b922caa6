using log4net;
using Newtonsoft.Json;
using braraVio.Common.Diagnostics;
using braraVio.Common.ServiceModel.ComponentModel;
using System;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using System.ServiceModel.Channels;

namespace braraVio.Common.ServiceModel
{
    /// <summary>Formatter generic class to support multiple format modes.</summary>
    /// <remarks>
    /// This formatter is currently using Json by default.
    /// The format mode is stored as a message property so the
    /// receiving side can read it back; without the property
    /// the current format is assumed.
    /// </remarks>
    public class MessageFormatter
    {
        private static readonly ILog _logger =
            LoggerExtensions.Logger(typeof(MessageFormatter));
        public static string Property = "braraVioFormat";

        public static FormatterMode CurrentFormat { get; set; } = FormatterMode.JSON;
        public static string CurrentFormatString => CurrentFormat.ToString();

        /// <summary>Creates from message.</summary>
        /// <param name="responseMessage">The response message.</param>
        /// <param name="closeMessage">if set to <c>true</c> [close message].</param>
        /// <returns></returns>
        public static T CreateFromMessage<T>(Message responseMessage,
            bool closeMessage = false)
            where T : class
        {
            try
            {
                var formatMode = !responseMessage.Properties.ContainsKey(Property) ? 
                    CurrentFormat :
                    (FormatterMode)Enum.Parse(typeof(FormatterMode),
                        responseMessage.Properties[Property].ToString());

                switch (formatMode)
                {
                case FormatterMode.Binary:
                    if (typeof(MessageBodyBase<T>).IsAssignableFrom(typeof(T)))
                    {
                        var message = responseMessage.GetBody<byte[]>();

                        return MessageBodyBase<T>.CreateFrom(message);
                    }
                    else
                    {
                        var message = responseMessage.GetBody<byte[]>();
                        var formatter = new BinaryFormatter { Binder = MessageTypeBinder.Instance };

                        using var inStream = new MemoryStream(message);

                        return formatter.Deserialize(inStream) as T;
                    }

                case FormatterMode.JSON:
                    if (typeof(MessageBodyBase<T>).IsAssignableFrom(typeof(T)))
                    {
                        var message = responseMessage.GetBody<string>();

                        return MessageBodyBase<T>.CreateFrom(message);
                    }
                    else
                    {
                        var message = responseMessage.GetBody<string>();

                        return JsonConvert.DeserializeObject<T>(message,
                            new JsonSerializerSettings()
                            {
                                TypeNameHandling = TypeNameHandling.Auto,
                                SerializationBinder = MessageTypeBinder.Instance
                            });
                    }
                    
                default:
                    throw new InvalidOperationException(
                        $"Unknown format: {formatMode}"
                    );
                }
            }
            catch (Exception err)
            {
                _logger.Error(err, 
                    $"FAILED de-serializing type '{typeof(T).FullName}'!");
                throw;
            }
            finally
            {
                if (closeMessage)
                {
                    responseMessage.Close();
                }
            }
        }

        /// <summary>Creates the message from MessageBodyBase type class using the current format.</summary>
        /// <typeparam name="T">Any type.</typeparam>
        /// <param name="version">The version.</param>
        /// <param name="action">The action.</param>
        /// <param name="content">The message content.</param>
        /// <returns></returns>
        public static Message CreateMessage<T>(MessageVersion version, 
            string action, MessageBodyBase<T> content)
           where T : class
        {
            return CreateMessage<T>(version, action, content, CurrentFormat);
        }

        /// <summary>Creates the message from MessageBodyBase type class using the given format.</summary>
        /// <typeparam name="T">Any type.</typeparam>
        /// <param name="version">The version.</param>
        /// <param name="action">The action.</param>
        /// <param name="content">The message content.</param>
        /// <param name="mode">The formatter mode.</param>
        /// <returns></returns>
        public static Message CreateMessage<T>(MessageVersion version, string action, 
            MessageBodyBase<T> content, FormatterMode mode)
            where T : class
        {
            var result = mode == FormatterMode.JSON ?
                Message.CreateMessage(version, action, content.ToJson()) :
                Message.CreateMessage(version, action, content.ToBinaryArray());

            result.Properties.Add(Property, mode.ToString());

            return result;
        }
    }
}
