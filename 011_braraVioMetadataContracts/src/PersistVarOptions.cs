namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// What a persisted variable holds.
    /// </summary>
    public enum PersistVarOptions
    {
        Variable = 0,
        VariableValue = 1,
        QueryResult = 2
    }
}
