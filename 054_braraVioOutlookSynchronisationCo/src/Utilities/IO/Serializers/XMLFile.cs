using System;
using System.IO;
using System.Xml.Serialization;
using braraVio.Outlook.Synchronisation.Common.Exceptions;

namespace braraVio.Outlook.Synchronisation.Common.Utilities.IO.Serializers;

/// <summary>
///     Provides methods for serializing and deserializing an XML file.
/// </summary>
public class XMLFile
{
    /// <summary>
    ///     Serializes an object to an XML file.
    /// </summary>
    /// <typeparam name="T">The type of the object to be serialized.</typeparam>
    /// <param name="obj">The object to be serialized.</param>
    /// <param name="path">The path of the XML file.</param>
    public static void Serialize<T>(T obj, string path) where T : class
    {
        FileStream fStream = null;

        try
        {
            var serializer = new XmlSerializer(typeof(T));
            // An existing file is truncated and reused. Otherwise the file is created fresh.
            fStream = File.Exists(path)
                ? new FileStream(path, FileMode.Truncate)
                : new FileStream(path, FileMode.CreateNew);
            serializer.Serialize(fStream, obj);
        }
        finally
        {
            // Closing in finally releases the handle even when serialization throws, but a failure
            // can leave a truncated or partial file.
            if (fStream != null) fStream.Close();
        }
    }

    /// <summary>
    ///     Deserializes an XML file to an object.
    /// </summary>
    /// <typeparam name="T">The type of the object to be deserialized.</typeparam>
    /// <param name="path">The path of the XML file.</param>
    /// <returns>The deserialized object.</returns>
    public static T Deserialize<T>(string path) where T : class
    {
        // A missing file throws FileNotFoundException. Any read or parse failure after this point
        // becomes CorruptTemplateException.
        if (!File.Exists(path)) throw new FileNotFoundException("Folgende Datei ist nicht vorhanden: " + path);

        try
        {
            var text = File.ReadAllText(path);
            var serializer = new XmlSerializer(typeof(T));
            using (TextReader reader = new StringReader(text))
            {
                return (T)serializer.Deserialize(reader);
            }
        }
        catch (Exception ex)
        {
            throw new CorruptTemplateException(path, ex);
        }
    }
}
