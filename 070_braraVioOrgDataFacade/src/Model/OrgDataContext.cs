/*
 * Entity Framework context that exposes countries, documents and metadata as sets. It also runs
 * two raw SQL lookups that convert between a record's oid and its 1-based position when the table
 * is ordered by a given index expression. Each public lookup delegates to an internal one. Both
 * layers log a failure and rethrow it, so one error can be logged twice. Explicit interface
 * members hand the context's Database, ChangeTracker and Configuration to IOrgDataContext callers.
 */
using System;
using System.Linq;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;

namespace braraVio.OrgDataFacade.Model
{
	public class OrgDataContext : System.Data.Entity.DbContext, IOrgDataContext
	{
		#region Fields

		private static readonly log4net.ILog _logger =
			LoggerExtensions.Logger(typeof(OrgDataContext));

		#endregion

		#region Public Properties

		public System.Data.Entity.DbSet<OrgDataCountry> Countries { get; set; }

		public System.Data.Entity.DbSet<OrgDataDocument> Documents { get; set; }

		public System.Data.Entity.DbSet<OrgDataMetadata> Metadata { get; set; }

		/// <summary>
		/// Returns the oid string of the record at the given position, or null when no row has that
		/// position.
		/// </summary>
		public string GetOidInIndexByPosition(string tablename, string indexname, int position)
		{
			try
			{
				return GetOidInIndexByPositionInternal(tablename, indexname, position);
			}
			catch (Exception e)
			{
				_logger.Error(e, "Could not call stored procedure 'sp_getOidByRecordNumber'!");
				throw;
			}
		}

		public int GetPositionInIndexByOid(string tablename, string indexname, Guid oid)
		{
			try
			{
				return GetPositionInIndexByOidInternal(tablename, indexname, oid);
			}
			catch (System.Data.SqlClient.SqlException e)
			{
				// On SQL error number 2812 the same query runs once more. A failure in that second
				// attempt is not caught by this method and propagates without this method's log
				// entry.
				if (e.Number == 2812)
				{
					return GetPositionInIndexByOidInternal(tablename, indexname, oid);
				}

				_logger.Error(e, "Could not call stored procedure 'sp_getRecordNumberByOid'!");
				throw;
			}
			catch (Exception e)
			{
				_logger.Error(e, "Could not call stored procedure 'sp_getRecordNumberByOid'!");
				throw;
			}
		}

		#endregion

		/// <summary>
		/// The string goes straight to DbContext, which accepts either a connection string or a
		/// configuration entry name.
		/// </summary>
		public OrgDataContext(string connectionString) : base(connectionString)
		{
		}

		/// <summary>
		///     Will throw
		/// </summary>
		private string GetOidInIndexByPositionInternal(string tablename, string indexname, int position)
		{
			try
			{
				// tablename and indexname are placed into the SQL text as they are. indexname
				// becomes the ORDER BY of ROW_NUMBER, which starts at 1. For example, position 3
				// yields the third row in that order, while position 0 or a position past the row
				// count matches nothing. When the order expression has ties, SQL does not fix
				// which tied row gets which number.
				string sql =
					$@"select cast(t2.__Org_RecordOID as varchar(36)) as oid from {tablename} as t1 inner join (select __Org_RecordOID, ROW_NUMBER() over (order by {indexname}) as position from {tablename}) as t2 on t2.__Org_RecordOID = t1.__Org_RecordOID where position = {position}";
				// The oid is cast to varchar(36) in SQL, so it comes back as a plain string.
				// FirstOrDefault gives null when no row matches.
				return Database.SqlQuery<string>(sql).FirstOrDefault();
			}
			catch (Exception e)
			{
				_logger.Error(e, "Could not retrieve logical position of record by internal call!");
				throw;
			}
		}

		private int GetPositionInIndexByOidInternal(string tablename, string indexname, Guid oid)
		{
			try
			{
				// This join uses __Org_RecordNo, while the oid filter applies to the outer table.
				string sql =
					$"select t2.position from {tablename} as t1 " +
					$"inner join (select __Org_RecordNo, ROW_NUMBER() over (order by {indexname}) as position from {tablename}) as t2 on " +
					$"t2.__Org_RecordNo = t1.__Org_RecordNo where __Org_RecordOID = '{oid.ToStringWithoutBraces()}'";
				// ROW_NUMBER yields bigint, hence the long. SingleOrDefault returns 0 when the oid
				// is absent and throws if more than one row matches.
				long rescalar = Database.SqlQuery<long>(sql).SingleOrDefault();
				// Convert.ToInt32 throws OverflowException for positions above int.MaxValue.
				return Convert.ToInt32(rescalar);
			}
			catch (Exception e)
			{
				_logger.Error(e, "Could not retrieve logical position of record by internal call!");
				throw;
			}
		}

		#region Explicit Implementation

		System.Data.Entity.Database IOrgDataContext.Database => Database;

		System.Data.Entity.Infrastructure.DbChangeTracker IOrgDataContext.ChangeTracker => ChangeTracker;

		System.Data.Entity.Infrastructure.DbContextConfiguration IOrgDataContext.Configuration => Configuration;

		#endregion
	}
}
