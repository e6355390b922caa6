/*
 * Provides an Entity Framework DbContext base that stamps audit fields on entities when changes
 * are saved, maps the Translation entity, and writes translations through a stored procedure using
 * raw ADO.NET commands on the context's own connection. CurrentUser is resolved lazily, either
 * from the value given to the constructor or from the registered security context service, and it
 * feeds both the audit stamping and each procedure call's @currentUser parameter. Every
 * constructor hooks ObjectMaterialized so that entities loaded from the database start with
 * IsModified false. Translation writes join the context's current transaction when there is one.
 * The async variants open the connection themselves and close it only if they were the ones that
 * opened it.
 */
using Autofac;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Data.Configuration;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Messages;
using braraVio.Data.Shared;
using braraVio.Security.Contracts;
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data;
using System.Data.Common;
using System.Data.Entity;
using System.Data.Entity.Core;
using System.Data.Entity.Core.Objects;
using System.Data.Entity.Infrastructure;
using System.Data.Entity.ModelConfiguration.Conventions;
using System.Data.SqlClient;
using System.Linq;
using System.Reflection;
using System.Threading.Tasks;
using TB.ComponentModel;

namespace braraVio.Data.Common.Entity
{
	public abstract class DataContextBase : DbContext
	{
		/// <summary>
		/// Stays null until it is set, passed to a constructor or resolved by the CurrentUser
		/// getter; Dispose clears it again.
		/// </summary>
		private IUser _currentUser;
		/// <summary>
		/// A null value means the configuration has not been read yet; after the first read the
		/// result is cached.
		/// </summary>
		private bool? _favorSimpleQueries;
		private bool? _useLazyConnect;

		/// <summary>
		/// Disposed and cleared by Dispose, so the context owns whatever scope is stored here.
		/// </summary>
		protected ILifetimeScope _scope;
		protected abstract ILifetimeScope Scope { get; }

		/// <summary>
		/// Resolution order is the cached or injected user first, then the ISecurityContext
		/// service, which is cast to ISharedSecurityContext. If neither yields a user, the getter
		/// throws, so any save or translation write fails before it touches the database.
		/// </summary>
		public IUser CurrentUser
		{
			get
			{
				if (this._currentUser != null)
					return this._currentUser;
				if (ComponentFactory.HasService<ISecurityContext>())
					this._currentUser = ((ISharedSecurityContext)ComponentFactory.GetService<ISecurityContext>()).CurrentUser;
				if (this._currentUser == null)
					throw new OrgInitializationException(Resources.Error_NoCurrentUser);
				return this._currentUser;
			}
			// The setter runs the value through Guard.ArgumentNotNull before storing it.
			set => this._currentUser = Guard.ArgumentNotNull(value, "CurrentUser");
		}

		public bool FavorSimpleQueries
		{
			get
			{
				if (!this._favorSimpleQueries.HasValue)
				{
					try
					{
						// A missing section or element falls back to true, and so does any
						// exception raised while reading. Either result is cached, so the
						// configuration is read at most once per instance.
						this._favorSimpleQueries = SectionHandler.GetSection()?.ContextElement?.FavorSimpleQueries ?? true;
					}
					catch
					{
						this._favorSimpleQueries = true;
					}
				}
				return this._favorSimpleQueries.Value;
			}
			set => this._favorSimpleQueries = value;
		}

		/// <summary>
		/// One static logger is shared by every context instance and subclass.
		/// </summary>
		private static readonly log4net.ILog _logger = LoggerExtensions.Logger(typeof(DataContextBase));

		protected log4net.ILog Logger
		{
			get => DataContextBase._logger;
		}

		/// <summary>
		/// Virtual, so a subclass can replace the configuration lookup; otherwise it uses the same
		/// cache-and-default-to-true pattern as FavorSimpleQueries.
		/// </summary>
		public virtual bool UseLazyConnect
		{
			get
			{
				if (!this._useLazyConnect.HasValue)
				{
					try
					{
						this._useLazyConnect = SectionHandler.GetSection()?.ContextElement?.UseLazyConnect ?? true;
					}
					catch
					{
						this._useLazyConnect = true;
					}
				}
				return this._useLazyConnect.Value;
			}
			set => this._useLazyConnect = value;
		}

