/*
 * Exposes one read-only SelectionStep through a property named Source.
 */
namespace braraVio.ePost.Filing.Contexts
{
    public interface ISelectionSource
    {
        SelectionStep Source { get; }
    }
}
