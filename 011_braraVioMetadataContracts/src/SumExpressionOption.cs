namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// Options of an <see cref="ISumExpression"/>.
    /// </summary>
    public enum SumExpressionOption
    {
        None = 0
    }
}
