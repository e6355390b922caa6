/*
 * Registers the filing and selection context types with the dependency container, mostly as
 * transient, so each resolution builds a fresh step, tracker or selection object. FilingContext is
 * a single singleton reached through three registrations: its own type, IFilingContext and
 * IStepComposer. The error context and the context factory are registered alongside them.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.Models.DTO.Results;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
using braraVio.Outlook.Synchronisation.UIInfrastructure.ViewModels.Contexts;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Installers
{
    public static class ContextsInstaller
    {
        public static IServiceCollection ContextsInstall(this IServiceCollection services)
        {
            // The interface entries forward through factory lambdas to the registered
            // FilingContext instead of mapping each interface to FilingContext, which would build
            // a separate instance per interface. Both IStepComposer entries end at that same
            // object, the second by way of the IFilingContext forwarding. Resolving one
            // IStepComposer returns the later entry, and enumerating all IStepComposer services
            // yields the instance twice.
            return services

                .AddTransient<ISelectionTracker<GroupInfo, SearchConfiguration, ImportConfiguration>, SelectionTracker>()

                .AddTransient<ITableSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration>, TableSelectionStep>()

                .AddTransient<ITableSelection<SearchConfiguration, ImportConfiguration>, TableSelection>()

                .AddTransient<ISearchCategoryContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs>, SearchCategoryContext>()
                
                .AddTransient<IRootSeletion<GroupInfo>, RootSeletion>()
                
                .AddTransient<IRootSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration>, RootSelectionStep>()

                .AddTransient<IRecordSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration>, RecordSelectionStep>()

                .AddTransient<IRecordSelection<GroupInfo>, RecordSelection>()
                
                .AddTransient<IFilingObserver, FilingObserver>()

                .AddTransient<IFilingFinalizer<GroupInfo, SearchConfiguration, ImportConfiguration>, FilingFinalizer>()

                .AddSingleton<FilingContext>()

                .AddSingleton<IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs>>(sp => sp.GetRequiredService<FilingContext>())

                .AddSingleton<IStepComposer>(sp => sp.GetRequiredService<FilingContext>())

                .AddSingleton<IStepComposer>(sp => (IStepComposer)sp.GetRequiredService<IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs>>())

                .AddTransient<IErrorContext, ErrorContext>()

                .AddSingleton<IContextFactory<GroupInfo, SearchConfiguration, ImportConfiguration>, ContextFactory>();
        }
    }
}
