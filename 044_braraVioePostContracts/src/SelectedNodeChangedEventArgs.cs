using System;

namespace braraVio.ePost.Contracts
{
    /// <summary>
    /// Event data naming the node that became selected; the node may be reassigned.
    /// </summary>
    public sealed class SelectedNodeChangedEventArgs : EventArgs
    {
        public SelectedNodeChangedEventArgs(NodeContext node)
        {
            Node = node;
        }

        public NodeContext Node { get; set; }
    }
}
