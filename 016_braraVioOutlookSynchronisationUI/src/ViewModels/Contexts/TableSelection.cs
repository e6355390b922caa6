/*
 * Wraps one table as a selectable entry within a table selection step. Init must run before any
 * other member is used, because the table-backed properties read the stored table directly. When
 * the entry becomes selected, it writes itself to its step as the selected location, so the step
 * tracks the current choice.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
using System;


namespace braraVio.Outlook.Synchronisation.UIInfrastructure.ViewModels.Contexts
{
    internal sealed class TableSelection :
        SelectionObject,
        ITableSelection<SearchConfiguration, ImportConfiguration>
    {
        #region Private fields

        private ITableInfo<SearchConfiguration, ImportConfiguration> _table;
        private ITableSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration> _tableSelectionStep;

        #endregion

        #region Public Methods

        public void Init(
            object tableSelectionStep,
            ITableInfo<SearchConfiguration, ImportConfiguration> table)
        {
            // The step arrives as object and is narrowed here; a null or differently typed step
            // throws ArgumentException before either field is assigned.
            if (tableSelectionStep is not ITableSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration> retValue)
            {
                throw new ArgumentException(
                    $"The parameter {nameof(tableSelectionStep)} must be of type {typeof(ITableSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration>).FullName}");
            }

            _tableSelectionStep = retValue;
            _table = table;
        }

        #endregion

        #region ITableSelection implementation

        public ITableInfo<SearchConfiguration, ImportConfiguration> Table => _table;

        public string ItemName => _table.ItemName;

        #endregion

        #region ISelectionObject implementation

        public string TableName => _table.Name;

        public string TableDisplayName => _table.DisplayName;

        public ISelectionStep Source => _tableSelectionStep;

        protected override void OnSelectionChanged(EventArgs e)
        {
            base.OnSelectionChanged(e);

            // Only a change to selected writes back; deselection leaves the step's
            // SelectedLocation as it was, after the base handler has run.
            if (this.IsSelected)
            {
                _tableSelectionStep.SelectedLocation = this;
            }
        }

        #endregion
    }
}