		public DbSet<DataProperty> Properties { get; set; }

		/// <summary>
		/// Only the disposing path releases the user and the scope; the finalizer path (disposing
		/// false) goes straight to the base class.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				this._currentUser = null;
				this._scope?.Dispose();
				this._scope = null;
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// The base mapping runs first, and then the Translation entity is configured explicitly.
		/// </summary>
		protected override void OnModelCreating(DbModelBuilder modelBuilder)
		{
			base.OnModelCreating(modelBuilder);
			modelBuilder.Entity<Translation>().ToTable("Translations", "org");
			// Computed means the database supplies CreatedOn: EF never writes the column and reads
			// it back after insert. That is why SaveChanges stamps only CreatedBy on added
			// translations.
			modelBuilder.Entity<Translation>().Property(p => p.CreatedOn).HasDatabaseGeneratedOption(new DatabaseGeneratedOption?(DatabaseGeneratedOption.Computed));
			modelBuilder.Entity<Translation>().Property(p => p.UniqueId).HasDatabaseGeneratedOption(new DatabaseGeneratedOption?(DatabaseGeneratedOption.Identity));
			// A Property call with no further configuration only includes the column with its
			// conventional mapping.
			modelBuilder.Entity<Translation>().Property(p => p.CreatedBy);
			modelBuilder.Entity<Translation>().Property(p => p.Culture);
			modelBuilder.Entity<Translation>().Property(p => p.IsoLanguage);
			modelBuilder.Entity<Translation>().Property(p => p.LegacyIdentifier);
			modelBuilder.Entity<Translation>().Property(p => p.ModifiedBy);
			modelBuilder.Entity<Translation>().Property(p => p.ModifiedOn);
			modelBuilder.Entity<Translation>().Property(p => p.ReferenceObjectId);
			modelBuilder.Entity<Translation>().Property(p => p.Value);
			// The composite key permits one row per object and culture. For example, object X can
			// have rows for "en" and "de", but a second "en" row for X would collide.
			modelBuilder.Entity<Translation>().HasKey(k => new { k.ReferenceObjectId, k.Culture });
			// IsModified is in-memory change tracking only and has no column.
			modelBuilder.Entity<Translation>().Ignore(i => i.IsModified);
		}

		public override int SaveChanges()
		{
			// The timestamp is taken once, so every entity in the same save gets an identical
			// ModifiedOn.
			DateTime now = DateTime.UtcNow;
			try
			{
				// Relationship entries carry no entity object, so they are filtered out along with
				// any entity that does not implement IDataEntityBase.
				IEnumerable<ObjectStateEntry> dbContextObjectStateEntries = ((IObjectContextAdapter)this)
					.ObjectContext.ObjectStateManager.GetObjectStateEntries(EntityState.Added | EntityState.Modified)
					.Where(p => !p.IsRelationship && p.Entity is IDataEntityBase);
				foreach (ObjectStateEntry objectStateEntry in dbContextObjectStateEntries)
				{
					// GetProperty with only a name finds public properties only; entities without
					// a public IsModified are skipped here.
					PropertyInfo modifiedPropertyInfo = objectStateEntry.Entity.GetType().GetProperty("IsModified");
					if (modifiedPropertyInfo != null)
						modifiedPropertyInfo.SetValue(objectStateEntry.Entity, false);
					if (objectStateEntry.State == EntityState.Added)
					{
						// Translations store the user's ObjectId, while other entities
						// implementing IDataCreationInfo receive the whole user object. Added
						// entries get no ModifiedOn.
						if (objectStateEntry.Entity is Translation translation)
							translation.CreatedBy = CurrentUser.ObjectId;
						else if (objectStateEntry.Entity is IDataCreationInfo creationInfo)
							creationInfo.Creator = CurrentUser;
					}
					else
					{
						// This branch is reached only for the Modified state, because the query
						// above selects only Added or Modified entries.
						if (objectStateEntry.Entity is Translation translation)
						{
							translation.ModifiedBy = CurrentUser.ObjectId;
							translation.ModifiedOn = now;
						}
						else if (objectStateEntry.Entity is IDataModificationInfo modificationInfo)
						{
							modificationInfo.Modifier = CurrentUser;
							modificationInfo.ModifiedOn = now;
						}
					}
				}
				return base.SaveChanges();
			}
			catch (Exception e)
			{
				// The exception is logged and rethrown with its original stack, so callers still
				// see the failure.
				_logger.Error(e, "FAILED saving changes");
				throw;
			}
		}

