/// <summary>
/// A constant class containing default <see cref="System.DateTime"/> values.
/// </summary>
namespace braraVio.Outlook.Synchronisation.Shared.Constants.Syncing
{
    /// <summary>
    /// DateTime default values in <see cref="System.DateTime"/> notation.
    /// </summary>
    public class Boundaries
    {
        /// <summary>
        /// BraraVio <see cref="System.DateTime"/> boundary.
        /// </summary>
        public static readonly System.DateTime DefaultOrgDateTime = new System.DateTime(1899, 12, 30);
        
        /// <summary>
        /// Outlook <see cref="System.DateTime"/> boundary.
        /// </summary>
        public static readonly System.DateTime DefaultOlDateTime = new System.DateTime(4501, 1, 1);
        
        /// <summary>
        /// Unix <see cref="System.DateTime"/> boundary.
        /// </summary>
        public static readonly System.DateTime UnixEpoch = new System.DateTime(1970, 1, 1);
    }
}
