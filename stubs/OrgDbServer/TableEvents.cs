// Stand-in for the OrgDb table's change event (TableEventsDisp.Changed) and for what a document
// tells of itself beyond its name and content: the field and table it belongs to, and its dates.
// A move of the table's cursor is told as a change of the selection.
using System;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;

namespace braraVio.Interop.DbServer
{
    internal sealed partial class TableImpl
    {
        private TableEventsDisp_ChangedEventHandler _changed;

        event TableEventsDisp_ChangedEventHandler TableEventsDisp_Event.Changed { add => _changed += value; remove => _changed -= value; }

        internal void NotifySelection() => _changed?.Invoke(OrgDbTableChangedEnum.ORGDB_TC_SELECTION);

        // Whether the table is the master of a relation.
        bool _Table.DetailTables => DetailRelations.Count > 0;
    }

    // A document cell may carry its dates: <value field="Doc" type="document" name="a.pdf" created="2024-05-02T09:30:00" modified="...">.
    internal sealed partial class DocumentImpl
    {
        internal Field Owner { get; set; }
        internal XElement Cell { get; set; }

        Field Document.Field => Owner;
        DateTime Document.CreationTime => Date("created");
        DateTime Document.ModificationTime => Date("modified");

        private DateTime Date(string attribute)
        {
            var value = (string)Cell?.Attribute(attribute);
            return value == null ? default : DateTime.Parse(value, CultureInfo.InvariantCulture);
        }
    }
}