		/// <summary>
		/// Works like SaveChanges, with two differences: it logs the calling member at debug level,
		/// and it does not reset IsModified on the saved entities.
		/// </summary>
		public override async Task<int> SaveChangesAsync()
		{
			_logger.Debug($"SaveChanges called from {CompilerServices.GetCallingMemberClassAndName(2)}!");
			try
			{
				IEnumerable<ObjectStateEntry> dbContextObjectStateEntries = ((IObjectContextAdapter)this)
					.ObjectContext.ObjectStateManager.GetObjectStateEntries(EntityState.Added | EntityState.Modified)
					.Where(p => !p.IsRelationship && p.Entity is IDataEntityBase);
				// Here the timestamp is taken after the query is built, but it is still shared by
				// all entries in one save.
				DateTime now = DateTime.UtcNow;
				foreach (ObjectStateEntry objectStateEntry in dbContextObjectStateEntries)
				{
					if (objectStateEntry.State == EntityState.Added)
					{
						if (objectStateEntry.Entity is Translation translation)
							translation.CreatedBy = CurrentUser.ObjectId;
						else if (objectStateEntry.Entity is IDataCreationInfo creationInfo)
							creationInfo.Creator = CurrentUser;
					}
					else
					{
						if (objectStateEntry.Entity is Translation translation)
						{
							translation.ModifiedBy = CurrentUser.ObjectId;
							translation.ModifiedOn = now;
						}
						else if (objectStateEntry.Entity is IDataModificationInfo modificationInfo)
						{
							modificationInfo.Modifier = CurrentUser;
							modificationInfo.ModifiedOn = now;
						}
					}
				}
				return await base.SaveChangesAsync();
			}
			catch (Exception e)
			{
				_logger.Error(e, "FAILED saving changes");
				throw;
			}
		}

		/// <summary>
		/// Unlike the async version, this method does not open the connection, so the caller must
		/// ensure it is already open; ADO.NET refuses to execute on a closed connection.
		/// </summary>
		public void SaveTranslation(Translation translation)
		{
			using (var command = Database.Connection.CreateCommand())
			{
				command.CommandType = CommandType.StoredProcedure;
				command.CommandText = "[org].[spInsertTranslation]";
				// SqlClient requires a command on a connection with an active transaction to carry
				// that transaction. The null-conditional operator leaves it unset when the context
				// has none.
				command.Transaction = Database.CurrentTransaction?.UnderlyingTransaction;

				// The procedure returns the new row's identity through this output parameter.
				var uniquIdParameter = new SqlParameter("@uniqueId", SqlDbType.Int)
				{
					Direction = System.Data.ParameterDirection.Output,
				};
				command.Parameters.AddRange(
					new[]
					{
						new SqlParameter("@currentUser", CurrentUser.ObjectId),
						new SqlParameter("@referenceObjectId", translation.ReferenceObjectId),
						new SqlParameter("@culture", translation.Culture),
						new SqlParameter("@isoLanguage", translation.IsoLanguage),
						new SqlParameter("@legacyIdentifier", translation.LegacyIdentifier),
						new SqlParameter("@value", translation.Value),
						uniquIdParameter
					});

				command.ExecuteNonQuery();
				// A null output value becomes 0.
				translation.UniqueId = uniquIdParameter.Value?.To<int>() ?? 0;
			}
		}

