/*
 * Builds a partly configured IOrgRead request for derived repositories. GetOrgRead checks its
 * inputs and the shared database handle, creates the reader through the instance factory, and
 * fills in the table, count and read options; callers then set Fields and Filter before they read.
 */
using System;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;

namespace braraVio.Outlook.Synchronisation.DataAccess.Repositories.BraraVio
{
    internal abstract class OrgBaseRepository(IInstanceFactory factory,
                                             IBraraVioRepository braraVioRepository)
    {
        protected readonly IInstanceFactory Factory = factory;
        protected readonly IBraraVioRepository _braraVioRepository = braraVioRepository;

        /// <summary>
        /// args[0] must be a non-empty table name even when a table is passed, because the check
        /// runs before the table is chosen. An empty args array throws IndexOutOfRangeException at
        /// that check rather than ArgumentNullException. The name in args[0] is resolved only when
        /// table is null.
        /// </summary>
        protected virtual IOrgRead GetOrgRead(Table table = null,
                                             params string[] args)
        {
            if (args == null)
            {
                throw new ArgumentNullException(nameof(args));
            }

            if (_braraVioRepository.Database == null)
            {
                throw new NullReferenceException(nameof(IBraraVioRepository.Database));
            }

            if (string.IsNullOrEmpty(args[0]))
            {
                throw new ArgumentNullException(nameof(args));
            }

            IOrgRead orgRead = Factory.Create<IOrgRead>();
            orgRead.Table = table ?? _braraVioRepository.GetTable(args[0]);
            // Count is fixed at -1 and Options always combines the same four flags, so every
            // derived read starts with identical settings.
            orgRead.Count = -1;
            orgRead.Options = OrgDbGetValuesEnum.orgDbGetDefault |
                              OrgDbGetValuesEnum.orgDbGetPriorityIndex |
                              OrgDbGetValuesEnum.orgDbGetForword |
                              OrgDbGetValuesEnum.orgDbGetJoin;

            return orgRead;
        }
    }
}
