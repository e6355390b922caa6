/*
 * Pairs a search category with the filing context and builds one search command from them and the
 * given selection sources; the category's text, image and name are read from it on each access.
 */
using System.Collections.Generic;
using braraVio.ePost.Contracts;
using braraVio.ePost.Filing.Commands;
using braraVio.ePost.Filing.Models;
using braraVio.ePost.Filing.Models.Serialization;

namespace braraVio.ePost.Filing.Contexts
{
    public sealed class SearchCategoryContext
    {
        public SearchCategoryContext(SearchCategory category, FilingContext context, IEnumerable<IElementSelectionSource> selectionSources)
        {
            Category = category;
            FilingContext = context;
            // The command is built once here, so assigning Category or FilingContext later leaves
            // it searching with the original values.
            SearchCommand = new SearchCommand(category, context, selectionSources);
        }
        public SearchCategory Category { get; set; }
        public FilingContext FilingContext { get; set; }
        public SearchCommand SearchCommand { get; set; }
        public string Text => Category.Text;
        public string Image => Category.Image;
        public string Name => Category.Name;
    }
}