		public async Task SaveTranslationAsync(Translation translation)
		{
			// Records whether this call opened the connection, so that an open connection owned by
			// someone else is never closed.
			bool closeOnExit = false;
			if (Database.Connection.State != System.Data.ConnectionState.Open)
			{
				await Database.Connection.OpenAsync();
				closeOnExit = true;
			}
			try
			{
				using (var command = Database.Connection.CreateCommand())
				{
					command.CommandType = CommandType.StoredProcedure;
					command.CommandText = "[org].[spInsertTranslation]";
					command.Transaction = Database.CurrentTransaction?.UnderlyingTransaction;


					var uniquIdParameter = new SqlParameter("@uniqueId", SqlDbType.Int)
					{
						Direction = System.Data.ParameterDirection.Output,
					};
					command.Parameters.AddRange(
						new[]
						{
							new SqlParameter("@currentUser", CurrentUser.ObjectId),
							new SqlParameter("@referenceObjectId", translation.ReferenceObjectId),
							new SqlParameter("@culture", translation.Culture),
							new SqlParameter("@isoLanguage", translation.IsoLanguage),
							new SqlParameter("@legacyIdentifier", translation.LegacyIdentifier),
							new SqlParameter("@value", translation.Value),
							uniquIdParameter,
						});
					await command.ExecuteNonQueryAsync();
					translation.UniqueId = uniquIdParameter.Value?.To<int>() ?? 0;
				}
			}
			finally
			{
				// Closing happens in finally, so the connection is released even if the procedure
				// throws.
				if (closeOnExit)
					Database.Connection.Close();
			}
		}

		/// <summary>
		/// One command and one parameter set are reused for the whole group, and only the values
		/// change on each iteration. The connection is opened here if needed and stays open when
		/// the method returns.
		/// </summary>
		public void SaveTranslationGroup(IEnumerable<ITranslation> translationGroup)
		{
			using (var command = Database.Connection.CreateCommand())
			{
				command.CommandType = CommandType.StoredProcedure;
				command.CommandText = "[org].[spInsertTranslation]";
				command.Transaction = Database.CurrentTransaction?.UnderlyingTransaction;

				// The current user is resolved once and shared by every row in the group.
				var currentUserIdParameter = new SqlParameter("@currentUser", CurrentUser.ObjectId);
				// These parameters are created with explicit types because their values are
				// assigned later, inside the loop.
				var referenceObjectIdParameter = new SqlParameter("@referenceObjectId", SqlDbType.UniqueIdentifier);
				var cultureParameter = new SqlParameter("@culture", SqlDbType.NVarChar);
				var isoLanguageParameter = new SqlParameter("@isoLanguage", SqlDbType.NVarChar);
				var legacyIdentifierParameter = new SqlParameter("@legacyIdentifier", SqlDbType.NVarChar);
				var valueParameter = new SqlParameter("@value", SqlDbType.NVarChar);
				var uniqueIdParameter = new SqlParameter("@uniqueId", SqlDbType.Int)
				{
					Direction = System.Data.ParameterDirection.Output,
				};
				command.Parameters.AddRange(
					new[]
					{
						currentUserIdParameter,
						referenceObjectIdParameter,
						cultureParameter,
						isoLanguageParameter,
						legacyIdentifierParameter,
						valueParameter,
						uniqueIdParameter,
					});
				// Opening happens before the loop, so even an empty group opens the connection.
				if (Database.Connection.State != System.Data.ConnectionState.Open)
					Database.Connection.Open();
				foreach (var translation in translationGroup)
				{
					referenceObjectIdParameter.Value = translation.ReferenceObjectId;
					cultureParameter.Value = translation.Culture;
					isoLanguageParameter.Value = translation.IsoLanguage;
					legacyIdentifierParameter.Value = translation.LegacyIdentifier;
					valueParameter.Value = translation.Value;
					command.ExecuteNonQuery();

					// Only concrete Translation instances receive the new id; other ITranslation
					// implementations are written but get nothing back. The output value is
					// overwritten on each execution.
					if (translation is Translation result)
						result.UniqueId = uniqueIdParameter.Value?.To<int>() ?? 0;

				}
			}
		}

