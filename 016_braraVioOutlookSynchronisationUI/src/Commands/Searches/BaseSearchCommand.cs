/*
 * Base for commands that run a named search against the currently selected fileable element; a
 * derived class supplies only SearchCategoryName. CanExecute looks for a search category that
 * meets two tests: its name matches SearchCategoryName ignoring case, and both its type name and
 * the element's data type are in a fixed list of supported types. Execute runs the search command
 * of the first category that passes. CanExecuteChanged is raised whenever the category collection
 * or the selection changes. Errors in all of these paths are swallowed, so a failure appears only
 * as a disabled command or as no action.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.UI;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Searches;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Components;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
using System;
using System.Linq;
using System.Windows;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Commands.Searches;

internal abstract class BaseSearchCommand : IBaseSearchCommand, IInitializable
{
    public abstract string SearchCategoryName { get; }

    public virtual event EventHandler CanExecuteChanged;

    protected readonly ISessionProvider SessionProvider;
    protected readonly IDispatcherService DispatcherService;
    protected readonly IElementSelectionSource SelectionSource;
    /// <summary>
    /// Lazy, but Initialize in the constructor reads Value, so the context is created during
    /// construction.
    /// </summary>
    protected readonly Lazy<IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, Models.DTO.Results.ItemCollectionChangedEventArgs>> FilingContext;

    /// <summary>
    /// The supported 'braravio.DataType'
    /// </summary>
    private readonly string[] _supportedDataTypes = { "braraVio.Appointment", "braraVio.Message", "braraVio.AppointmentConfirmation" };

    /// <summary>
    /// Initialize is the last step because it reads FilingContext and SelectionSource, which must
    /// already be assigned.
    /// </summary>
    protected BaseSearchCommand(IInstanceFactory factory, ISessionProvider sessionProvider, IElementSelectionSource elementSelectionSource, IDispatcherService dispatcherService)
    {
        FilingContext = factory.CreateLazy<IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, Models.DTO.Results.ItemCollectionChangedEventArgs>>();
        DispatcherService = dispatcherService;
        SessionProvider = sessionProvider;
        SelectionSource = elementSelectionSource;
        Initialize();
    }

    public virtual bool CanExecute(object parameter)
    {
        try
        {
            if (!FilingContext.Value.IsConnected)
                return false;

            // Only the first selected element that implements IFileable is considered, and any
            // other selected items are ignored.
            var element = SelectionSource.SelectedElements.OfType<IFileable>().FirstOrDefault();
            if (element is null)
                return false;

            var searchCategories = FilingContext.Value.SearchCategories;
            // Example with SearchCategoryName "braravio.message.from": a category named
            // "braraVio.Message.From" with type "braraVio.Message" matches an element of type
            // "braraVio.Appointment", because both types are in the list. If the element's type is
            // "braravio.message", the match fails.
            return searchCategories.Any(x => FilterByCategory(x, element));
        }
        catch (Exception)
        {
            // silently ignore all errors
            return false;
        }
    }

    public virtual void Execute(object parameter)
    {
        try
        {
            // The session connection is checked again here instead of relying on IsConnected, and
            // the user is told when the check fails.
            if (!SessionProvider.CheckConnection())
            {
                MessageBox.Show(ResourcesDecoder.NoConnectionOld, ResourcesDecoder.ApplicationName, MessageBoxButton.OK, MessageBoxImage.Error);
                return;
            }

            // First throws if the selection or the categories changed after CanExecute; the catch
            // below turns that into no action.
            var element = SelectionSource.SelectedElements.OfType<IFileable>().First();
            FilingContext.Value.SearchCategories.First(x => FilterByCategory(x, element)).SearchCommand.Execute(parameter);
        }
        catch (Exception)
        {
            // silently ignore all errors
        }
    }

    public void Initialize()
    {
        try
        {
            FilingContext.Value.SearchCategories.CollectionChanged += OnSearchCategoryCollectionChanged;
            // Both the category collection and the selection feed into CanExecute, so one handler
            // serves both events. If the context cannot be created, the exception is swallowed and
            // CanExecuteChanged is never raised.
            SelectionSource.SelectionChanged += OnSearchCategoryCollectionChanged;
        }
        catch (Exception)
        {
            // silently ignore all errors
        }
    }

    protected virtual void OnSearchCategoryCollectionChanged(object sender, EventArgs e)
    {
        try
        {
            OnCanExecuteChanged(EventArgs.Empty);
        }
        catch (Exception)
        {
            // silently ignore all errors
        }
    }

    protected virtual void OnCanExecuteChanged(EventArgs e) => CanExecuteChanged?.Invoke(this, e);

    /// <summary>
    /// Name match ignores case, so "braravio.message.from" also matches "braraVio.Message.From";
    /// both type names must then be supported.
    /// </summary>
    private bool FilterByCategory(ISearchCategoryContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, Models.DTO.Results.ItemCollectionChangedEventArgs> x, IFileable element) =>
        string.Compare(x.Name, SearchCategoryName, StringComparison.OrdinalIgnoreCase) is 0 && ContainsSupportedDataType(x.Category.TypeName, element.DataType);

    /// <summary>
    /// Membership is exact and case-sensitive; "braraVio.Message" passes and "braravio.message"
    /// fails.
    /// </summary>
    private bool ContainsSupportedDataType(params string[] types) => types.All(s => _supportedDataTypes.Contains(s));
}
