/*
 * Implements a WPF control with no built-in look: it shows one chosen value in a content area and,
 * on demand, opens a popup holding tabs with three list boxes, one for active users, one for
 * inactive users and one for groups. OnApplyTemplate fetches the named template parts, hooks mouse
 * and key handlers to them and copies the header texts onto the tab items. Picking an entry with a
 * left mouse release, Return or Execute goes through SelectBenutzer or SelectGruppe. These write
 * one of two selected-value dependency properties, whose change callbacks pick the tab, show the
 * value, record SelectedType and raise SelectionChanged. The callbacks can fire before the
 * template is applied, so they return early while the tab item or content fields are still null.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Shapes;

namespace TabbedComboBoxControl
{
    /// <summary>
    /// Payload for this control's own SelectionChanged event. Inside this namespace the name
    /// resolves to this class rather than to the WPF type of the same name in
    /// System.Windows.Controls.
    /// </summary>
    public class SelectionChangedEventArgs : EventArgs
    {
        public SelectionChangedEventArgs(object value)
        {
            SelectedValue = value;
        }

        /// <summary>
        /// The user or group value that was just chosen, as it arrived in the property change
        /// callback.
        /// </summary>
        public object SelectedValue { get; set; }
    }

    /// <summary>
    /// These names are the lookup keys used in InitializeTabbedComboBox. A template must provide
    /// the parts that code casts and dereferences, or applying the template throws.
    /// </summary>
    [TemplatePart(Name = "PART_TabPageListBoxBenutzer", Type = typeof(ListBox))]
    [TemplatePart(Name = "PART_TabPageListBoxBenutzerInactive", Type = typeof(ListBox))]
    [TemplatePart(Name = "PART_TabPageListBoxGruppe", Type = typeof(ListBox))]
    [TemplatePart(Name = "PART_TabPageItemBenutzer", Type = typeof(TabItem))]
    [TemplatePart(Name = "PART_TabPageItemGruppe", Type = typeof(TabItem))]
    [TemplatePart(Name = "PART_TabControl", Type = typeof(TabControl))]
    [TemplatePart(Name = "PART_TabTextBox", Type = typeof(ContentControl))]
    [TemplatePart(Name = "PART_TabPreviewtBox", Type = typeof(Popup))]
    [TemplatePart(Name = "PART_TabButton", Type = typeof(Button))]
    [TemplatePart(Name = "PART_HitRectangle", Type = typeof(Rectangle))]
    [DefaultProperty("Content")]
    public class TabbedCombobox : Control
    {
        /// <summary>
        /// Records which list the last chosen value came from. SelectBenutzer and SelectGruppe
        /// compare against it to decide whether an unchanged value still has to be pushed through
        /// its callback.
        /// </summary>
        public enum SelectionType : short
        {
            User,
            Group
        }

        /// <summary>
        /// Template parts, all filled in InitializeTabbedComboBox. They stay null until the
        /// template has been applied.
        /// </summary>
        private ListBox _TabPageListBoxBenutzer;
        private ListBox _TabPageListBoxBenutzerInactive;
        private ListBox _TabPageListBoxGruppe;
        private TabItem _TabPageItemBenutzer;
        private TabItem _TabPageItemBenutzerInactive;
        private TabItem _TabPageItemGruppe;
        private TabControl _TabControl;
        private ContentControl _TabTextBox;
        private Popup _TabPreviewBox;
        private Button _TabButton;
        private Rectangle _TabHitRectangle;

        /// <summary>
        /// The default is an empty DataTemplate whose DataType is string, so a consumer is expected
        /// to supply a real template.
        /// </summary>
        public static readonly DependencyProperty ListBoxBenutzerItemTemplateProperty =
            DependencyProperty.Register("ListBoxBenutzerItemTemplate", typeof(DataTemplate), typeof(TabbedCombobox),
                new UIPropertyMetadata(new DataTemplate(typeof(string))));

        public static readonly DependencyProperty ListBoxGruppeItemTemplateProperty =
            DependencyProperty.Register("ListBoxGruppeItemTemplate", typeof(DataTemplate), typeof(TabbedCombobox),
                new UIPropertyMetadata(new DataTemplate(typeof(string))));

        /// <summary>
        /// The item sources are typed as object, so any value a binding supplies is accepted
        /// without checks here.
        /// </summary>
        public static readonly DependencyProperty ListBoxBenutzerSourceProperty =
            DependencyProperty.Register("ListBoxBenutzerSource", typeof(object), typeof(TabbedCombobox),
                new UIPropertyMetadata(null));

        public static readonly DependencyProperty ListBoxBenutzerInactiveSourceProperty =
            DependencyProperty.Register("ListBoxBenutzerInactiveSource", typeof(object), typeof(TabbedCombobox),
                new UIPropertyMetadata(null));

        public static readonly DependencyProperty ListBoxGruppeSourceProperty =
            DependencyProperty.Register("ListBoxGruppeSource", typeof(object), typeof(TabbedCombobox),
                new UIPropertyMetadata(null));

        /// <summary>
        /// Placeholder header texts. They reach the tab items only once, in InitializeTabControl,
        /// because these properties have no change callback.
        /// </summary>
        public static readonly DependencyProperty TabItemBenutzerHeaderTextProperty =
            DependencyProperty.Register("TabItemBenutzerHeaderText", typeof(string), typeof(TabbedCombobox),
                new UIPropertyMetadata("HeaderBenutzer"));

        public static readonly DependencyProperty TabItemBenutzerInactiveHeaderTextProperty =
            DependencyProperty.Register("TabItemBenutzerInactiveHeaderText", typeof(string), typeof(TabbedCombobox), 
                new UIPropertyMetadata("HeaderBenutzerInactive"));

        public static readonly DependencyProperty TabItemGruppeHeaderTextProperty =
            DependencyProperty.Register("TabItemGruppeHeaderText", typeof(string), typeof(TabbedCombobox),
                new UIPropertyMetadata("HeaderGruppe"));

        public static readonly DependencyProperty TabListBoxBenutzerMemberPathProperty =
            DependencyProperty.Register("TabListBoxBenutzerMemberPath", typeof(string), typeof(TabbedCombobox),
                new UIPropertyMetadata(null));

        public static readonly DependencyProperty TabListBoxGruppeMemberPathProperty =
            DependencyProperty.Register("TabListBoxGruppeMemberPath", typeof(string), typeof(TabbedCombobox),
                new UIPropertyMetadata(null));

        /// <summary>
        /// The metadata takes only a callback, so the default value is null. Every real change to
        /// this property runs OnSelectedBenutzerValueChanged, including changes made by a binding.
        /// </summary>
        public static readonly DependencyProperty TabListBoxBenutzerSelectedValueProperty =
            DependencyProperty.Register("TabListBoxBenutzerSelectedValue", typeof(object), typeof(TabbedCombobox),
                new UIPropertyMetadata(OnSelectedBenutzerValueChanged));

        public static readonly DependencyProperty TabListBoxGruppeSelectedValueProperty =
            DependencyProperty.Register("TabListBoxGruppeSelectedValue", typeof(object), typeof(TabbedCombobox),
                new UIPropertyMetadata(OnSelectedGruppeValueChanged));

        /// <summary>
        /// Named in DefaultProperty above, which makes it the default property for designers.
        /// </summary>
        public static readonly DependencyProperty ContentProperty =
            DependencyProperty.Register("Content", typeof(object), typeof(TabbedCombobox),
                new UIPropertyMetadata(null));

        public static readonly DependencyProperty TabListBoxBenutzerSelectedItemProperty =
            DependencyProperty.Register("TabListBoxBenutzerSelectedItem", typeof(object), typeof(TabbedCombobox), new UIPropertyMetadata(null));

        public static readonly DependencyProperty TabListBoxGruppeSelectedItemProperty =
            DependencyProperty.Register("TabListBoxGruppeSelectedItem", typeof(object), typeof(TabbedCombobox),
                new UIPropertyMetadata(null));

        public static readonly DependencyProperty IsSelectedProperty =
            DependencyProperty.Register("IsSelected", typeof(bool), typeof(TabbedCombobox),
                new UIPropertyMetadata(false));

        /// <summary>
        /// Defaults to User. It is rewritten only by the two selection callbacks.
        /// </summary>
        public static readonly DependencyProperty SelectedTypeProperty =
            DependencyProperty.Register("SelectedType", typeof(SelectionType), typeof(TabbedCombobox),
                new UIPropertyMetadata(SelectionType.User));

        /// <summary>
        /// Raised by NotifySelectionChanged after a callback has updated the shown value and
        /// SelectedType.
        /// </summary>
        public event EventHandler<SelectionChangedEventArgs> SelectionChanged;

        static TabbedCombobox()
        {
            // Makes the default style keyed by this type supply the template, and that template
            // must contain the PART_ elements.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(TabbedCombobox),
                new FrameworkPropertyMetadata(typeof(TabbedCombobox)));
        }

        public TabbedCombobox()
        {
        }

        /// <summary>
        /// Parts must be fetched before headers are assigned, because InitializeTabControl
        /// dereferences the tab item fields.
        /// </summary>
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            InitializeTabbedComboBox();
            InitializeTabControl();
        }

        /// <summary>
        /// Looks up every part by name with casts, so a part of the wrong type throws
        /// InvalidCastException. Then it wires up the handlers.
        /// </summary>
        private void InitializeTabbedComboBox()
        {
            _TabPageListBoxBenutzer = (ListBox)Template.FindName("PART_TabPageListBoxBenutzer", this);
            _TabPageListBoxBenutzerInactive = (ListBox)Template.FindName("PART_TabPageListBoxBenutzerInactive", this);
            _TabPageListBoxGruppe = (ListBox)Template.FindName("PART_TabPageListBoxGruppe", this);
            _TabPageItemBenutzer = (TabItem)Template.FindName("PART_TabPageItemBenutzer", this);
            _TabPageItemBenutzerInactive = (TabItem)Template.FindName("PART_TabPageItemBenutzerInactive", this);
            _TabPageItemGruppe = (TabItem)Template.FindName("PART_TabPageItemGruppe", this);
            _TabControl = (TabControl)Template.FindName("PART_TabControl", this);
            _TabTextBox = (ContentControl)Template.FindName("PART_TabTextBox", this);
            _TabPreviewBox = (Popup)Template.FindName("PART_TabPreviewBox", this);
            _TabButton = (Button)Template.FindName("PART_TabButton", this);
            _TabHitRectangle = (Rectangle)Template.FindName("PART_HitRectangle", this);

            // A left release or key release on any list box commits that list's current
            // SelectedValue, through the handlers in the EventHandling region.
            _TabPageListBoxBenutzer.MouseLeftButtonUp += _TabPageListBoxBenutzer_MouseLeftButtonUp;
            _TabPageListBoxBenutzerInactive.MouseLeftButtonUp += _TabPageListBoxBenutzerInactive_MouseLeftButtonUp;
            _TabPageListBoxGruppe.MouseLeftButtonUp += _TabPageListBoxGruppe_MouseLeftButtonUp;
            _TabPageListBoxBenutzer.KeyUp += _TabPageListBoxBenutzer_KeyUp;
            _TabPageListBoxBenutzerInactive.KeyUp += _TabPageListBoxBenutzerInactive_KeyUp;
            _TabPageListBoxGruppe.KeyUp += _TabPageListBoxGruppe_KeyUp;
            _TabButton.Click += _TabButton_Click;
            // The hit rectangle reuses the button's handler. MouseButtonEventArgs derives from
            // RoutedEventArgs, so the signature fits.
            _TabHitRectangle.MouseLeftButtonUp += _TabButton_Click;
            // Set as local values after the template is applied, so they take precedence over
            // style setters for these two properties.
            MinHeight = 24;
            MinWidth = 40;
        }

        /// <summary>
        /// Does nothing when no handler is subscribed.
        /// </summary>
        private void NotifySelectionChanged(object value)
        {
            if (SelectionChanged != null)
            {
                var args = new SelectionChangedEventArgs(value);
                SelectionChanged(this, args);
            }
        }

        #region Methods

        /// <summary>
        /// Runs once per template application, so later changes to the header text properties do
        /// not reach the tabs.
        /// </summary>
        private void InitializeTabControl()
        {
            _TabPageItemBenutzer.Header = TabItemBenutzerHeaderText;
            _TabPageItemBenutzerInactive.Header = TabItemBenutzerInactiveHeaderText;
            _TabPageItemGruppe.Header = TabItemGruppeHeaderText;
        }

        /// <summary>
        /// The End key handler calls this. For a list with 5 items it selects index 4. For an empty
        /// list it sets -1, which means no selection.
        /// </summary>
        private void JumpLastItemGruppe()
        {
            _TabPageListBoxGruppe.SelectedIndex = _TabPageListBoxGruppe.Items.Count - 1;
        }

        private void JumpLastItemBenutzer()
        {
            _TabPageListBoxBenutzer.SelectedIndex = _TabPageListBoxBenutzer.Items.Count - 1;
        }

        private void JumpLastItemBenutzerInactive()
        {
            _TabPageListBoxBenutzerInactive.SelectedIndex = _TabPageListBoxBenutzerInactive.Items.Count - 1;
        }

        /// <summary>
        /// Commits a value from either user list. The popup is closed and focus returns to the
        /// content area in every case, whether or not the value changed.
        /// </summary>
        private void SelectBenutzer(object selectedValue)
        {
            // Setting a dependency property to its current value does not fire the callback.
            // Example: the user picks "A", then picks group "G" so SelectedType is Group, then
            // picks "A" again. TabListBoxBenutzerSelectedValue is still "A", so the callback is
            // called directly to switch back to User and raise the event. When SelectedType is
            // already User and the value is the same, nothing is raised.
            if (SelectedType != SelectionType.User && Equals(TabListBoxBenutzerSelectedValue, selectedValue))
                OnSelectedBenutzerValueChanged(this, new DependencyPropertyChangedEventArgs(TabListBoxBenutzerSelectedValueProperty, selectedValue, selectedValue));
            else
                TabListBoxBenutzerSelectedValue = selectedValue;

            ClosePreviewBox();

            SetFocusToTabTextBox();
        }

        /// <summary>
        /// Mirror of SelectBenutzer for the group list. It forces the callback when switching back
        /// from a user value to an unchanged group value.
        /// </summary>
        private void SelectGruppe(object selectedValue)
        {
            if (SelectedType != SelectionType.Group && Equals(TabListBoxGruppeSelectedValue, selectedValue))
                OnSelectedGruppeValueChanged(this, new DependencyPropertyChangedEventArgs(TabListBoxGruppeSelectedValueProperty, selectedValue, selectedValue));
            else
                TabListBoxGruppeSelectedValue = selectedValue;

            ClosePreviewBox();

            SetFocusToTabTextBox();
        }

        private void SetFocusToTabTextBox()
        {
            System.Windows.Input.Keyboard.Focus(_TabTextBox);
        }

        /// <summary>
        /// Focuses the list box of the tab that is currently selected. When neither user tab is
        /// selected, it falls back to the group list.
        /// </summary>
        private void SetFocusToTabListBox()
        {
            if (_TabPageItemBenutzer.IsSelected)
                System.Windows.Input.Keyboard.Focus(_TabPageListBoxBenutzer);
            else if (_TabPageItemBenutzerInactive.IsSelected)
                System.Windows.Input.Keyboard.Focus(_TabPageListBoxBenutzerInactive);
            else
                System.Windows.Input.Keyboard.Focus(_TabPageListBoxGruppe);
        }

        /// <summary>
        /// The popup's open state is the only state _TabButton_Click reads to decide whether to
        /// open or close.
        /// </summary>
        private void ClosePreviewBox()
        {
            _TabPreviewBox.IsOpen = false;
        }

        private void OpenPreviewBox()
        {
            _TabPreviewBox.IsOpen = true;
        }

        #endregion

        #region Properties

        public DataTemplate ListBoxBenutzerItemTemplate
        {
            get { return (DataTemplate)GetValue(ListBoxBenutzerItemTemplateProperty); }
            set { SetValue(ListBoxBenutzerItemTemplateProperty, value); }
        }

        public DataTemplate ListBoxGruppeItemTemplate
        {
            get { return (DataTemplate)GetValue(ListBoxGruppeItemTemplateProperty); }
            set { SetValue(ListBoxGruppeItemTemplateProperty, value); }
        }

        public object ListBoxBenutzerSource
        {
            get { return GetValue(ListBoxBenutzerSourceProperty); }
            set { SetValue(ListBoxBenutzerSourceProperty, value); }
        }

        public object ListBoxBenutzerInactiveSource
        {
            get { return GetValue(ListBoxBenutzerInactiveSourceProperty); }
            set { SetValue(ListBoxBenutzerInactiveSourceProperty, value); }
        }

        public object ListBoxGruppeSource
        {
            get { return GetValue(ListBoxGruppeSourceProperty); }
            set { SetValue(ListBoxGruppeSourceProperty, value); }
        }

        public string TabItemBenutzerHeaderText
        {
            get { return (string)GetValue(TabItemBenutzerHeaderTextProperty); }
            set { SetValue(TabItemBenutzerHeaderTextProperty, value); }
        }

        public string TabItemBenutzerInactiveHeaderText
        {
            get { return (string)GetValue(TabItemBenutzerInactiveHeaderTextProperty); }
            set { SetValue(TabItemBenutzerInactiveHeaderTextProperty, value); }
        }

        public string TabItemGruppeHeaderText
        {
            get { return (string)GetValue(TabItemGruppeHeaderTextProperty); }
            set { SetValue(TabItemGruppeHeaderTextProperty, value); }
        }

        public string TabListBoxBenutzerMemberPath
        {
            get { return (string)GetValue(TabListBoxBenutzerMemberPathProperty); }
            set { SetValue(TabListBoxBenutzerMemberPathProperty, value); }
        }

        public string TabListBoxGruppeMemberPath
        {
            get { return (string)GetValue(TabListBoxGruppeMemberPathProperty); }
            set { SetValue(TabListBoxGruppeMemberPathProperty, value); }
        }

        public object TabListBoxBenutzerSelectedValue
        {
            get { return GetValue(TabListBoxBenutzerSelectedValueProperty); }
            set { SetValue(TabListBoxBenutzerSelectedValueProperty, value); }
        }

        public object TabListBoxGruppeSelectedValue
        {
            get { return GetValue(TabListBoxGruppeSelectedValueProperty); }
            set { SetValue(TabListBoxGruppeSelectedValueProperty, value); }
        }

        public object Content
        {
            get { return GetValue(ContentProperty); }
            set { SetValue(ContentProperty, value); }
        }

        public object TabListBoxBenutzerSelectedItem
        {
            get { return GetValue(TabListBoxBenutzerSelectedItemProperty); }
            set { SetValue(TabListBoxBenutzerSelectedItemProperty, value); }
        }

        public object TabListBoxGruppeSelectedItem
        {
            get { return GetValue(TabListBoxGruppeSelectedItemProperty); }
            set { SetValue(TabListBoxGruppeSelectedItemProperty, value); }
        }

        public bool IsSelected
        {
            get { return (bool)GetValue(IsSelectedProperty); }
            set { SetValue(IsSelectedProperty, value); }
        }

        public SelectionType SelectedType
        {
            get { return (SelectionType)GetValue(SelectedTypeProperty); }
            set { SetValue(SelectedTypeProperty, value); }
        }

        #endregion

        #region Property Changed Callback

        /// <summary>
        /// Runs for every change of TabListBoxBenutzerSelectedValue, whether it comes from
        /// SelectBenutzer or from outside, and also when SelectBenutzer calls it directly.
        /// </summary>
        private static void OnSelectedBenutzerValueChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            var self = sender as TabbedCombobox;

            if (self != null && e.NewValue != null)
            {
                // Guards against changes that arrive before OnApplyTemplate has filled the fields.
                if (self._TabPageItemBenutzer == null || self._TabTextBox == null)
                    return;

                // A value whose ToString is empty is ignored: nothing is shown and no event is
                // raised.
                if (!String.IsNullOrEmpty(e.NewValue.ToString()))
                {
                    // Picks the tab that matches the list holding the value. A value in the active
                    // list, or in neither list, selects the active user tab. A value found only in
                    // the inactive list selects the inactive tab.
                    if (self._TabPageListBoxBenutzer.Items.Contains(e.NewValue))
                        self._TabPageItemBenutzer.IsSelected = true;
                    else if (self._TabPageListBoxBenutzerInactive.Items.Contains(e.NewValue))
                        self._TabPageItemBenutzerInactive.IsSelected = true;
                    else
                        self._TabPageItemBenutzer.IsSelected = true;
                    self._TabTextBox.Content = e.NewValue;
                    // SelectedType is updated before the event is raised, so handlers already see
                    // User.
                    self.SelectedType = SelectionType.User;
                    self.NotifySelectionChanged(e.NewValue);
                }
            }
            else
            {
                self.TabListBoxBenutzerSelectedValue = null;
            }
        }

        /// <summary>
        /// Same flow as the user callback, but for groups. It always selects the single group tab.
        /// </summary>
        private static void OnSelectedGruppeValueChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            var self = sender as TabbedCombobox;

            if (self != null && e.NewValue != null)
            {
                // A value whose ToString is empty is normalised to the empty string instead of
                // being shown.
                if (!String.IsNullOrEmpty(e.NewValue.ToString()))
                {
                    // Unlike the user callback, this guard runs only for non-empty values.
                    if (self._TabPageItemGruppe == null || self._TabTextBox == null)
                        return;

                    self._TabPageItemGruppe.IsSelected = true;
                    self._TabTextBox.Content = e.NewValue;
                    // Set before NotifySelectionChanged so subscribers see Group.
                    self.SelectedType = SelectionType.Group;
                    self.NotifySelectionChanged(e.NewValue);
                }
                else
                {
                    self.TabListBoxGruppeSelectedValue = "";
                }
            }
            else
            {
                self.TabListBoxGruppeSelectedValue = null;
            }
        }

        #endregion

        #region EventHandling

        #region Button

        /// <summary>
        /// Toggles the popup. Opening moves keyboard focus into the list of the current tab so
        /// arrow keys work at once. Closing returns focus to the content area.
        /// </summary>
        void _TabButton_Click(object sender, RoutedEventArgs e)
        {
            if (_TabPreviewBox.IsOpen)
            {
                ClosePreviewBox();
                SetFocusToTabTextBox();
            }
            else
            {
                OpenPreviewBox();
                SetFocusToTabListBox();
            }
        }

        #endregion

        #region KeyUp

        /// <summary>
        /// Handles keys on release. Return and Execute both commit the selected group, End jumps to
        /// the last item, and Escape only closes the popup without moving focus.
        /// </summary>
        void _TabPageListBoxGruppe_KeyUp(object sender, KeyEventArgs e)
        {
            switch (e.Key)
            {
                case Key.End:
                    JumpLastItemGruppe();
                    break;
                case Key.Return:
                    SelectGruppe(_TabPageListBoxGruppe.SelectedValue);
                    break;
                case Key.Escape:
                    ClosePreviewBox();
                    break;
                case Key.Execute:
                    SelectGruppe(_TabPageListBoxGruppe.SelectedValue);
                    break;
            }
        }

        /// <summary>
        /// Same key map as the group list, but commits through SelectBenutzer.
        /// </summary>
        void _TabPageListBoxBenutzer_KeyUp(object sender, KeyEventArgs e)
        {
            switch (e.Key)
            {
                case Key.End:
                    JumpLastItemBenutzer();
                    break;
                case Key.Return:
                    SelectBenutzer(_TabPageListBoxBenutzer.SelectedValue);
                    break;
                case Key.Escape:
                    ClosePreviewBox();
                    break;
                case Key.Execute:
                    SelectBenutzer(_TabPageListBoxBenutzer.SelectedValue);
                    break;
            }
        }

        /// <summary>
        /// The inactive user list commits through SelectBenutzer as well. Its values are told apart
        /// from active ones only by the Items.Contains checks in the callback.
        /// </summary>
        void _TabPageListBoxBenutzerInactive_KeyUp(object sender, KeyEventArgs e)
        {
            switch (e.Key)
            {
                case Key.End:
                    JumpLastItemBenutzerInactive();
                    break;
                case Key.Return:
                    SelectBenutzer(_TabPageListBoxBenutzerInactive.SelectedValue);
                    break;
                case Key.Escape:
                    ClosePreviewBox();
                    break;
                case Key.Execute:
                    SelectBenutzer(_TabPageListBoxBenutzerInactive.SelectedValue);
                    break;
            }
        }

        #endregion

        #region MouseLeftButtonUp

        /// <summary>
        /// Any left release over the list box, not only over an item, commits whatever is selected
        /// at that moment. A list item becomes selected on the press, so the release reads the
        /// clicked item.
        /// </summary>
        void _TabPageListBoxGruppe_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            SelectGruppe(_TabPageListBoxGruppe.SelectedValue);
        }

        void _TabPageListBoxBenutzer_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            SelectBenutzer(_TabPageListBoxBenutzer.SelectedValue);
        }

        /// <summary>
        /// Inactive users are committed as users, which sets SelectedType to User.
        /// </summary>
        void _TabPageListBoxBenutzerInactive_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            SelectBenutzer(_TabPageListBoxBenutzerInactive.SelectedValue);
        }

        #endregion

        #endregion
    }
}