		/// <summary>
		/// The async group write combines the reused-command loop with the open-only-if-closed and
		/// close-in-finally handling of SaveTranslationAsync.
		/// </summary>
		public async Task SaveTranslationGroupAsync(IEnumerable<ITranslation> translationGroup)
		{
			bool closeOnExit = false;
			if (Database.Connection.State != System.Data.ConnectionState.Open)
			{
				await Database.Connection.OpenAsync();
				closeOnExit = true;
			}
			try
			{
				using (var command = Database.Connection.CreateCommand())
				{
					command.CommandType = CommandType.StoredProcedure;
					command.CommandText = "[org].[spInsertTranslation]";
					command.Transaction = Database.CurrentTransaction?.UnderlyingTransaction;


					var currentUserParameter = new SqlParameter("@currentUser", CurrentUser.ObjectId);
					var referenceObjectIdParameter = new SqlParameter("@referenceObjectId", SqlDbType.UniqueIdentifier);
					var cultureParameter = new SqlParameter("@culture", SqlDbType.NVarChar);
					var isoLanguageParameter = new SqlParameter("@isoLanguage", SqlDbType.NVarChar);
					var legacyIdentifierParameter = new SqlParameter("@legacyIdentifier", SqlDbType.NVarChar);
					var valueParameter = new SqlParameter("@value", SqlDbType.NVarChar);
					var uniqueIdParameter = new SqlParameter("@uniqueId", SqlDbType.Int)
					{
						Direction = System.Data.ParameterDirection.Output,
					};
					command.Parameters.AddRange(
						new[]
						{
							currentUserParameter,
							referenceObjectIdParameter,
							cultureParameter,
							isoLanguageParameter,
							legacyIdentifierParameter,
							valueParameter,
							uniqueIdParameter,
						});
					// An empty group executes nothing, but a connection opened above is still
					// closed in finally.
					foreach (var translation in translationGroup)
					{
						referenceObjectIdParameter.Value = translation.ReferenceObjectId;
						cultureParameter.Value = translation.Culture;
						isoLanguageParameter.Value = translation.IsoLanguage;
						legacyIdentifierParameter.Value = translation.LegacyIdentifier;
						valueParameter.Value = translation.Value;
						await command.ExecuteNonQueryAsync();

						if (translation is Translation result)
							result.UniqueId = uniqueIdParameter.Value?.To<int>() ?? 0;

					}
				}
			}
			finally
			{
				if (closeOnExit)
					Database.Connection.Close();
			}
		}

		/// <summary>
		/// With lazy loading off, navigation properties load only when they are requested
		/// explicitly, for example through Include.
		/// </summary>
		protected DataContextBase(string connectionString)
			: base(connectionString)
		{
			Configuration.LazyLoadingEnabled = false;

			// handle DataEntities, which carry the IsModified property
			((IObjectContextAdapter)this).ObjectContext.ObjectMaterialized += (sender, args) =>
			{
				// Entities deriving from DataEntity take the direct path without reflection.
				var objectMaterializedEntity = args.Entity as DataEntity;
				if (objectMaterializedEntity != null)
				{
					objectMaterializedEntity.IsModified = false;
					return;
				}

				// other objects are checked by reflection
				var isModifiedProperty = args.Entity.GetType().GetProperty("IsModified",
					BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.SetProperty | BindingFlags.Instance);
				if (isModifiedProperty != null)
					isModifiedProperty.SetValue(args.Entity, false);
			};
		}

		/// <summary>
		/// Passing a null user leaves the field null, so the getter falls back to the security
		/// context service.
		/// </summary>
		protected DataContextBase(string connectionString, IUser currentUser)
			: this(connectionString)
		{
			this._currentUser = currentUser;
		}

		/// <summary>
		/// Wraps an existing ObjectContext; ownsContext tells EF whether disposing this context
		/// also disposes that one. This constructor leaves the lazy-loading setting unchanged.
		/// </summary>
		protected DataContextBase(ObjectContext context, bool ownsContext)
			: base(context, ownsContext)
		{
			// handle DataEntities, which carry the IsModified property
			context.ObjectMaterialized += (sender, args) =>
			{
				var objectMaterializedEntity = args.Entity as DataEntity;
				if (objectMaterializedEntity != null)
				{
					objectMaterializedEntity.IsModified = false;
					return;
				}

				// other objects are checked by reflection
				var isModifiedProperty = args.Entity.GetType().GetProperty("IsModified",
					BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.SetProperty | BindingFlags.Instance);
				if (isModifiedProperty != null)
					isModifiedProperty.SetValue(args.Entity, false);
			};
		}
	}
}
