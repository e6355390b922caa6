namespace braraVio.Outlook.Synchronisation.Common.Exceptions
{
    using System;

    /// <summary>
    /// Each method always throws; the return type is void, so callers still need their own return
    /// or throw after calling.
    /// </summary>
    public static class Errors
    {
        public static void ThrowTableNotFound(string tableName)
        {
            throw new InvalidOperationException($"Table '{tableName}' was not found.");
        }

        public static void ThrowNoImportConfiguration(string dataType)
        {
            throw new InvalidOperationException($"Import configuration missing for type '{dataType}'.");
        }

        public static void ThrowNoInsertPermission(string tableName)
        {
            throw new InvalidOperationException($"Current user has no permission to insert into table '{tableName}'.");
        }
    }
}
