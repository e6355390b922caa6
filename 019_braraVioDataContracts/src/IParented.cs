/*
 * Lets an object expose its parent, itself typed IParented, so parents can chain.
 */
namespace braraVio.Data.Contracts
{
    public interface IParented
    {
        IParented Parent
        {
            get;
        }
    }
}
