namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// A relation seen from its detail table.
    /// </summary>
    public interface IDetailRelationDescriptor : IRelationDescriptor
    {
    }
}
