namespace braraVio.Outlook.Synchronisation.UIInfrastructure.ViewModels.Contexts
{
    using braraVio.Interop.DbServer;

    /// <summary>
    /// Follows the CRM client's tracked tables: when one of them moves to another record or changes,
    /// the matches are built again from the tables' current records.
    /// </summary>
    internal sealed partial class SelectionTracker
    {
        private void SubscribeToTable(Table table) => table.Changed += OnTrackedTableChanged;

        private void UnsubscribeFromTable(Table table) => table.Changed -= OnTrackedTableChanged;

        private void OnTrackedTableChanged(OrgDbTableChangedEnum changedAspect) => Reset();
    }
}
