/*
 * Binds one search category to a filing context and builds the search command that runs for it.
 * The factory passed to the constructor is kept only so Init can resolve a search command. Init
 * stores the category and the filing context and hands both, with the selection sources, to that
 * command. Text, Image and Name read straight through to the stored category, so Init must run
 * before any of them is read.
 */
namespace braraVio.Outlook.Synchronisation.UIInfrastructure.ViewModels.Contexts
{
    #region Using Directives

    using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
    using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
    using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Selections;
    using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Filing;
    using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
    using braraVio.Outlook.Synchronisation.Models.DTO.Results;
    using System.Collections.Generic;

    #endregion

    /// <summary>
    /// Represents an implementation of the <see cref="ISearchCategoryContext{TSearchCategory,TSearchConfiguration,TImportConfiguration,TSearchResult,TOccurrence}"/> interface.
    /// </summary>
    internal sealed class SearchCategoryContext : ISearchCategoryContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs>
    {
        /// <summary>
        /// Refers to instances of other than this type.
        /// </summary>
        private readonly IInstanceFactory _factory;

        public SearchCategoryContext(IInstanceFactory factory)
        {
            // The factory is not used until Init, which asks it for a new search command on every
            // call.
            _factory = factory;
        }

        /// <inheritdoc />
        public void Init(
            SearchCategory category,
            IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs> filingContext,
            IEnumerable<IElementSelectionSource> selectionSources)
        {
            Category = category;
            FilingContext = filingContext;

            // Each Init call resolves a new command, so calling Init again replaces SearchCommand
            // rather than reinitialising the old one.
            var command = _factory.Create<ISearchCommand<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs>>();
            command.Init(filingContext, selectionSources, category);
            // The command is assigned only after its own Init has run, so SearchCommand is not set
            // to a command that has not been initialised.
            SearchCommand = command;
        }

        /// <inheritdoc />
        public SearchCategory Category { get; set; }

        /// <inheritdoc />
        public IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs> FilingContext { get; set; }

        /// <inheritdoc />
        public ISearchCommand<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs> SearchCommand { get; set; }

        /// <inheritdoc />
        public string Text
        {
            get
            {
                // Reads straight through to Category, which stays null until Init runs; reading
                // this before then throws a NullReferenceException, and Image and Name behave the
                // same way.
                return Category.Text;
            }
        }

        /// <inheritdoc />
        public string Image
        {
            get
            {
                return Category.Image;
            }
        }

        /// <inheritdoc />
        public string Name
        {
            get
            {
                return Category.Name;
            }
        }
    }
}
