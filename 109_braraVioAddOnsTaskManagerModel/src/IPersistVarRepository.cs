using System.Collections.Generic;

namespace braraVio.AddOns.TaskManager.Model
{
    /// <summary>
    /// Handles access to different organisational key-value
    /// pairs the addon needs to store, which don't belong
    /// to a specific alarm or task
    /// </summary>
    public interface IPersistVarRepository
    {
        /// <summary>
        /// Each named variable holds a list of strings rather than a single value.
        /// </summary>
        IList<string> GetPersistVar(string name);
        /// <summary>
        /// Stores the whole list under the name.
        /// </summary>
        void SetPersistVar(string name, IList<string> values);
        IList<Category> GetCategories();
        /// <summary>
        /// Reads categories from the named variable instead of the default one.
        /// </summary>
        IList<Category> GetCategories(string persistVarName);
    }
}
