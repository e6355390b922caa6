/*
 * Persists and removes user marks with ADO.NET commands issued over the Entity Framework context's
 * own connection. Each interface overload casts to the concrete UserMark and forwards to the
 * matching concrete overload. The concrete methods share one pattern. When they find the
 * connection closed, they open it, start a transaction, commit after the work and close it again.
 * A connection already open is used as found, together with any transaction the context has
 * running. Saving calls a stored procedure, reads back the unique id and then saves title
 * translations and properties through the same context before committing.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Threading.Tasks;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Storage;
using braraVio.Common;
using braraVio.Common.Contracts;
using braraVio.Common.Diagnostics;
using braraVio.Data.Shared;
using braraVio.Data.SqlProvider.Extensions;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Shared;
using TB.ComponentModel;

namespace braraVio.Metadata.SqlProvider.Behaviors
{
	public static class UserMarkBehaviors
	{
		#region Public Methods and Operators

		/// <summary>
		///     This instance behaviour removes the current <see cref="IUserMark" />-instance from the given <paramref name="context" />.
		/// </summary>
		/// <param name="userMark">Current instance.</param>
		/// <param name="context">The <see cref="SharedDataContext" /> to delete the instance from.</param>
		/// <exception cref="ArgumentException">Thrown if given <paramref name="userMark" /> is not of type <see cref="UserMark" />.</exception>
		public static async Task DropAsync(this IUserMark userMark,
			MetadataDataContext context)
		{
			// The cast result is typed as UserMark, so this call goes to the concrete overload
			// below rather than back into this one.
			await Guard.ArgumentIsOfType<UserMark>(userMark)
				.DropAsync(context);
		}

		public static async Task DropAsync(this UserMark userMark,
			MetadataDataContext context)
		{
			// True only when this call finds the connection closed, which makes this call the
			// owner of the connection and of the transaction it starts; only then does it commit,
			// roll back and close. A caller that opened the connection keeps control of both.
			var closeOnExit =
				context.Database.GetDbConnection()
					.State != ConnectionState.Open;
			try
			{
				using (var command = context.Database.GetDbConnection()
					.CreateCommand())
				{
					command.CommandType = CommandType.Text;
					command.CommandText = "DELETE FROM [org].[UserMarks] WHERE [ObjectId] = @objectId";
					command.Parameters.Add(command.CreateParameter("@objectId",
                        userMark.ObjectId));
					if (closeOnExit)
					{
						await context.Database.GetDbConnection()
							.OpenAsync();
						await context.Database.BeginTransactionAsync();
					}

					// Enlists the command in whatever transaction the context holds; on a
					// caller-opened connection with no transaction this is null and the delete
					// runs on its own.
					command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
					await command.ExecuteNonQueryAsync();
					if ((context.Database.CurrentTransaction != null) && closeOnExit)
					{
						await context.Database.CurrentTransaction.CommitAsync();
					}
				}
			}
			catch (Exception exception)
			{
				// A transaction begun by the caller is left untouched here; the failure is logged
				// with the mark's type name, id and name, then rethrown.
				if ((context.Database.CurrentTransaction != null) && closeOnExit)
				{
					await context.Database.CurrentTransaction.RollbackAsync();
				}

				typeof(UserMarkBehaviors).Logger()
					.Error(exception,
						"FAILED dropping {0}: {1}|{2}",
						userMark.GetType()
							.Name,
						userMark.ObjectId,
						userMark.Name);
				throw;
			}
			finally
			{
				if (closeOnExit)
				{
					await context.Database.CloseConnectionAsync();
				}
			}
		}

		/// <summary>
		///     This instance behaviour saves the current <see cref="IUserMark" />-instance within the given
		///     <paramref name="context" />.
		/// </summary>
		/// <param name="userMark">Current instance.</param>
		/// <param name="context">The <see cref="SharedDataContext" /> to save the instance within.</param>
		/// <exception cref="ArgumentException">Thrown if given <paramref name="userMark" /> is not of type <see cref="UserMark" />.</exception>
		public static async Task SaveAsync(this IUserMark userMark,
			MetadataDataContext context)
		{
			await Guard.ArgumentIsOfType<UserMark>(userMark)
				.SaveAsync(context);
		}

		public static async Task SaveAsync(this UserMark userMark,
			MetadataDataContext context)
		{
			var closeOnExit =
				context.Database.GetDbConnection()
					.State != ConnectionState.Open;
			try
			{
				using (var command = context.Database.GetDbConnection()
					.CreateCommand())
				{
					command.CommandType = CommandType.StoredProcedure;
					command.CommandText = "[org].[spInsertUserMarkWithEntries]";
					command.Parameters.Add(command.CreateParameter("@currentUser",
						context.CurrentUserObjectId));
					command.Parameters.Add(command.CreateParameter("@userMarkObjectId",
						userMark.ObjectId));
					command.Parameters.Add(command.CreateParameter("@name",
						userMark.Name));
					command.Parameters.Add(command.CreateParameter("@tableObjectId",
						userMark.TableObjectId));
					command.Parameters.Add(command.CreateParameter("@staticTitle",
						userMark.StaticTitle));
					command.Parameters.Add(command.CreateParameter("@titleExpression",
						userMark.TitleExpression));
					command.Parameters.Add(command.CreateParameter("@titleObjectId",
						userMark.TitleObjectId));
					command.Parameters.Add(command.CreateParameter("@comment",
						userMark.Comment));
					// The @entries parameter is sent only when there are marked records; otherwise
					// it is left out of the call entirely. Records are joined with semicolons and
					// the trailing one trimmed, so records 12 and 34 give "12;34;" and then
					// "12;34".
					if (userMark.HasMarkedRecords)
					{
						var identifier = string.Empty;
						foreach (var record in userMark.MarkedRecords)
						{
							identifier += record + ";";
						}

						command.Parameters.Add(command.CreateParameter("@entries",
							identifier.TrimEnd(';')));
					}

					// Sent both ways: the current UniqueId goes in and the procedure's value comes
					// back out.
					command.Parameters.Add(command.CreateParameter("@uniqueId",
						userMark.UniqueId,
						ParameterDirection.InputOutput));
					if (closeOnExit)
					{
						await context.Database.OpenConnectionAsync();
						await context.Database.BeginTransactionAsync();
					}

					command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
					await command.ExecuteNonQueryAsync();
					// Reads back the value the procedure wrote; if that value is null, UniqueId is
					// set to -1.
					userMark.UniqueId = command.Parameters["@uniqueId"]
						.Value?.To<int>() ?? -1;
					// Translations and properties are saved after the mark row is written and
					// before the commit, so when this call owns the transaction a failure in them
					// also rolls back the mark insert.
					if (userMark.HasTitleTranslations)
					{
						await userMark.TitleTranslations.SaveAsync(context);
					}

					if (userMark.HasProperties)
					{
						await userMark.PropertyGroupInstance.SaveAsync(context);
					}

					if ((context.Database.CurrentTransaction != null) && closeOnExit)
					{
						await context.Database.CurrentTransaction.CommitAsync();
					}
				}
			}
			catch (Exception)
			{
				// Like DropAsync, this rolls back only a transaction this method began.
				if (context.Database.CurrentTransaction != null && closeOnExit)
				{
					await context.Database.CurrentTransaction.RollbackAsync();
				}

				throw;
			}
			finally
			{
				if (closeOnExit)
				{
					await context.Database.CloseConnectionAsync();
				}
			}
		}

		#endregion
	}
}
