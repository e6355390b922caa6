// Stand-in for Telerik RadControls' navigation controls (Telerik.Web.UI RadMenu, RadContextMenu,
// RadToolBar, RadTabStrip, RadMultiPage, RadPageView, RadPanelBar, RadTreeView and their items):
// plain WebControls. Menus, tool bars and panel bars render lists of links that post their item
// back to raise the click event; a context menu renders hidden, with the client ids of its targets,
// and a script of the page shows it at the pointer on a right-click of a target until the next click; tabs
// switch their page views in the browser; the tree view renders its bound rows as nested lists.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Telerik.Web.UI
{
    /// <summary>Items that are controls of their owner as well (templates and posted ids work on them).</summary>
    public class ControlItemCollection<T> : Collection<T> where T : Control
    {
        private readonly Control _owner;

        public ControlItemCollection(Control owner) { _owner = owner; }

        protected override void InsertItem(int index, T item)
        {
            base.InsertItem(index, item);
            _owner.Controls.Add(item);
        }

        protected override void RemoveItem(int index)
        {
            _owner.Controls.Remove(this[index]);
            base.RemoveItem(index);
        }

        protected override void ClearItems()
        {
            foreach (var item in this) _owner.Controls.Remove(item);
            base.ClearItems();
        }
    }

    /// <summary>
    /// An item keeps no view state: 076 builds some menus anew on each request (the document
    /// button's), and Mono would load the attributes of the request before over the new ones.
    /// </summary>
    public class RadMenuItem : WebControl
    {
        public RadMenuItem() : base(HtmlTextWriterTag.Li) { EnableViewState = false; }

        public RadMenuItem(string text) : this() { Text = text; }

        public string Text { get; set; } = string.Empty;

        public string Value { get; set; } = string.Empty;

        public string ImageUrl { get; set; }

        public string NavigateUrl { get; set; }

        public bool IsSeparator { get; set; }
    }

    public class RadMenuEventArgs : EventArgs
    {
        public RadMenuEventArgs(RadMenuItem item) { Item = item; }

        public RadMenuItem Item { get; }
    }

    public class ContextMenuControlTarget
    {
        public ContextMenuControlTarget() { }

        public ContextMenuControlTarget(string controlId) { ControlID = controlId; }

        public string ControlID { get; set; }
    }

    [ParseChildren(true)]
    [PersistChildren(false)]
    public class RadMenu : WebControl, IPostBackEventHandler
    {
        public RadMenu() : base(HtmlTextWriterTag.Ul) { Items = new ControlItemCollection<RadMenuItem>(this); }

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public ControlItemCollection<RadMenuItem> Items { get; }

        public event EventHandler<RadMenuEventArgs> ItemClick;

        public RadMenuItem FindItemByValue(string value) => Items.FirstOrDefault(i => i.Value == value);

        /// <summary>
        /// Empty in this stub, where Telerik's menu unselects its selected item; the items here
        /// keep no selection, so every call leaves the menu as it was.
        /// </summary>
        public void ClearSelectedItem() { }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            foreach (var item in Items.Where(i => i.Visible))
            {
                if (item.IsSeparator)
                {
                    writer.AddAttribute(HtmlTextWriterAttribute.Class, "separator");
                    writer.RenderBeginTag(HtmlTextWriterTag.Li);
                    writer.RenderEndTag();
                    continue;
                }
                writer.RenderBeginTag(HtmlTextWriterTag.Li);
                if (item.Enabled)
                {
                    writer.AddAttribute(HtmlTextWriterAttribute.Href, item.NavigateUrl ?? Page.ClientScript.GetPostBackClientHyperlink(this, item.Value));
                    item.Attributes.AddAttributes(writer);
                }
                writer.RenderBeginTag(item.Enabled ? HtmlTextWriterTag.A : HtmlTextWriterTag.Span);
                if (!string.IsNullOrEmpty(item.ImageUrl))
                {
                    writer.AddAttribute(HtmlTextWriterAttribute.Src, ResolveClientUrl(item.ImageUrl));
                    writer.AddAttribute(HtmlTextWriterAttribute.Alt, string.Empty);
                    writer.RenderBeginTag(HtmlTextWriterTag.Img);
                    writer.RenderEndTag();
                }
                writer.WriteEncodedText(item.Text);
                writer.RenderEndTag();
                writer.RenderEndTag();
            }
        }

        /// <summary>The posted value names the item clicked.</summary>
        public void RaisePostBackEvent(string eventArgument)
        {
            ItemClick?.Invoke(this, new RadMenuEventArgs(FindItemByValue(eventArgument) ?? new RadMenuItem(eventArgument) { Value = eventArgument }));
        }
    }

    /// <summary>One script of the page shows and hides every context menu (data-targets: its targets' client ids).</summary>
    public class RadContextMenu : RadMenu
    {
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public List<ContextMenuControlTarget> Targets { get; } = new List<ContextMenuControlTarget>();

        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            Page.ClientScript.RegisterStartupScript(typeof(RadContextMenu), "show",
                "document.addEventListener('click',function(){document.querySelectorAll('ul[data-targets]').forEach(function(m){m.style.display='none';});},true);" +
                "document.addEventListener('contextmenu',function(e){document.querySelectorAll('ul[data-targets]').forEach(function(m){" +
                "var on=m.getAttribute('data-targets').split(' ').some(function(id){var t=id&&document.getElementById(id);return t&&t.contains(e.target);});" +
                "if(on){e.preventDefault();m.style.left=e.clientX+'px';m.style.top=e.clientY+'px';}m.style.display=on?'block':'none';});});", true);
        }

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            writer.AddStyleAttribute(HtmlTextWriterStyle.Display, "none");
            writer.AddStyleAttribute(HtmlTextWriterStyle.Position, "fixed");
            writer.AddStyleAttribute(HtmlTextWriterStyle.BackgroundColor, "#fff");
            writer.AddAttribute("data-targets", string.Join(" ", Targets.Select(t => NamingContainer.FindControl(t.ControlID)?.ClientID ?? t.ControlID)));
            base.AddAttributesToRender(writer);
        }
    }

    [ParseChildren(true)]
    [PersistChildren(false)]
    public class RadToolBarButton : WebControl, INamingContainer
    {
        private ITemplate _itemTemplate;

        public RadToolBarButton() : base(HtmlTextWriterTag.Span) { }

        public string Text { get; set; } = string.Empty;

        public string Value { get; set; } = string.Empty;

        public string CommandName { get; set; }

        public string CommandArgument { get; set; }

        public string ImageUrl { get; set; }

        public bool CheckOnClick { get; set; }

        public bool Checked
        {
            get => (bool?)ViewState["Checked"] ?? false;
            set => ViewState["Checked"] = value;
        }

        /// <summary>A button with a template shows the template's controls in place of a link.</summary>
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [TemplateContainer(typeof(RadToolBarButton))]
        public ITemplate ItemTemplate
        {
            get => _itemTemplate;
            set
            {
                _itemTemplate = value;
                value?.InstantiateIn(this);
            }
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            if (_itemTemplate != null)
            {
                base.RenderContents(writer);
                return;
            }
            var toolBar = (RadToolBar)Parent;
            if (Enabled)
            {
                writer.AddAttribute(HtmlTextWriterAttribute.Href, Page.ClientScript.GetPostBackClientHyperlink(toolBar, toolBar.Items.IndexOf(this).ToString()));
            }
            if (Checked) writer.AddAttribute(HtmlTextWriterAttribute.Class, "checked");
            writer.AddAttribute(HtmlTextWriterAttribute.Title, ToolTip);
            writer.RenderBeginTag(Enabled ? HtmlTextWriterTag.A : HtmlTextWriterTag.Span);
            if (!string.IsNullOrEmpty(ImageUrl))
            {
                writer.AddAttribute(HtmlTextWriterAttribute.Src, ResolveClientUrl(ImageUrl));
                writer.AddAttribute(HtmlTextWriterAttribute.Alt, Text);
                writer.RenderBeginTag(HtmlTextWriterTag.Img);
                writer.RenderEndTag();
            }
            else
            {
                writer.WriteEncodedText(Text);
            }
            writer.RenderEndTag();
        }
    }

    public class RadToolBarEventArgs : EventArgs
    {
        public RadToolBarEventArgs(RadToolBarButton item) { Item = item; }

        public RadToolBarButton Item { get; }
    }

    [ParseChildren(true)]
    [PersistChildren(false)]
    public class RadToolBar : WebControl, IPostBackEventHandler
    {
        public RadToolBar() : base(HtmlTextWriterTag.Div) { Items = new ControlItemCollection<RadToolBarButton>(this); }

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public ControlItemCollection<RadToolBarButton> Items { get; }

        public event EventHandler<RadToolBarEventArgs> ButtonClick;

        public RadToolBarButton FindButtonByCommandName(string commandName) => Items.FirstOrDefault(b => b.CommandName == commandName);

        /// <summary>The posted index names the button clicked; a check button toggles.</summary>
        public void RaisePostBackEvent(string eventArgument)
        {
            var button = Items[int.Parse(eventArgument)];
            if (button.CheckOnClick) button.Checked = !button.Checked;
            ButtonClick?.Invoke(this, new RadToolBarEventArgs(button));
        }
    }

    public class RadTab : WebControl
    {
        public RadTab() : base(HtmlTextWriterTag.Li) { }

        public string Text { get; set; } = string.Empty;

        public string Value { get; set; } = string.Empty;

        public string PageViewID { get; set; }
    }

    [ParseChildren(true)]
    [PersistChildren(false)]
    public class RadTabStrip : WebControl
    {
        public RadTabStrip() : base(HtmlTextWriterTag.Ul) { Tabs = new ControlItemCollection<RadTab>(this); }

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public ControlItemCollection<RadTab> Tabs { get; }

        public int SelectedIndex { get; set; }

        public string MultiPageID { get; set; }

        /// <summary>
        /// Skin, the embedded skin and style sheet switches and the scrolling properties below are
        /// stored but read nowhere, so no skin is applied and no scroll arrows appear, unlike
        /// Telerik's tab strip.
        /// </summary>
        public string Skin { get; set; }

        public bool EnableEmbeddedSkins { get; set; }

        public bool EnableEmbeddedBaseStylesheet { get; set; }

        public bool ScrollChildren { get; set; }

        public bool PerTabScrolling { get; set; }

        public int ScrollPosition { get; set; }

        /// <summary>
        /// A tab click only swaps the page views in the browser and posts nothing back, so this
        /// SelectedIndex and the multi page's keep the values the server last set, where Telerik's
        /// tab strip carries the client's selection into the next postback.
        /// </summary>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            var multiPage = NamingContainer?.FindControl(MultiPageID) as RadMultiPage;
            for (var i = 0; i < Tabs.Count; i++)
            {
                var tab = Tabs[i];
                var pageView = multiPage?.FindControl(tab.PageViewID);
                if (i == SelectedIndex) writer.AddAttribute(HtmlTextWriterAttribute.Class, "selected");
                writer.RenderBeginTag(HtmlTextWriterTag.Li);
                if (pageView != null && multiPage != null)
                {
                    writer.AddAttribute(HtmlTextWriterAttribute.Href, "#");
                    writer.AddAttribute(HtmlTextWriterAttribute.Onclick,
                        "var m=document.getElementById('" + multiPage.ClientID + "');for(var i=0;i<m.children.length;i++){m.children[i].style.display='none';}document.getElementById('" + pageView.ClientID + "').style.display='block';return false;");
                }
                writer.RenderBeginTag(HtmlTextWriterTag.A);
                writer.Write(tab.Text);
                writer.RenderEndTag();
                writer.RenderEndTag();
            }
        }
    }

    public class RadPageViewCollection : IEnumerable<RadPageView>
    {
        private readonly RadMultiPage _owner;

        internal RadPageViewCollection(RadMultiPage owner) { _owner = owner; }

        public int Count => this.Count();

        public RadPageView this[int index] => this.ElementAt(index);

        public void Add(RadPageView pageView) => _owner.Controls.Add(pageView);

        public IEnumerator<RadPageView> GetEnumerator() => _owner.Controls.OfType<RadPageView>().GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    [ParseChildren(false)]
    [PersistChildren(true)]
    public class RadMultiPage : WebControl
    {
        public RadMultiPage() : base(HtmlTextWriterTag.Div) { PageViews = new RadPageViewCollection(this); }

        public RadPageViewCollection PageViews { get; }

        public int SelectedIndex { get; set; }
    }

    [ParseChildren(false)]
    [PersistChildren(true)]
    public class RadPageView : WebControl
    {
        public RadPageView() : base(HtmlTextWriterTag.Div) { }

        public int Index => (Parent as RadMultiPage)?.PageViews.ToList().IndexOf(this) ?? -1;

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            if (Parent is RadMultiPage multiPage && multiPage.SelectedIndex != Index) writer.AddStyleAttribute(HtmlTextWriterStyle.Display, "none");
            base.AddAttributesToRender(writer);
        }
    }

    public enum RadPanelItemImagePosition
    {
        Left,
        Right
    }

    [ParseChildren(true)]
    [PersistChildren(false)]
    public class RadPanelItem : WebControl
    {
        public RadPanelItem() : base(HtmlTextWriterTag.Li) { Items = new ControlItemCollection<RadPanelItem>(this); }

        public RadPanelItem(string text) : this() { Text = text; }

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public ControlItemCollection<RadPanelItem> Items { get; }

        public string Text { get; set; } = string.Empty;

        public string Value { get; set; } = string.Empty;

        public string ImageUrl { get; set; }

        public RadPanelItemImagePosition ImagePosition { get; set; }

        /// <summary>
        /// Only decides whether the child list starts hidden; no script here expands or collapses
        /// it in the browser, unlike Telerik's panel bar, so a parent item is opened only by
        /// setting this on the server, e.g. in ItemClick after a postback.
        /// </summary>
        public bool Expanded { get; set; }

        public bool Selected { get; set; }

        public bool PostBack { get; set; } = true;

        internal string Path => Parent is RadPanelItem parent ? parent.Path + ":" + parent.Items.IndexOf(this) : ((RadPanelBar)Parent).Items.IndexOf(this).ToString();

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            if (Selected) writer.AddAttribute(HtmlTextWriterAttribute.Class, "selected");
            base.AddAttributesToRender(writer);
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            var bar = PanelBar;
            writer.AddAttribute(HtmlTextWriterAttribute.Href, PostBack ? Page.ClientScript.GetPostBackClientHyperlink(bar, Path) : "#");
            writer.RenderBeginTag(HtmlTextWriterTag.A);
            if (!string.IsNullOrEmpty(ImageUrl))
            {
                writer.AddAttribute(HtmlTextWriterAttribute.Src, ResolveClientUrl(ImageUrl));
                writer.AddAttribute(HtmlTextWriterAttribute.Alt, string.Empty);
                writer.RenderBeginTag(HtmlTextWriterTag.Img);
                writer.RenderEndTag();
            }
            writer.Write(Text);   // a panel item's text is markup
            writer.RenderEndTag();
            if (Items.Count == 0) return;
            if (!Expanded) writer.AddStyleAttribute(HtmlTextWriterStyle.Display, "none");
            writer.RenderBeginTag(HtmlTextWriterTag.Ul);
            foreach (var item in Items) item.RenderControl(writer);
            writer.RenderEndTag();
        }

        private RadPanelBar PanelBar
        {
            get
            {
                Control control = this;
                while (!(control is RadPanelBar)) control = control.Parent;
                return (RadPanelBar)control;
            }
        }
    }

    public class RadPanelBarEventArgs : EventArgs
    {
        public RadPanelBarEventArgs(RadPanelItem item) { Item = item; }

        public RadPanelItem Item { get; }
    }

    [ParseChildren(true)]
    [PersistChildren(false)]
    public class RadPanelBar : WebControl, IPostBackEventHandler
    {
        public RadPanelBar() : base(HtmlTextWriterTag.Ul) { Items = new ControlItemCollection<RadPanelItem>(this); }

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public ControlItemCollection<RadPanelItem> Items { get; }

        /// <summary>
        /// Stored but read nowhere in this stub, so no skin is applied to the panel bar.
        /// </summary>
        public string Skin { get; set; }

        public event EventHandler<RadPanelBarEventArgs> ItemClick;

        /// <summary>The posted path ("1:0") names the item clicked among the items built for this request.</summary>
        public void RaisePostBackEvent(string eventArgument)
        {
            var indexes = eventArgument.Split(':').Select(int.Parse).ToArray();
            var item = Items[indexes[0]];
            foreach (var index in indexes.Skip(1)) item = item.Items[index];
            ItemClick?.Invoke(this, new RadPanelBarEventArgs(item));
        }
    }

    public class RadTreeView : WebControl
    {
        public RadTreeView() : base(HtmlTextWriterTag.Div) { }

        public object DataSource { get; set; }

        public string DataFieldID { get; set; }

        public string DataFieldParentID { get; set; }

        public string DataTextField { get; set; }

        public string DataValueField { get; set; }

        private List<object> _rows = new List<object>();

        protected override void OnDataBinding(EventArgs e)
        {
            base.OnDataBinding(e);
            if (DataSource != null) _rows = RadListControlBase<RadListBoxItem>.DataRows(DataSource).Cast<object>().ToList();
        }

        protected override void RenderContents(HtmlTextWriter writer) => RenderLevel(writer, null);

        private void RenderLevel(HtmlTextWriter writer, string parentId)
        {
            var children = _rows.Where(r => Field(r, DataFieldParentID) == (parentId ?? string.Empty)).ToList();
            if (children.Count == 0) return;
            writer.RenderBeginTag(HtmlTextWriterTag.Ul);
            foreach (var row in children)
            {
                writer.AddAttribute("data-value", Field(row, DataValueField));
                writer.RenderBeginTag(HtmlTextWriterTag.Li);
                writer.WriteEncodedText(Field(row, DataTextField));
                RenderLevel(writer, Field(row, DataFieldID));
                writer.RenderEndTag();
            }
            writer.RenderEndTag();
        }

        private static string Field(object row, string name) => string.IsNullOrEmpty(name) ? string.Empty : Convert.ToString(System.Web.UI.DataBinder.GetPropertyValue(row, name));
    }
}
