using System.Collections.Generic;
using braraVio.Common.Contracts.Json;

namespace braraVio.Metadata.Public.Model
{
    public interface IOrgVerbs : ICollection<IOrgVerb>
    {
         IOrgDocument Parent { get; }
    }
    /// <summary>
    /// Provides an object which can be used to perform an action (verb) of an braraVio database object.
    /// May be contained in <see cref="IOrgVerbs"/>.
    /// </summary>
    public interface IOrgVerb 
    {
        /// <summary>
        /// Gets the display name.
        /// </summary>
        /// <value>
        /// The display name.
        /// </value>
        string DisplayName { get; }
        /// <summary>
        /// Gets the verb id.
        /// </summary>
        /// <value>
        /// The verb id.
        /// </value>
        OrgDbStdVerbsEnum Id { get; }
        int ItemIndex { get; }
        /// <summary>
        /// Gets the parent.
        /// </summary>
        /// <value>
        /// The parent.
        /// </value>
        IOrgVerbs Parent { get; }
        /// <summary>
        /// Performs the current action on the underlying <see cref="IOrgDocument" /> object.
        /// </summary>
        /// <param name="options">The <see cref="OrgDbDoVerbEnum" /> activation option.</param>
        /// <param name="hwnd">The handle of the hosting control.</param>
        void Do(OrgDbDoVerbEnum options = OrgDbDoVerbEnum.ORGDB_DOVERB_NORMAL, int hwnd = 0);
    }
}
