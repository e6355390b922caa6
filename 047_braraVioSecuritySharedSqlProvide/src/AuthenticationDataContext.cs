/*
 * Entity Framework Core context for SQL Server authentication records. It maps AuthenticationInfo
 * onto the org.Authentications table through backing fields and exposes the same set as a
 * read-only query. It also reads a hash directly through a scalar database function. The
 * connection string given to a constructor is read only when the context is first configured, so
 * it must be set before first use.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Threading.Tasks;
using log4net;
using Microsoft.EntityFrameworkCore;
using Microsoft.Data.SqlClient;
using braraVio.Common.Diagnostics;
using braraVio.Security.Contracts;
using braraVio.Security.Data;

namespace braraVio.Security.Shared.SqlProvider
{
    public class AuthenticationDataContext : DbContext, IAuthenticationContext
    {
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(AuthenticationDataContext));

        public string ConnectionString { get; set; }
        public Guid CurrentUserObjectId { get; set; }
        public DbSet<AuthenticationInfo> Authentications { get; set; }
        /// <summary>
        /// Returns the tracked DbSet typed as the interface, so callers get query access without
        /// the DbSet's add and remove members.
        /// </summary>
        public IQueryable<IAuthenticationInfo> AuthenticationsReadonly { get { return Authentications; } }

        public async Task<string> GetAuthenticationHashAsync(Guid trusteeObjectId)
        {
            // Remembers whether this method has to open the connection, so it closes only what it
            // opened and a caller's already open connection stays open afterward.
            bool closeOnExit = Database.GetDbConnection().State != ConnectionState.Open;

            try
            {
                using (DbCommand command = Database.GetDbConnection().CreateCommand())
                {
                    command.CommandType = System.Data.CommandType.Text;
                    command.CommandText = "SELECT [org].[fnGetAuthenticationHash](@referenceObjectId)";
                    // The id is sent as a parameter rather than spliced into the SQL text.
                    command.Parameters.Add(new SqlParameter("@referenceObjectId", trusteeObjectId));

                    if (closeOnExit) await Database.OpenConnectionAsync();
                    object result = await command.ExecuteScalarAsync();

                    // A null or DBNull result becomes null here rather than throwing.
                    return result as string;
                }
            }
            catch (System.Exception ex)
            {
                // The error is logged and then rethrown with its original stack; the finally block
                // still closes a connection this method opened.
                _logger.Error(ex);
                throw;
            }
            finally
            {
                if (closeOnExit) await Database.CloseConnectionAsync();
            }
        }

        public AuthenticationDataContext(string connectionString)
        {
            ConnectionString = connectionString;
        }

        public AuthenticationDataContext(string connectionString, Guid userObjectId)
        {
            ConnectionString = connectionString;
            CurrentUserObjectId = userObjectId;
        }

        protected override void OnConfiguring(DbContextOptionsBuilder optionsBuilder)
        {
            // Uses whatever ConnectionString holds at the moment the context first configures
            // itself.
            optionsBuilder.UseSqlServer(ConnectionString);
        }
        protected override void OnModelCreating(ModelBuilder modelBuilder)
        {
            base.OnModelCreating(modelBuilder);

            modelBuilder.Entity<AuthenticationInfo>().ToTable("Authentications", "org");
            modelBuilder.Entity<AuthenticationInfo>().HasKey(k => k.ObjectId);

            modelBuilder.Entity<AuthenticationInfo>().Property(p => p.ObjectId).HasField("_objectId");

            // The database produces UniqueId on both insert and update, so EF reads the value back
            // instead of writing it.
            modelBuilder.Entity<AuthenticationInfo>().Property(p => p.UniqueId).HasField("_uniqueId").ValueGeneratedOnAddOrUpdate();

            modelBuilder.Entity<AuthenticationInfo>().Property(p => p.CreatedByObjectId).HasField("_createdByObjectId").HasColumnName("CreatedBy");
            // Values are written unchanged, and on read they are rebuilt from the same ticks with
            // Kind set to Utc.
            modelBuilder.Entity<AuthenticationInfo>().Property(p => p.CreatedOn).HasField("_createdOn").HasField("_createdOn").HasConversion(v => v, v => new DateTime(v.Ticks, DateTimeKind.Utc));

            modelBuilder.Entity<AuthenticationInfo>().Property(p => p.ModifiedByObjectId).HasField("_modifiedByObjectId").HasColumnName("ModifiedBy");
            // On read, a null ModifiedOn becomes DateTime.MinValue marked Utc.
            modelBuilder.Entity<AuthenticationInfo>().Property(p => p.ModifiedOn).HasField("_modifiedOn").HasField("_modifiedOn").HasConversion(v => v, v => DateTime.SpecifyKind(v ?? DateTime.MinValue, DateTimeKind.Utc));

            modelBuilder.Entity<AuthenticationInfo>().Property(p => p.HashValue).HasField("_hashValue");

            // These members are kept out of the table mapping, so EF creates no columns for them.
            modelBuilder.Entity<AuthenticationInfo>().Ignore(p => p.IsEntryTracked);
            modelBuilder.Entity<AuthenticationInfo>().Ignore(p => p.IsModified);
            modelBuilder.Entity<AuthenticationInfo>().Ignore(p => p.Creator);
            modelBuilder.Entity<AuthenticationInfo>().Ignore(p => p.CreatorInstance);
            modelBuilder.Entity<AuthenticationInfo>().Ignore(p => p.Modifier);
            modelBuilder.Entity<AuthenticationInfo>().Ignore(p => p.ModifierInstance);
        }
    }
}
