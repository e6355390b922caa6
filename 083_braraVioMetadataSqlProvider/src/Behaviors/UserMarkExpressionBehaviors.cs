/*
 * Saves and deletes user-mark expression rows through ADO.NET commands created on the Entity
 * Framework context's underlying connection. Interface overloads cast to the concrete
 * UserMarkExpression and hand off to the concrete overloads, which do the work. A concrete call
 * that finds the connection closed opens it and begins a transaction. It then commits on success,
 * rolls back on failure and closes the connection in its finally block. On an already-open
 * connection it joins any transaction the context holds and leaves commit, rollback and closing to
 * the caller. Saving runs a stored procedure, reads the unique id back, then saves translations
 * and properties before the commit.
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
	public static class UserMarkExpressionBehaviors
	{
		#region Public Methods and Operators

		/// <summary>
		///     This instance behaviour removes the current <see cref="IUserMarkExpression" />-instance from the given <paramref name="context" />.
		/// </summary>
		/// <param name="expression">Current instance.</param>
		/// <param name="context">The <see cref="SharedDataContext" /> to delete the instance from.</param>
		/// <exception cref="ArgumentException">Thrown if given <paramref name="expression" /> is not of type <see cref="UserMarkExpression" />.</exception>
		public static async Task DropAsync(this IUserMarkExpression expression,
			MetadataDataContext context)
		{
			// The cast result has the concrete type, so the call binds to the UserMarkExpression
			// overload below instead of recursing into this one.
			await Guard.ArgumentIsOfType<UserMarkExpression>(expression)
				.DropAsync(context);
		}

		public static async Task DropAsync(this UserMarkExpression expression,
			MetadataDataContext context)
		{
			// Decides ownership once, before any work: true means this call opened the connection
			// and must also begin, commit or roll back and finally close. False means the caller's
			// connection and transaction are used untouched.
			var closeOnExit =
				context.Database.GetDbConnection()
					.State != ConnectionState.Open;
			try
			{
				using (var command = context.Database.GetDbConnection()
					.CreateCommand())
				{
					command.CommandType = CommandType.Text;
					command.CommandText = "DELETE FROM [org].[UserMarkExpressions] WHERE [ObjectId] = @objectId";
					command.Parameters.Add(command.CreateParameter("@objectId",
                        expression.ObjectId));
					if (closeOnExit)
					{
						await context.Database.GetDbConnection()
							.OpenAsync();
						await context.Database.BeginTransactionAsync();
					}

					// Attaches the context's current transaction, if any; with a caller-opened
					// connection and no transaction this is null and the delete runs outside any
					// transaction.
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
				if ((context.Database.CurrentTransaction != null) && closeOnExit)
				{
					await context.Database.CurrentTransaction.RollbackAsync();
				}

				// Logs the expression's type name, id and name before rethrowing, so the caller
				// still sees the original exception.
				typeof(UserMarkExpressionBehaviors).Logger()
					.Error(exception,
						"FAILED dropping {0}: {1}|{2}",
						expression.GetType()
							.Name,
						expression.ObjectId,
						expression.Name);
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
		///     This instance behaviour saves the current <see cref="IUserMarkExpression" />-instance within the given
		///     <paramref name="context" />.
		/// </summary>
		/// <param name="expression">Current instance.</param>
		/// <param name="context">The <see cref="SharedDataContext" /> to save the instance within.</param>
		/// <exception cref="ArgumentException">Thrown if given <paramref name="expression" /> is not of type <see cref="UserMarkExpression" />.</exception>
		public static async Task SaveAsync(this IUserMarkExpression expression,
			MetadataDataContext context)
		{
			await Guard.ArgumentIsOfType<UserMarkExpression>(expression)
				.SaveAsync(context);
		}

		public static async Task SaveAsync(this UserMarkExpression expression,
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
					command.CommandText = "[org].[spInsertUserMarkExpression]";
					command.Parameters.Add(command.CreateParameter("@currentUser",
						context.CurrentUserObjectId));
					command.Parameters.Add(command.CreateParameter("@objectId",
						expression.ObjectId));
					command.Parameters.Add(command.CreateParameter("@name",
						expression.Name));
					command.Parameters.Add(command.CreateParameter("@tableObjectId",
						expression.TableObjectId));
					command.Parameters.Add(command.CreateParameter("@position",
						expression.Position));
					command.Parameters.Add(command.CreateParameter("@expression",
						expression.Expression));
					command.Parameters.Add(command.CreateParameter("@staticTitle",
						expression.StaticTitle));
					command.Parameters.Add(command.CreateParameter("@titleExpression",
						expression.TitleExpression));
					command.Parameters.Add(command.CreateParameter("@titleObjectId",
						expression.TitleObjectId));
					command.Parameters.Add(command.CreateParameter("@comment",
						expression.Comment));
					// The existing UniqueId is passed in and replaced by whatever the procedure
					// writes back.
					command.Parameters.Add(command.CreateParameter("@uniqueId",
						expression.UniqueId,
						ParameterDirection.InputOutput));
					if (closeOnExit)
					{
						await context.Database.OpenConnectionAsync();
						await context.Database.BeginTransactionAsync();
					}

					command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
					await command.ExecuteNonQueryAsync();
					// A null returned value sets UniqueId to -1; otherwise the value is converted
					// to int.
					expression.UniqueId = command.Parameters["@uniqueId"]
						.Value?.To<int>() ?? -1;
					// Runs on the same connection and inside the same transaction window as the
					// insert, so an exception here reaches the catch below and undoes the
					// expression row when this call owns the transaction.
					if (expression.HasTitleTranslations)
					{
						await expression.TitleTranslations.SaveAsync(context);
					}

					if (expression.HasProperties)
					{
						await expression.PropertyGroupInstance.SaveAsync(context);
					}

					// Commits only after translations and properties are saved, and only for a
					// transaction this call began.
					if ((context.Database.CurrentTransaction != null) && closeOnExit)
					{
						await context.Database.CurrentTransaction.CommitAsync();
					}
				}
			}
			catch (Exception)
			{
				// This rolls back only a transaction this method began, before rethrowing; one the
				// caller opened is left to the caller.
				if (context.Database.CurrentTransaction != null && closeOnExit)
				{
					await context.Database.CurrentTransaction.RollbackAsync();
				}

				throw;
			}
			finally
			{
				// Runs whether the call succeeds or fails, so a connection this call opened is
				// closed again, while one the caller opened stays open.
				if (closeOnExit)
				{
					await context.Database.CloseConnectionAsync();
				}
			}
		}

		#endregion
	}
}
