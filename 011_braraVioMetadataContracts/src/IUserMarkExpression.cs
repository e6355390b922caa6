using System;
using braraVio.Common.Contracts;

namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// An ordered expression that marks records of a table.
    /// </summary>
    public interface IUserMarkExpression : IExpression, IOrderedElement
    {
        ITableDetails MarkingTable { get; set; }

        Guid TableObjectId { get; set; }
    }
}
