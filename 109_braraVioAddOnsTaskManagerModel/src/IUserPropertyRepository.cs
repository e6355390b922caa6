namespace braraVio.AddOns.TaskManager.Model
{
    /// <summary>
    /// Handles access to user properties stored in the database
    /// </summary>
    public interface IUserPropertyRepository
    {
        /// <summary>
        /// Gets the user property holding only for the current user
        /// </summary>
        /// <param name="name">The name of the property to get</param>
        /// <returns>The property</returns>
        object GetPrivateUserProperty(string name);

        /// <summary>
        /// Sets the user property that holds only for the current user
        /// </summary>
        /// <param name="name">The name of the property to set</param>
        /// <param name="value">The value of the property</param>
        void SetPrivateUserProperty(string name, object value);
    }
}
