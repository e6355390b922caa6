/*
 * Contract for an open legacy database: its connection strings, current user and id, title,
 * expression parser and the underlying server Database object, plus property lookup by name and
 * closing.
 */
using System;
using braraVio.Data.Contracts.Entity;
using braraVio.Interop.DbServer;

namespace braraVio.Core.Interop.Contracts
{
    /// <summary>
    /// An open legacy database (.odb).
    /// </summary>
    public interface ILegacyDatabase : IDisposable
    {
        string ConnectionString { get; set; }

        string ConnectionStringNoProvider { get; }

        IUser CurrentUser { get; }

        Guid CurrentUserObjectId { get; }

        Database LegacyDatabaseInstance { get; }

        Parser.Contracts.IParser Parser { get; }

        string Title { get; set; }

        void Close();

        IDataProperty GetProperty(string name);
    }
}
