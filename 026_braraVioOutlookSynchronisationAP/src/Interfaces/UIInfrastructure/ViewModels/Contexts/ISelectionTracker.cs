/*
 * A root selection step that adds an Init overload taking tables next to the inherited Init taking
 * matches; IContextFactory.CreateSelectionTracker takes the same table list.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using System;
using System.Collections.Generic;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts
{
    public interface ISelectionTracker<Tgi, Tsc, Tic> : IRootSelectionStep<Tgi, Tsc, Tic>, ISelectionStep, IDisposable
        where Tgi : class
        where Tsc : class
        where Tic : class
    {
        void Init(IEnumerable<ITableInfo<Tsc, Tic>> tables);        
    }
}
