using System;

namespace braraVio.Core.Parser.Contracts
{
    /// <summary>A function that the parser knows.</summary>
    public interface ICoreFunction
    {
        string Name { get; }

        Guid ObjectId { get; }
    }
}
