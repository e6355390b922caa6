/*
 * Declares a string-keyed option store with indexer, add, get, set and remove operations.
 */
namespace braraVio.Data.Contracts
{
    public interface ILoginOptions
    {
        string this[string name] { get; set; }
        void Add(string name, string value);
        string GetOption(string name);
        string Remove(string name);
        void SetOption(string name, string value);
    }
}
