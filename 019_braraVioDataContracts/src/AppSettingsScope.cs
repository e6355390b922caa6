/*
 * Defines where a setting lives; CurrentUser is an alias equal to User.
 */
namespace braraVio.Data.Contracts
{
    public enum AppSettingsScope
    {
        User,
        Application,
        CurrentUser = User
    }
}
