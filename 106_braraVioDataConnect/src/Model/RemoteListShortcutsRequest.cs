using System;
using braraVio.Common.ServiceModel;

namespace braraVio.DataConnect.Model
{
    [Serializable]
    public class RemoteListShortcutsRequest : MessageBodyBase<RemoteListShortcutsRequest>
    {
        /// <summary>
        /// Gets/Sets the name of the shortcut column.
        /// </summary>
        public string ShortcutColumn { get; set; }

        /// <summary>
        /// Gets/Sets the .NET typename information about the content managing entity
        /// type.
        /// </summary>
        /// <see cref="RemoteIndexRequest.Typename"/>
        public string Typename { get; set; }

        public RemoteListShortcutsRequest()
        {
            ShortcutColumn = string.Empty;
        }
    }
}
