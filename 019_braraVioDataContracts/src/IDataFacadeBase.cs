using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using braraVio.Data.Contracts.Entity;

namespace braraVio.Data.Contracts
{
	public interface IDataFacadeBase
	{
		string ConnectionString { get; }
		/// <summary>
		/// The current user id; it is settable, while CurrentUser is read-only.
		/// </summary>
		Guid UserObjectId { get; set; }
		IUser CurrentUser { get; }

		/// <summary>
		/// Start a transaction that will commit data when successfully completed.
		/// </summary>
		/// <exception cref="Diagnostics.TransactionInProgressException">Thrown when a new transaction will be initiated on an existing transaction.</exception>
		/// <exception cref="Diagnostics.TransactionException">A general error on transactions</exception>
		Task BeginTransactionAsync();

		/// <summary>
		/// Commit changes to database
		/// </summary>
		/// <exception cref="Diagnostics.TransactionException">Can be thrown when two threads operate on transaction at the same time.</exception>
		Task CommitTransactionAsync();

		/// <summary>
		/// Rolls back changes.
		/// </summary>
		Task RollbackTransactionAsync();
		
		/// <summary>
		/// Removes the given element from the store.
		/// </summary>
		Task DropAsync<T>(T element);
		
		/// <summary>
		/// Execute a database script (i.e. in SQL engines).
		/// </summary>
		/// <param name="script">SQL database script to be executed </param>
		/// <param name="isMultiPart">Indicates that whether script to be executed is a multi-part script. <r>&nbsp;Defaults to true if not otherwise specified.</r></param>
		/// <exception cref="Diagnostics.UnexpectedErrorException">This is a general data exception that should be handled in exception filters.</exception>
		void ExecuteScript(string script, bool isMultiPart = true);
		
		/// <summary>
		/// Execute a database script (i.e. in SQL engines).
		/// </summary>
		/// <param name="script">SQL database script to be executed </param>
		/// <param name="isMultiPart">Indicates that whether script to be executed is a multi-part script. <r>&nbsp;Defaults to true if not otherwise specified.</r></param>
		/// <exception cref="Diagnostics.UnexpectedErrorException">This is a general data exception that should be handled in exception filters.</exception>
		Task ExecuteScriptAsync(string script, bool isMultiPart = true);
		
		/// <summary>
		/// Locates an entity by its object id.
		/// </summary>
		/// <typeparam name="T"><see cref="IDataEntity"/></typeparam>
		T Find<T>(Guid objectId);
		
		/// <summary>
		/// Locates an entity by its object id.
		/// </summary>
		/// <typeparam name="T"><see cref="IDataEntity"/></typeparam>
		Task<T> FindAsync<T>(Guid objectId);
		
		/// <summary>
		/// Locates an entity by its name id.
		/// </summary>
		/// <typeparam name="T"><see cref="IDataEntity"/></typeparam>
		T FindByName<T>(string name);
		
		/// <summary>
		/// Locates an entity by its name id.
		/// </summary>
		/// <typeparam name="T"><see cref="IDataEntity"/></typeparam>
		Task<T> FindByNameAsync<T>(string name);
		
		/// <summary>
		/// Retrieves a list of some type of <see cref="IDataEntity"/>
		/// </summary>
		/// <typeparam name="T"><see cref="IDataEntity"/> to retrieve a list of. </typeparam>
		IEnumerable<T> GetList<T>(bool fullGraph = false);

		/// <summary>
		/// Retrieves a list of some type of <see cref="IDataEntity"/>
		/// </summary>
		/// <typeparam name="T"><see cref="IDataEntity"/> to retrieve a list of. </typeparam>
		Task<IEnumerable<T>> GetListAsync<T>(bool fullGraph = false);
		
		/// <summary>
		/// Saves the changes to the <see cref="IDataEntityBase"/> <paramref name="element"/>
		/// </summary>
		/// <param name="element">The data entity that needs to be saved</param>
		/// <param name="args">Optional parameteers relating to the save command</param>
		/// <remarks> This is not a transactional save so changes maybe saved even when a mid graph save operation fails. Use transactions so that data changes can be rolled back on partial saves.</remarks>
		/// <exception cref="Diagnostics.EntityValidationException">Data entity is incomplete or an invalid data entity.</exception>
		Task SaveAsync<T>(T element, params object[] args);
	}
}
