/*
 * Provides the shared base for Outlook-backed fileable items. Each instance holds a per-instance
 * table of response factories keyed by field name, an organisation id and table name pair, a
 * recurrence flag and a cache of mapped item rows. The derived classes shown fill Responses in
 * BeginQuery and empty it in EndQuery, and they answer Query and RespondsTo from that table.
 * RetrieveOlItems and GetCurrentFolder have do-nothing defaults, so a subtype only overrides them
 * when it can map items or locate a folder.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Media;

using Microsoft.Office.Interop.Outlook;

using braraVio.ePost.Contracts;

namespace braraVio.Outlook.Connector
{
    public abstract class BaseFileable : ePost.Filing.IFileable
    {
        protected BaseFileable()
        {
            // Responses has only a getter, so it is created once here, and subclasses add to and
            // clear this same dictionary rather than replacing it.
            Responses = new Dictionary<string, Func<object>>();
            _olItems = new List<object[]>();
            // Both organisation fields start null, and subclasses set them only when the item
            // carries the matching values.
            OrgId = null;
            OrgTableName = null;
        }

        public string OrgId { get; set; }
        public string OrgTableName { get; set; }
        public bool IsRecurring { get; set; }

        /// <summary>
        /// For Multi line selections, this caches the selected elements.
        /// </summary>
        protected List<object[]> _olItems;

        public List<object[]> OlItems
        {
            get => _olItems;
        }

        /// <summary>
        /// The default finishes at once without adding anything, so OlItems stays empty for
        /// subtypes that do not override it.
        /// </summary>
        public virtual Task RetrieveOlItems(string[,] fieldMappings, CancellationToken token)
        {
            return Task.CompletedTask;
        }

        /// <summary>
        /// Null is the default result for items that cannot report a containing folder.
        /// </summary>
        public virtual Folder GetCurrentFolder()
        {
            return null;
        }

        /// <summary>
        /// The current query responses, keyed by lower-case field name.
        /// </summary>
        public Dictionary<string, Func<object>> Responses { get; }

        public abstract string DataType { get; }

        public abstract ImageSource Image { get; }

        public abstract string Text { get; }

        public abstract void BeginQuery();

        public abstract void EndQuery();

        public abstract object Query(string key);

        public abstract object Query(string key, int index);

        public abstract bool RespondsTo(string key);
    }
}
