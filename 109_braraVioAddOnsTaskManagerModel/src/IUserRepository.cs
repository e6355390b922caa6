using System.Collections.Generic;

namespace braraVio.AddOns.TaskManager.Model
{
    /// <summary>
    /// Represents a repository with user data
    /// </summary>
    public interface IUserRepository
    {
        /// <summary>
        /// Gets all users in the database
        /// </summary>
        /// <returns>List of users</returns>
        IList<User> GetUsers();
        /// <summary>
        /// Gets all active users in the database
        /// </summary>
        /// <returns>List of users</returns>
        IList<User> GetActiveUsers();
        /// <summary>
        /// Gets all inactive users in the database
        /// </summary>
        /// <returns>List of users</returns>
        IList<User> GetInactiveUsers();
        /// <summary>
        /// Gets a user by name
        /// </summary>
        /// <param name="name">User name</param>
        /// <returns>A user</returns>              
        User GetUserByName(string name);
        /// <summary>
        /// Gets the currently logged in user
        /// </summary>
        /// <returns>The currently logged in user</returns>
        User GetCurrentUser();
        /// <summary>
        /// Gets all groups
        /// </summary>
        /// <returns>List of groups</returns>
        IList<Group> GetGroups();
        /// <summary>
        /// Gets the Group by name
        /// </summary>
        /// <param name="name">Group name</param>
        /// <returns>The group with that name</returns>
        Group GetGroupByName(string name);
    }
}
