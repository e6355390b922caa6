using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Linq;
using System.Runtime.Serialization;

namespace braraVio.Web.Data
{
    /// <summary>
    ///     Class OrgDataDeviceCaps.
    ///     Implements the <see cref="ComponentModel.IOrgDataDeviceCaps" />
    /// </summary>
    /// <seealso cref="ComponentModel.IOrgDataDeviceCaps" />
    [Serializable]
    [Table ("DeviceCaps")]
    public class OrgDataDeviceCaps : ComponentModel.IOrgDataDeviceCaps, IEquatable<ComponentModel.IOrgDataDeviceCaps>
    {
        #region Public

        /// <summary>
        ///     Gets or sets the Dialer Class.
        /// </summary>
        /// <value>The Dialer Class.</value>
        public string DialerClass { get; set; }

        /// <summary>
        ///     Gets or sets the Dialer Format.
        /// </summary>
        /// <value>The Dialer Format.</value>
        public string DialerFormat { get; set; }

        /// <summary>
        ///     Gets or sets a value indicating whether this instance is audio.
        /// </summary>
        /// <value><c>true</c> if this instance is audio; otherwise, <c>false</c>.</value>
        public bool IsAudio { get; set; }

        /// <summary>
        ///     Gets or sets a value indicating whether this instance is canvas.
        /// </summary>
        /// <value><c>true</c> if this instance is canvas; otherwise, <c>false</c>.</value>
        public bool IsCanvas { get; set; }

        /// <summary>
        ///     Gets or sets a value indicating whether this instance is drag and drop.
        /// </summary>
        /// <value><c>true</c> if this instance is drag and drop; otherwise, <c>false</c>.</value>
        public bool IsDragAndDrop { get; set; }

        /// <summary>
        ///     Gets or sets a value indicating whether this instance is Flexbox.
        /// </summary>
        /// <value><c>true</c> if this instance is Flexbox; otherwise, <c>false</c>.</value>
        public bool IsFlexbox { get; set; }

        /// <summary>
        ///     Gets or sets a value indicating whether this instance is Fontface.
        /// </summary>
        /// <value><c>true</c> if this instance is Fontface; otherwise, <c>false</c>.</value>
        public bool IsFontface { get; set; }

        /// <summary>
        ///     Gets or sets a value indicating whether this instance is geo location.
        /// </summary>
        /// <value><c>true</c> if this instance is geo location; otherwise, <c>false</c>.</value>
        public bool IsGeoLocation { get; set; }

        /// <summary>
        ///     Gets or sets a value indicating whether this instance is Mailer.
        /// </summary>
        /// <value><c>true</c> if this instance is Mailer; otherwise, <c>false</c>.</value>
        public bool IsMailer { get; set; }

        /// <summary>
        ///     Gets or sets a value indicating whether this instance is phone.
        /// </summary>
        /// <value><c>true</c> if this instance is phone; otherwise, <c>false</c>.</value>
        public bool IsPhone { get; set; }

        /// <summary>
        ///     Gets or sets a value indicating whether this instance is tablet.
        /// </summary>
        /// <value><c>true</c> if this instance is tablet; otherwise, <c>false</c>.</value>
        public bool IsTablet { get; set; }

        /// <summary>
        ///     Gets or sets a value indicating whether this instance is touch.
        /// </summary>
        /// <value><c>true</c> if this instance is touch; otherwise, <c>false</c>.</value>
        [DataMember]
        public bool IsTouch { get; set; }

        /// <summary>
        ///     Gets or sets a value indicating whether this instance is video.
        /// </summary>
        /// <value><c>true</c> if this instance is video; otherwise, <c>false</c>.</value>
        public bool IsVideo { get; set; }


        /// <summary>
        ///     Gets or sets the UUID.
        /// </summary>
        /// <value>The UUID.</value>
        [Key]
        [Index]
        public Guid UniqueId { get; set; }

        /// <summary>
        ///     Gets or sets the user agent.
        /// </summary>
        /// <value>The user agent.</value>
        public string UserAgent { get; set; }

        /// <summary>
        ///     Gets or sets the user agent hash.
        /// </summary>
        /// <value>The user agent hash.</value>
        [Index]
        public int UserAgentHash { get; set; }

