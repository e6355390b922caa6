/*
 * Provides helpers that always throw InvalidOperationException with a message naming the table or
 * data type, so callers share the same wording. None of them returns normally.
 */
using System;

namespace braraVio.ePost;

public static class Errors
{
    public static void ThrowTableNotFound(string tableName)
    {
        var msg = $"Table '{tableName}' was not found.";
        throw new InvalidOperationException(msg);
    }

    public static void ThrowNoImportConfiguration(string dataType)
    {
        var msg = $"Import configuration missing for type '{dataType}'.";
        throw new InvalidOperationException(msg);
    }
    public static void ThrowNoInsertPermission(string tableName)
    {
        var msg = $"Current user has no permission to insert into table '{tableName}'.";
        throw new InvalidOperationException(msg);
    }
}
