/*
 * Serializable data classes that describe exclusions: a list of tables, each with its own
 * exclusion flag, a name and a list of columns that carry their own name and exclusion flag.
 */
using System;
using System.Collections.Generic;

namespace braraVio.Search.Config
{
    [Serializable]
    public class AdminExclusion
    {
        public List<TableExclusion> TablesExclusions { get; set; } = new List<TableExclusion>();
    }

    [Serializable]
    public class TableExclusion
    {
        public bool Exclude { get; set; }
        public string Name { get; set; }
        public List<ColumnExclusion> ColumnExclusions { get; set; } = new List<ColumnExclusion>();
    }

    [Serializable]
    public class ColumnExclusion
    {
        public string Name { get; set; }
        public bool Exclude { get; set; }
    }
}
