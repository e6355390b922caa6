/*
 * Tests the SqlProvider extensions: the CreateParameter overloads that build parameters from a
 * command, the SqlDbType overload's refusal of non-SqlClient commands, and ToSql, which renders a
 * LINQ query on SharedDataContext as SQL text without running it.
 */
using System;
using System.Data;
using System.Data.Odbc;
using System.Linq;
using braraVio.Data.SqlProvider;
using braraVio.Data.SqlProvider.Extensions;
using Microsoft.Data.SqlClient;
using Xunit;

namespace braraVio.Data.SqlProvider.Tests;

public class SqlProviderTests
{
    private class Context : SharedDataContext
    {
        public Context() : base("Data Source=nowhere;Initial Catalog=none") { }
    }

    [Fact]
    public void CreateParameter_BuildsTheCommandsOwnParameters()
    {
        using var command = new SqlCommand();

        var byValue = command.CreateParameter("@id", 42);
        // The output overload takes a DbType and a direction but no value, since the value comes
        // back from the command.
        var output = command.CreateParameter("@uniqueId", DbType.Int32, ParameterDirection.Output);
        var inOut = command.CreateParameter("@uniqueId", 7, ParameterDirection.InputOutput);
        // The cast is needed to read SqlDbType; a Structured parameter carries a DataTable as its
        // value.
        var structured = (SqlParameter)command.CreateParameter("@rows", new DataTable(), SqlDbType.Structured);

        Assert.Equal(("@id", (object)42), (byValue.ParameterName, byValue.Value));
        Assert.Equal((DbType.Int32, ParameterDirection.Output), (output.DbType, output.Direction));
        Assert.Equal((ParameterDirection.InputOutput, (object)7), (inOut.Direction, inOut.Value));
        Assert.Equal(SqlDbType.Structured, structured.SqlDbType);
    }

    [Fact]
    public void CreateParameter_WithSqlDbType_RefusesOtherProviders()
    {
        using var command = new OdbcCommand();

        // An OdbcCommand cannot carry a SqlDbType, so this overload throws
        // InvalidOperationException.
        Assert.Throws<InvalidOperationException>(() => command.CreateParameter("@id", 1, SqlDbType.Int));
    }

    [Fact]
    public void ToSql_RendersTheQueryWithoutRunningIt()
    {
        using var context = new Context();

        var sql = context.Properties.Where(p => p.Name == "Security.Settings.InstanceId").ToSql();

        Assert.Contains("FROM [org].[Properties]", sql);
        // The entity maps to [org].[Properties], and the compared string is inlined as an N''
        // Unicode literal rather than sent as a parameter.
        Assert.Contains("[Name] = N'Security.Settings.InstanceId'", sql);
    }
}
