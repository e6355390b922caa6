/*
 * One selectable table entry. It wraps an ITableInfo and exposes item, table and display names;
 * Init takes a step typed as object plus the table info, and Source exposes a step.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Components;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts
{
    public interface ITableSelection<Tsc, Tic> : ISelectionObject, INotifierOld, ISelectionSource
        where Tsc : class
        where Tic : class
    {
        ITableInfo<Tsc, Tic> Table { get; }

        // Methods:----------

        void Init(object tableSelectionStep, ITableInfo<Tsc, Tic> tableInfo);

        string ItemName { get;  }
        string TableName { get;  }
        string TableDisplayName { get; }
    }
}
