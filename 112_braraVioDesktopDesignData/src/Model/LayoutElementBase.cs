using System;
using System.Data.Entity;
using braraVio.Data.Common.Entity;
using braraVio.Desktop.Design.Contracts;
using braraVio.Common.Diagnostics;
using log4net;

namespace braraVio.Desktop.Design.Data.Model
{
	/// <summary>
	/// Base for layout entities whose Save wraps the per-entity Save(context) and SaveChanges in
	/// one transaction, unless a transaction is already open.
	/// </summary>
	public abstract class LayoutElementBase : DataEntityWithModificationInfo
	{
		private static readonly ILog _logger = typeof(LayoutElementBase).Logger();

		/// <summary>Gets the <see cref="ILog" /> instance used by the functions of the Data subsystem of the application.</summary>
		/// <value>The <see cref="ILog" /> instance used by the functions of the Data subsystem of the application.</value>
		protected override ILog Logger
		{
			get { return _logger; }
		}

		/// <summary>Saves this entity into the datastore.</summary>
		public virtual void Save()
		{
			try
			{
				using (DesignDataContext context = CreateSafeDataContext<DesignDataContext>())
				{
					//....just in case the code gets called within an already running transaction
					if (context.Database.CurrentTransaction != null)
					{
						// Joining the running transaction leaves commit and rollback to whoever
						// opened it.
						Save(context);
						context.SaveChanges();
						return;
					}

					using (DbContextTransaction transaction = context.Database.BeginTransaction())
					{
						try
						{
							Save(context);
							context.SaveChanges();
							transaction.Commit();
						}
						catch
						{
							transaction.Rollback();
							// Save(context) clears IsModified before SaveChanges runs, so a failed
							// save must set it again or the next save would skip the entity.
							IsModified = true; //....switch modification state back, because the entity has not been saved
							throw;
						}
					}
				}
			}
			catch (Exception ex)
			{
				// Logs failures from both paths before rethrowing to the caller.
				Logger.Error(ex);
				throw;
			}
		}
	}
}