        /// <summary>
        ///     Determines whether the specified <see cref="ComponentModel.IOrgDataDeviceCaps" /> is equal to this instance.
        /// </summary>
        /// <param name="other">
        ///     The <see cref="ComponentModel.IOrgDataDeviceCaps" /> to compare with this
        ///     instance.
        /// </param>
        /// <returns><c>true</c> if the specified object is equal to this instance; otherwise, <c>false</c>.</returns>
        public bool Equals(ComponentModel.IOrgDataDeviceCaps other)
        {
            // Equality rests only on the UserAgent hash: two records with the same user agent are
            // equal whatever their flags, and different strings that collide are also equal. Two
            // records with no user agent are equal because both hash to 0.
            return other != null && GetHashCode() == other.GetHashCode();
        }

        /// <summary>
        ///     Set the poperties from a JSON string
        /// </summary>
        /// <param name="json">The JSON.</param>
        public void FromJsonString(string json)
        {
            // Only the outer braces are stripped; this is a flat key-value scan, not a JSON
            // parser, so nested objects, arrays or commas and colons inside values will split
            // wrongly.
            json = json.Trim(new[] { '{', '}' });

            // Each "key:value" pair becomes an entry with the key unquoted and lower-cased; a
            // segment with no colon is dropped. For {"Audio":true,"tel":false} the keys are
            // "audio" and "tel". A duplicate key makes ToDictionary throw, and a null json throws
            // before this.
            var values = json.Split(',').Where(p => p.Contains(":")).Select(s => s.Split(':')).ToDictionary(
                pair => pair[0].Trim(new[] { '"' }).ToLowerInvariant(),
                pair => (object) pair[1]);

            // A missing key leaves the flag false. Values are not trimmed or unquoted, so " true"
            // or "\"true\"" makes Convert.ToBoolean throw FormatException.
            IsAudio = values.ContainsKey ("audio") && Convert.ToBoolean (values["audio"]);
            IsCanvas = values.ContainsKey ("canvas") && Convert.ToBoolean (values["canvas"]);
            IsDragAndDrop = values.ContainsKey ("draganddrop") && Convert.ToBoolean (values["draganddrop"]);
            IsFlexbox = values.ContainsKey ("flexbox") && Convert.ToBoolean (values["flexbox"]);
            IsGeoLocation = values.ContainsKey ("geolocation") && Convert.ToBoolean (values["geolocation"]);
            // The incoming key names differ from the property names here and on the next line:
            // "email" sets IsMailer and "tel" sets IsPhone.
            IsMailer = values.ContainsKey ("email") && Convert.ToBoolean (values["email"]);
            IsPhone = values.ContainsKey ("tel") && Convert.ToBoolean (values["tel"]);
            IsTouch = values.ContainsKey ("touch") && Convert.ToBoolean (values["touch"]);
            // IsFontface, IsTablet, UserAgent and UserAgentHash are never set from the JSON; they
            // keep whatever value they had before.
            IsVideo = values.ContainsKey ("video") && Convert.ToBoolean (values["video"]);
        }

        /// <summary>
        ///     Returns a hash code for this instance.
        /// </summary>
        /// <returns>A hash code for this instance, suitable for use in hashing algorithms and data structures like a hash table.</returns>
        public override int GetHashCode()
        {
            // The hash depends on UserAgent, so changing it after the object is put in a hashed
            // collection loses the entry; string hashes are also not guaranteed stable across
            // processes, which matters if this value is stored.
            return GetHashCode (UserAgent);
        }

        /// <summary>
        ///     Gets a hash code associated with the specified string.
        /// </summary>
        /// <param name="name">string to hash</param>
        /// <returns>hash code</returns>
        public static int GetHashCode (string name)
        {
            // Null maps to 0 so a record without a user agent can still be hashed and compared.
            return name == null ? 0 : name.GetHashCode ();
        }

        #endregion

        #region Constructors

        /// <summary>
        ///     Initializes a new instance of the <see cref="OrgDataDeviceCaps" /> class.
        /// </summary>
        public OrgDataDeviceCaps() {}

        /// <summary>
        ///     Initializes a new instance of the <see cref="OrgDataDeviceCaps" /> class.
        /// </summary>
        /// <param name="capsAsJsonString">The caps as json string.</param>
        public OrgDataDeviceCaps (string capsAsJsonString)
        {
            // Parsing errors from FromJsonString propagate out of the constructor, so no object is
            // created from bad input.
            FromJsonString (capsAsJsonString);
        }
        #endregion
    }
}
