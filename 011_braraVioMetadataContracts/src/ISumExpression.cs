using System;

namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// A sum expression evaluated over the records of a table.
    /// </summary>
    public interface ISumExpression : IExpression
    {
        string ConditionExpression { get; set; }

        string GroupByExpression { get; set; }

        SumExpressionOption Options { get; set; }

        ITableDetails Table { get; set; }

        Guid? TableObjectId { get; set; }
    }
}
