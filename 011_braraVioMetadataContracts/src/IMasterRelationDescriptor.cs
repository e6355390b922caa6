namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// A relation seen from its master table.
    /// </summary>
    public interface IMasterRelationDescriptor : IRelationDescriptor
    {
    }
}
