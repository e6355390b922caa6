/*
 * Describes a module by id, display name and default layout.
 */
namespace braraVio.ePost.Contracts
{
    public sealed class ModuleInfo
    {
        public string Id { get; set; }
        public string FriendlyName { get; set; }

        public LayoutArrangement DefaultArrangement { get; set; }
    }
}
