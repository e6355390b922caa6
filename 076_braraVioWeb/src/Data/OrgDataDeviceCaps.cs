/*
 * An entity stored in the DeviceCaps table that records which browser features a user agent
 * supports. Some flags can be filled from a flat JSON-like string. Equality and the hash depend
 * only on the UserAgent string.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Linq;
using System.Runtime.Serialization;
using Newtonsoft.Json;
using braraVio.Web.ComponentModel;

namespace braraVio.Web.Data {
    [Table("DeviceCaps")]
    [Serializable()]
    public class OrgDataDeviceCaps : IOrgDataDeviceCaps, IEquatable<IOrgDataDeviceCaps> {
        #region	Properties
        public string DialerClass { get; set; }

        public string DialerFormat { get; set; }
        
        public bool IsAudio { get; set; }

        public bool IsCanvas { get; set; }

        public bool IsDragAndDrop { get; set; }

        public bool IsFlexbox { get; set; }

        public bool IsFontface { get; set; }

        public bool IsGeoLocation { get; set; }

        public bool IsMailer { get; set; }

        public bool IsPhone { get; set; }

        public bool IsTablet { get; set; }

        [DataMember]
        public bool IsTouch { get; set; }
        
        public bool IsVideo { get; set; }

        [Key]
        [Index]
        public Guid UniqueId { get; set; }

        public string UserAgent { get; set; }

        /// <summary>
        /// Indexed so rows can be found by a number; the static GetHashCode(string) yields the same
        /// value as the instance hash for a given agent.
        /// </summary>
        [Index]
        public int UserAgentHash { get; set; }
        #endregion

        #region Constructors
        public OrgDataDeviceCaps() {
        }

        public OrgDataDeviceCaps(string capsAsJsonString) {
            FromJsonString(capsAsJsonString);
        }
        #endregion

        #region Operations
        /// <summary>
        /// Two caps objects count as equal when the hash codes of their UserAgent strings match. A
        /// null UserAgent on either side throws.
        /// </summary>
        public bool Equals(IOrgDataDeviceCaps other) {
            return GetHashCode() == other.GetHashCode();
        }

        /// <summary>
        /// The parser strips the outer braces, splits on commas, and keeps only the parts that
        /// contain a colon. For example, {"audio":true,"Tel":false} gives the keys audio and tel
        /// with the values "true" and "false". Keys are lower-cased, so matching ignores case. A
        /// repeated key makes ToDictionary throw ArgumentException. A value other than a bare true
        /// or false, including a quoted one, makes Convert.ToBoolean throw FormatException.
        /// </summary>
        public void FromJsonString(string json) {
            json = json.Trim(new[] {'{', '}'});

            var props = json.Split(',')
                            .Where(p => p.Contains(":"))
                            .Select(s => s.Split(':'))
                            .ToDictionary(pair => pair[0].Trim('"').ToLowerInvariant(),
                                          pair => (object)pair[1]);

            // A missing key sets the flag to false. IsTablet, IsFontface, DialerClass and
            // DialerFormat are not touched here and keep their earlier values.
            IsAudio = props.ContainsKey("audio") && Convert.ToBoolean(props["audio"]);

            IsCanvas = props.ContainsKey("canvas") && Convert.ToBoolean(props["canvas"]);

            IsDragAndDrop = props.ContainsKey("draganddrop") && Convert.ToBoolean(props["draganddrop"]);

            IsFlexbox = props.ContainsKey("flexbox") && Convert.ToBoolean(props["flexbox"]);

            IsGeoLocation = props.ContainsKey("geolocation") && Convert.ToBoolean(props["geolocation"]);

            IsMailer = props.ContainsKey("email") && Convert.ToBoolean(props["email"]);

            IsPhone = props.ContainsKey("tel") && Convert.ToBoolean(props["tel"]);
            
            IsTouch = props.ContainsKey("touch") && Convert.ToBoolean(props["touch"]);

            IsVideo = props.ContainsKey("video") && Convert.ToBoolean(props["video"]);
        }

        public override int GetHashCode() {
            return GetHashCode(UserAgent);
        }

        public static int GetHashCode(string name) {
            return name.GetHashCode();
        }
        #endregion
    }
}
