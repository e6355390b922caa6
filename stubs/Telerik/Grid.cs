// Stand-in for Telerik RadGrid (Telerik.Web.UI RadGrid, GridTableView, the grid items, columns and
// event arguments): a plain WebControl that renders an HTML table. It binds its data source (a
// DataTable, DataView or list) through NeedDataSource when nothing bound it in the request,
// generates a bound column per data column (raising ColumnCreated) unless columns are declared,
// makes one item per row (raising ItemDataBound) and keeps the items' data keys, texts and the
// selection in the view state. A click on a row posts it back: the row is selected and
// ItemCommand ("RowClick") and SelectedIndexChanged are raised. A button column's link in a row
// posts its command name back, which raises ItemCommand with that name for the row. Declared
// columns come before the generated ones.
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Telerik.Web.UI
{
    public enum GridItemType
    {
        Header,
        Item,
        AlternatingItem,
        EditFormItem
    }

    public class GridTableItemStyle : TableItemStyle
    {
    }

    public class GridColumn
    {
        public string HeaderText { get; set; }

        public string HeaderImageUrl { get; set; }

        public string UniqueName { get; set; }

        public bool Visible { get; set; } = true;

        public virtual string ColumnType => GetType().Name;

        public GridTableItemStyle HeaderStyle { get; } = new GridTableItemStyle();

        public GridTableItemStyle ItemStyle { get; } = new GridTableItemStyle();

        internal virtual string Text(object dataItem) => string.Empty;

        internal virtual string Cell(RadGrid grid, int itemIndex, object dataItem) => Text(dataItem);
    }

    public class GridButtonColumn : GridColumn
    {
        public string CommandName { get; set; }

        public new string Text { get; set; }

        /// <summary>A link that posts the command back for its row (and not the row click as well).</summary>
        internal override string Cell(RadGrid grid, int itemIndex, object dataItem) =>
            "<a href=\"#\" onclick=\"" + System.Web.HttpUtility.HtmlAttributeEncode(grid.Page.ClientScript.GetPostBackEventReference(grid, CommandName + "$" + itemIndex))
            + "; event.stopPropagation(); return false;\">" + System.Web.HttpUtility.HtmlEncode(Text) + "</a>";
    }

    public class GridBoundColumn : GridColumn
    {
        public string DataField { get; set; }

        public string DataFormatString { get; set; }

        internal override string Text(object dataItem)
        {
            var value = DataBinder.GetPropertyValue(dataItem, DataField);
            return string.IsNullOrEmpty(DataFormatString) ? Convert.ToString(value) : string.Format(DataFormatString, value);
        }
    }

    /// <summary>
    /// This stub renders the bound value as text (True or False); RadGrid shows a check box for it.
    /// </summary>
    public class GridCheckBoxColumn : GridBoundColumn
    {
    }

    public class GridItem : TableRow
    {
        internal GridItem(RadGrid owner, int itemIndex, GridItemType itemType)
        {
            Owner = owner;
            ItemIndex = itemIndex;
            ItemType = itemType;
        }

        internal RadGrid Owner { get; }

        internal Dictionary<string, object> DataKeyValues { get; } = new Dictionary<string, object>();

        public int ItemIndex { get; }

        public GridItemType ItemType { get; }

        /// <summary>The row bound to the item; Nothing for an item restored on a postback.</summary>
        public object DataItem { get; internal set; }

        public bool Selected
        {
            get => Owner.SelectedIndexes.Contains(ItemIndex.ToString());
            set
            {
                var key = ItemIndex.ToString();
                if (value && !Owner.SelectedIndexes.Contains(key))
                {
                    if (!Owner.AllowMultiRowSelection) Owner.SelectedIndexes.Clear();
                    Owner.SelectedIndexes.Add(key);
                }
                if (!value) Owner.SelectedIndexes.Remove(key);
            }
        }
    }

    public class GridEditableItem : GridItem
    {
        internal GridEditableItem(RadGrid owner, int itemIndex, GridItemType itemType) : base(owner, itemIndex, itemType) { }

        public object GetDataKeyValue(string keyName) => DataKeyValues.TryGetValue(keyName, out var value) ? value : null;
    }

    public class GridDataItem : GridEditableItem
    {
        internal GridDataItem(RadGrid owner, int itemIndex, GridItemType itemType) : base(owner, itemIndex, itemType) { }
    }

    [ParseChildren(true)]
    public class GridTableView
    {
        public List<GridDataItem> Items { get; } = new List<GridDataItem>();

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public List<GridColumn> Columns { get; } = new List<GridColumn>();

        public bool AutoGenerateColumns { get; set; } = true;

        /// <summary>Names of the data fields that each item keeps and answers by GetDataKeyValue.</summary>
        [System.ComponentModel.TypeConverter(typeof(StringArrayConverter))]
        public string[] DataKeyNames { get; set; } = new string[0];

        public GridDataItem FindItemByKeyValue(string keyName, object keyValue) => Items.FirstOrDefault(i => Equals(i.GetDataKeyValue(keyName), keyValue));

        /// <summary>A row filter in DataView syntax, applied to a table data source.</summary>
        public string FilterExpression { get; set; }
    }

    public class GridNeedDataSourceEventArgs : EventArgs
    {
    }

    public class GridItemEventArgs : EventArgs
    {
        public GridItemEventArgs(GridItem item) { Item = item; }

        public GridItem Item { get; }
    }

    public class GridCommandEventArgs : EventArgs
    {
        public GridCommandEventArgs(GridItem item, string commandName, object commandArgument)
        {
            Item = item;
            CommandName = commandName;
            CommandArgument = commandArgument;
        }

        public GridItem Item { get; }

        public string CommandName { get; }

        public object CommandArgument { get; }
    }

    public class GridPageChangedEventArgs : EventArgs
    {
    }

    public class GridColumnCreatedEventArgs : EventArgs
    {
        public GridColumnCreatedEventArgs(GridColumn column) { Column = column; }

        public GridColumn Column { get; }
    }

    [ParseChildren(true)]
    [PersistChildren(false)]
    public class RadGrid : WebControl, IPostBackEventHandler
    {
        private bool _bound;
        private List<string> _selectedIndexes = new List<string>();

        public RadGrid() : base(HtmlTextWriterTag.Table) { }

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public GridTableView MasterTableView { get; } = new GridTableView();

        public object DataSource { get; set; }

        public bool AllowMultiRowSelection { get; set; }

        public bool AutoGenerateColumns
        {
            get => MasterTableView.AutoGenerateColumns;
            set => MasterTableView.AutoGenerateColumns = value;
        }

        public List<GridDataItem> Items => MasterTableView.Items;

        public List<string> SelectedIndexes => _selectedIndexes;

        public List<GridDataItem> SelectedItems => Items.Where(i => i.Selected).ToList();

        /// <summary>The first data key of the first selected item.</summary>
        public object SelectedValue => MasterTableView.DataKeyNames.Length == 0 ? null : SelectedItems.FirstOrDefault()?.GetDataKeyValue(MasterTableView.DataKeyNames[0]);

        private List<GridColumn> _columns = new List<GridColumn>();

        public event EventHandler<GridNeedDataSourceEventArgs> NeedDataSource;
        public event EventHandler<GridItemEventArgs> ItemDataBound;
        public event EventHandler<GridCommandEventArgs> ItemCommand;
        public event EventHandler<GridColumnCreatedEventArgs> ColumnCreated;
        /// <summary>
        /// This event is declared only: this grid has no paging and never raises it, while RadGrid
        /// raises it when the page index changes.
        /// </summary>
        public event EventHandler<GridPageChangedEventArgs> PageIndexChanged;
        public event EventHandler SelectedIndexChanged;
        public event EventHandler DataBound;

        public void Rebind()
        {
            NeedDataSource?.Invoke(this, new GridNeedDataSourceEventArgs());
            DataBind();
        }

        protected override void OnDataBinding(EventArgs e)
        {
            base.OnDataBinding(e);
            _bound = true;
            Items.Clear();
            if (DataSource == null) return;
            var rows = Rows().ToList();
            _columns = MasterTableView.AutoGenerateColumns ? MasterTableView.Columns.Concat(GenerateColumns(rows)).ToList() : MasterTableView.Columns;
            for (var i = 0; i < rows.Count; i++)
            {
                // Items get no CSS class here, while RadGrid marks them with rgRow and rgAltRow.
                var item = new GridDataItem(this, i, i % 2 == 0 ? GridItemType.Item : GridItemType.AlternatingItem) { DataItem = rows[i] };
                foreach (var key in MasterTableView.DataKeyNames) item.DataKeyValues[key] = DataBinder.GetPropertyValue(rows[i], key);
                foreach (var column in _columns) item.Cells.Add(new TableCell { Text = column.Cell(this, i, rows[i]), Visible = column.Visible });
                Items.Add(item);
                ItemDataBound?.Invoke(this, new GridItemEventArgs(item));
            }
            DataBound?.Invoke(this, EventArgs.Empty);
        }

        private IEnumerable<object> Rows()
        {
            if (DataSource is DataTable table)
            {
                // The filter is used only for a DataTable source, and other sources are bound
                // unfiltered here, whereas RadGrid filters them as well.
                return new DataView(table) { RowFilter = MasterTableView.FilterExpression ?? string.Empty }.Cast<object>();
            }
            return RadListControlBase<RadListBoxItem>.DataRows(DataSource).Cast<object>();
        }

        private List<GridColumn> GenerateColumns(List<object> rows)
        {
            IEnumerable<(string Name, Type Type)> fields;
            if (DataSource is DataTable table)
            {
                fields = table.Columns.Cast<DataColumn>().Select(c => (c.ColumnName, c.DataType));
            }
            else if (rows.Count > 0)
            {
                fields = System.ComponentModel.TypeDescriptor.GetProperties(rows[0]).Cast<System.ComponentModel.PropertyDescriptor>().Select(p => (p.Name, p.PropertyType));
            }
            else
            {
                fields = Enumerable.Empty<(string, Type)>();
            }
            var columns = new List<GridColumn>();
            foreach (var field in fields)
            {
                var column = field.Type == typeof(bool) ? new GridCheckBoxColumn() : new GridBoundColumn();
                column.DataField = column.HeaderText = column.UniqueName = field.Name;
                columns.Add(column);
                ColumnCreated?.Invoke(this, new GridColumnCreatedEventArgs(column));
            }
            return columns;
        }

        /// <summary>Binds before the PreRender event, so that its handlers find the items.</summary>
        protected override void OnPreRender(EventArgs e)
        {
            if (!_bound && Items.Count == 0) Rebind();
            base.OnPreRender(e);
        }

        protected override object SaveViewState()
        {
            return new object[]
            {
                base.SaveViewState(),
                _selectedIndexes.ToArray(),
                _columns.Select(c => new object[] { c.HeaderText, c.Visible }).ToArray(),
                Items.Select(i => new object[]
                {
                    i.ItemType,
                    i.DataKeyValues.Select(k => new Pair(k.Key, k.Value)).ToArray(),
                    i.Cells.Cast<TableCell>().Select(c => c.Text).ToArray()
                }).ToArray()
            };
        }

        /// <summary>Restores the items of the last rendering (keys and texts, without their data items).</summary>
        protected override void LoadViewState(object savedState)
        {
            var state = (object[])savedState;
            base.LoadViewState(state[0]);
            _selectedIndexes = ((string[])state[1]).ToList();
            _columns = ((object[])state[2]).Cast<object[]>().Select(c => (GridColumn)new GridBoundColumn { HeaderText = (string)c[0], Visible = (bool)c[1] }).ToList();
            Items.Clear();
            foreach (object[] saved in (object[])state[3])
            {
                var item = new GridDataItem(this, Items.Count, (GridItemType)saved[0]);
                foreach (Pair key in (Pair[])saved[1]) item.DataKeyValues[(string)key.First] = key.Second;
                for (var c = 0; c < _columns.Count; c++) item.Cells.Add(new TableCell { Text = ((string[])saved[2])[c], Visible = _columns[c].Visible });
                Items.Add(item);
            }
        }

        /// <summary>The posted "command$index" names the command and the row (RowClick, or a button column's command name).</summary>
        public void RaisePostBackEvent(string eventArgument)
        {
            var separator = eventArgument.LastIndexOf('$');
            if (separator < 0) return;
            var command = eventArgument.Substring(0, separator);
            var item = Items[int.Parse(eventArgument.Substring(separator + 1))];
            if (command != "RowClick")
            {
                ItemCommand?.Invoke(this, new GridCommandEventArgs(item, command, string.Empty));
                return;
            }
            item.Selected = true;
            ItemCommand?.Invoke(this, new GridCommandEventArgs(item, "RowClick", item.ItemIndex));
            SelectedIndexChanged?.Invoke(this, EventArgs.Empty);
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            writer.RenderBeginTag(HtmlTextWriterTag.Tr);
            foreach (var column in _columns.Where(c => c.Visible))
            {
                column.HeaderStyle.AddAttributesToRender(writer);
                writer.RenderBeginTag(HtmlTextWriterTag.Th);
                // Only the header text is written, so HeaderImageUrl is never shown here, while
                // RadGrid shows that image in the header cell.
                writer.Write(column.HeaderText);
                writer.RenderEndTag();
            }
            writer.RenderEndTag();
            foreach (var item in Items)
            {
                // Every row posts back on click here; RadGrid does so only when
                // ClientSettings.EnablePostBackOnRowClick is set, which it is not by default.
                item.Attributes["onclick"] = Page.ClientScript.GetPostBackEventReference(this, "RowClick$" + item.ItemIndex);
                // The class is "selected" here, where RadGrid's skins mark a selected row with
                // rgSelectedRow.
                if (item.Selected) item.CssClass = "selected";
                item.RenderControl(writer);
            }
        }
    }

    public class StringArrayConverter : System.ComponentModel.TypeConverter
    {
        public override bool CanConvertFrom(System.ComponentModel.ITypeDescriptorContext context, Type sourceType) => sourceType == typeof(string);

        public override object ConvertFrom(System.ComponentModel.ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value) =>
            ((string)value).Split(',').Select(s => s.Trim()).Where(s => s.Length > 0).ToArray();
    }
}
