using System;
using System.Runtime.Serialization;

namespace braraVio.Data.Public.Diagnostics
{
    /// <summary>
    ///     Ausnahme im Falle einer nicht unterstützten Typänderung
    /// </summary>
    public class TypeChangeNotSupportedException : NotSupportedException
    {
        /// <summary>
        ///     Initialisiert eine neue Instanz der <see cref="TypeChangeNotSupportedException" />-Klasse.
        /// </summary>
        public TypeChangeNotSupportedException()
        {
        }

        /// <summary>
        ///     Initialisiert eine neue Instanz der <see cref="TypeChangeNotSupportedException" />-Klasse mit der angegebenen
        ///     Fehlermeldung.
        /// </summary>
        /// <param name="message">Die Meldung, die den Fehler beschreibt.</param>
        public TypeChangeNotSupportedException(string message) : base(message)
        {
        }

        /// <summary>
        /// Derives from NotSupportedException, not OrgDataException, so handlers that catch
        /// OrgDataException do not catch it.
        /// </summary>
        public TypeChangeNotSupportedException(string message, Exception innerException) : base(message, innerException)
        {
        }

        /// <summary>
        /// Adds no fields of its own, so only the base NotSupportedException data is restored.
        /// </summary>
        public TypeChangeNotSupportedException(SerializationInfo info, StreamingContext context) : base(
            info,
            context)
        {
        }
    }
}
