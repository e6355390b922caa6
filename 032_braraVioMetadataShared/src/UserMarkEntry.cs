/*
 * Declares a class with no members beyond a parameterless constructor.
 */
namespace braraVio.Metadata.Shared
{
    public class UserMarkEntry
    {
        #region Constructors

        public UserMarkEntry()
        {
        }

        #endregion
    }
}
