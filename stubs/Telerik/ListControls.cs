// Stand-in for Telerik RadControls' list controls (Telerik.Web.UI RadComboBox, RadListBox and their
// items): plain WebControls. The items are kept in the view state; the combo box renders an HTML
// select (an input with a datalist when it takes custom text), the list box a select or check boxes;
// a posted value selects its item and raises SelectedIndexChanged. Binding again keeps the selected
// index while the new items reach it.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Telerik.Web.UI
{
    public abstract class RadListItemBase
    {
        private string _value;

        protected RadListItemBase() { }

        protected RadListItemBase(string text) { Text = text; }

        protected RadListItemBase(string text, string value) { Text = text; _value = value; }

        public string Text { get; set; } = string.Empty;

        /// <summary>An item given no value has its text as value, as a ListItem has.</summary>
        public string Value { get => _value ?? Text; set => _value = value; }

        public bool Selected { get; set; }

        public bool Checked { get; set; }

        /// <summary>The value of the list's DataKeyField in the row the item was bound to.</summary>
        public object DataKey { get; set; }

        /// <summary>The item's position in its list.</summary>
        public int Index { get; internal set; }
    }

    public class RadComboBoxItem : RadListItemBase
    {
        public RadComboBoxItem() { }
        public RadComboBoxItem(string text) : base(text) { }
        public RadComboBoxItem(string text, string value) : base(text, value) { }
    }

    public class RadListBoxItem : RadListItemBase
    {
        public RadListBoxItem() { }
        public RadListBoxItem(string text) : base(text) { }
        public RadListBoxItem(string text, string value) : base(text, value) { }
    }

    public class RadComboBoxSelectedIndexChangedEventArgs : EventArgs
    {
        public RadComboBoxSelectedIndexChangedEventArgs(string text, string value, string oldValue)
        {
            Text = text;
            Value = value;
            OldValue = oldValue;
        }

        public string Text { get; }
        public string Value { get; }
        public string OldValue { get; }
    }

    /// <summary>The items, selection, data binding, view state and postback that both list controls share.</summary>
    [ParseChildren(true)]
    [PersistChildren(false)]
    public abstract class RadListControlBase<TItem> : WebControl, IPostBackDataHandler where TItem : RadListItemBase, new()
    {
        private readonly List<TItem> _items = new List<TItem>();

        protected RadListControlBase(HtmlTextWriterTag tag) : base(tag) { }

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public List<TItem> Items
        {
            get
            {
                for (var i = 0; i < _items.Count; i++) _items[i].Index = i;
                return _items;
            }
        }

        public bool AutoPostBack { get; set; }

        public object DataSource { get; set; }

        public string DataTextField { get; set; }

        public string DataValueField { get; set; }

        public string DataKeyField { get; set; }

        public int SelectedIndex
        {
            get => _items.FindIndex(i => i.Selected);
            set
            {
                for (var i = 0; i < _items.Count; i++) _items[i].Selected = i == value;
            }
        }

        public TItem SelectedItem => SelectedIndex < 0 ? null : _items[SelectedIndex];

        public string SelectedValue
        {
            get => SelectedItem?.Value ?? string.Empty;
            set => SelectedIndex = _items.FindIndex(i => i.Value == value);
        }

        public TItem FindItemByValue(string value) => Items.FirstOrDefault(i => i.Value == value);

        public TItem FindItemByText(string text) => Items.FirstOrDefault(i => i.Text == text);

        public void ClearSelection() => _items.ForEach(i => i.Selected = false);

        public event EventHandler DataBound;

        protected override void OnDataBinding(EventArgs e)
        {
            base.OnDataBinding(e);
            if (DataSource == null) return;
            var selected = SelectedIndex;
            _items.Clear();
            foreach (var row in DataRows(DataSource))
            {
                var text = Convert.ToString(string.IsNullOrEmpty(DataTextField) ? row : DataBinder.GetPropertyValue(row, DataTextField));
                var value = string.IsNullOrEmpty(DataValueField) ? text : Convert.ToString(DataBinder.GetPropertyValue(row, DataValueField));
                _items.Add(new TItem { Text = text, Value = value, DataKey = string.IsNullOrEmpty(DataKeyField) ? null : DataBinder.GetPropertyValue(row, DataKeyField) });
            }
            if (selected < _items.Count) SelectedIndex = selected;
            DataBound?.Invoke(this, EventArgs.Empty);
        }

        internal static IEnumerable DataRows(object source)
        {
            if (source is System.Data.DataTable table) return table.DefaultView;
            if (source is System.Data.DataSet set) return set.Tables[0].DefaultView;
            return (IEnumerable)source;
        }

        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            Page?.RegisterRequiresPostBack(this);
        }

        protected override object SaveViewState()
        {
            return new object[]
            {
                base.SaveViewState(),
                _items.Select(i => new[] { i.Text, i.Value, i.Selected ? "1" : "", i.Checked ? "1" : "", Convert.ToString(i.DataKey) }).ToArray()
            };
        }

        protected override void LoadViewState(object savedState)
        {
            var state = (object[])savedState;
            base.LoadViewState(state[0]);
            _items.Clear();
            foreach (var item in (string[][])state[1])
            {
                _items.Add(new TItem { Text = item[0], Value = item[1], Selected = item[2] == "1", Checked = item[3] == "1", DataKey = item[4] });
            }
        }

        public bool LoadPostData(string postDataKey, NameValueCollection postCollection) => LoadPosted(postDataKey, postCollection);

        public void RaisePostDataChangedEvent() => OnPostedSelectionChanged();

        protected abstract bool LoadPosted(string postDataKey, NameValueCollection postCollection);

        protected abstract void OnPostedSelectionChanged();

        protected void RenderOptions(HtmlTextWriter writer)
        {
            foreach (var item in _items)
            {
                writer.AddAttribute(HtmlTextWriterAttribute.Value, item.Value);
                if (item.Selected) writer.AddAttribute(HtmlTextWriterAttribute.Selected, "selected");
                writer.RenderBeginTag(HtmlTextWriterTag.Option);
                writer.WriteEncodedText(item.Text);
                writer.RenderEndTag();
            }
        }

        protected void AddPostBackOnChange()
        {
            if (AutoPostBack && Page != null) Attributes["onchange"] = Page.ClientScript.GetPostBackEventReference(this, string.Empty);
        }
    }

    public class RadComboBox : RadListControlBase<RadComboBoxItem>
    {
        private string _text;

        public RadComboBox() : base(HtmlTextWriterTag.Select) { }

        /// <summary>The text of the box: the custom text posted, else the selected item's text.</summary>
        public string Text
        {
            get => _text ?? SelectedItem?.Text ?? string.Empty;
            set => _text = value;
        }

        public bool AllowCustomText { get; set; }

        /// <summary>
        /// Stored but read nowhere in this stub: no item is highlighted while the user types, as
        /// Telerik's combo box does when this is set.
        /// </summary>
        public bool MarkFirstMatch { get; set; }

        /// <summary>
        /// Stored but read nowhere in this stub; Telerik's combo box uses it to keep its drop-down
        /// inside the visible screen, and no drop-down is drawn here.
        /// </summary>
        public bool EnableScreenBoundaryDetection { get; set; }

        public event EventHandler<RadComboBoxSelectedIndexChangedEventArgs> SelectedIndexChanged;

        private RadComboBoxSelectedIndexChangedEventArgs _change;

        protected override bool LoadPosted(string postDataKey, NameValueCollection postCollection)
        {
            var posted = postCollection[postDataKey];
            if (posted == null) return false;
            var oldText = Text;
            var oldValue = SelectedValue;
            var index = Items.FindIndex(i => (AllowCustomText ? i.Text : i.Value) == posted);
            SelectedIndex = index;
            _text = index < 0 && AllowCustomText ? posted : null;
            if (Text == oldText && SelectedValue == oldValue) return false;
            _change = new RadComboBoxSelectedIndexChangedEventArgs(Text, SelectedValue, oldValue);
            return true;
        }

        protected override void OnPostedSelectionChanged() => SelectedIndexChanged?.Invoke(this, _change);

        protected override HtmlTextWriterTag TagKey => AllowCustomText ? HtmlTextWriterTag.Input : HtmlTextWriterTag.Select;

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            AddPostBackOnChange();
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID);
            if (AllowCustomText)
            {
                writer.AddAttribute(HtmlTextWriterAttribute.Type, "text");
                writer.AddAttribute(HtmlTextWriterAttribute.Value, Text);
                writer.AddAttribute("list", ClientID + "_items");
            }
            base.AddAttributesToRender(writer);
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            if (!AllowCustomText) RenderOptions(writer);
        }

        public override void RenderEndTag(HtmlTextWriter writer)
        {
            base.RenderEndTag(writer);
            if (!AllowCustomText) return;
            writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID + "_items");
            writer.RenderBeginTag("datalist");
            RenderOptions(writer);
            writer.RenderEndTag();
        }
    }

    public class RadListBox : RadListControlBase<RadListBoxItem>
    {
        public RadListBox() : base(HtmlTextWriterTag.Select) { }

        public bool CheckBoxes { get; set; }

        public IList<RadListBoxItem> SelectedItems => Items.Where(i => i.Selected).ToList();

        public IList<RadListBoxItem> CheckedItems => Items.Where(i => i.Checked).ToList();

        public void ClearChecked() => Items.ForEach(i => i.Checked = false);

        public event EventHandler SelectedIndexChanged;

        protected override bool LoadPosted(string postDataKey, NameValueCollection postCollection)
        {
            if (CheckBoxes)
            {
                var checkedValues = postCollection.GetValues(postDataKey + "$checked") ?? new string[0];
                Items.ForEach(i => i.Checked = checkedValues.Contains(i.Value));
            }
            var posted = postCollection.GetValues(postDataKey) ?? new string[0];
            var before = string.Join("\n", SelectedItems.Select(i => i.Value));
            Items.ForEach(i => i.Selected = posted.Contains(i.Value));
            return before != string.Join("\n", SelectedItems.Select(i => i.Value));
        }

        protected override void OnPostedSelectionChanged() => SelectedIndexChanged?.Invoke(this, EventArgs.Empty);

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            AddPostBackOnChange();
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID);
            writer.AddAttribute(HtmlTextWriterAttribute.Size, Math.Max(2, Items.Count).ToString());
            base.AddAttributesToRender(writer);
        }

        protected override void RenderContents(HtmlTextWriter writer) => RenderOptions(writer);

        public override void RenderEndTag(HtmlTextWriter writer)
        {
            base.RenderEndTag(writer);
            if (!CheckBoxes) return;
            foreach (var item in Items)
            {
                writer.AddAttribute(HtmlTextWriterAttribute.Type, "checkbox");
                writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID + "$checked");
                writer.AddAttribute(HtmlTextWriterAttribute.Value, item.Value);
                if (item.Checked) writer.AddAttribute(HtmlTextWriterAttribute.Checked, "checked");
                writer.RenderBeginTag(HtmlTextWriterTag.Input);
                writer.RenderEndTag();
                writer.WriteEncodedText(item.Text);
                writer.WriteBreak();
            }
        }
    }
}
