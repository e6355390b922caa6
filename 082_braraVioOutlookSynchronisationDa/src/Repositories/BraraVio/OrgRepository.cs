using System;

using Castle.Windsor;

using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;

using braraVio.Interop.DbServer;

namespace braraVio.Outlook.Synchronisation.DataAccess.Repositories.BraraVio {

  /// <summary>
  /// Implements braraVio repository.
  /// </summary>
  public class OrgRepository {

    /// <summary>
    /// IoC container.
    /// </summary>
    protected readonly IWindsorContainer _container;

    /// <summary>
    /// BraraVio repository.
    /// </summary>
    protected readonly IBraraVioRepository _braraVioRepository;

    /// <summary>
    /// Initializes a new instance of the <see cref="OrgRepository"/> class.
    /// </summary>
    /// <param name="container">
    /// IoC container.
    /// </param>
    /// <param name="braraVioRepository">
    /// BraraVio repository.
    /// </param>
    protected OrgRepository(IWindsorContainer container, IBraraVioRepository braraVioRepository) {
      _container = container;
      _braraVioRepository = braraVioRepository;
    }

    /// <summary>
    /// Gets <see cref="IOrgRead"/> instance.
    /// </summary>
    /// <param name="table">
    /// BraraVio MSSQL table instance. If <c>null</c>, table with a name passed in the args[0] should be found.
    /// </param>
    /// <param name="args">
    /// Method specific arguments. If table is <c>null</c>, should contain a table name.
    /// </param>
    /// <returns>
    /// <see cref="IOrgRead"/> instance
    /// </returns>
    protected virtual IOrgRead GetOrgRead(Table table = null, params string[] args) {
      // Args is checked before it is indexed, because args[0] is read even when a table is passed
      // in. An empty array still throws IndexOutOfRangeException at the name check.
      if (args == null) throw new ArgumentNullException(nameof(args));
      if (_braraVioRepository.Database == null) throw new NullReferenceException(nameof(IOrgBaseRepository.Database));
      if (string.IsNullOrEmpty(args[0])) throw new ArgumentNullException(nameof(args));

      IOrgRead orgRead = _container.Resolve<IOrgRead>();

      // A caller-supplied table takes precedence, and args[0] is then only required to be
      // non-empty. Otherwise the table is looked up by that name.
      orgRead.Table = table ?? _braraVioRepository.GetTable(args[0]);
      // Sets Count to minus one, a value this reader's interface interprets. It is not derived
      // here.
      orgRead.Count = -1;
      // Requests values with their keys, read-only and all values, combined as bit flags. The key
      // values are what key matching against mail items depends on.
      orgRead.Options = OrgDbGetValuesEnum.OrgDbGetValueWithKey | OrgDbGetValuesEnum.OrgDbGetValueReadOnly | OrgDbGetValuesEnum.OrgDbGetValueAll;

      return orgRead;
    }
  }
}
