/*
 * A WPF control that shows one of two list boxes in a popup. Both lists share the same items: the
 * first lets the user check several items, and the second lets the user pick one. It reads and
 * writes each item's IsChecked property by reflection and joins the checked items into the
 * SelectedValues string. OnApplyTemplate must run first: it looks up the named template parts,
 * wires their events and passes on any ItemsSource set earlier. After that, opening is driven by
 * the button and the hit rectangle, and SelectedValues is recalculated whenever the popup closes.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Shapes;

namespace ComboBoxWithCheckBoxesControl
{
    [TemplatePart(Name = "PART_ComboListBox", Type = typeof(ListBox))]
    [TemplatePart(Name = "PART_ComboListBoxPlain", Type = typeof(ListBox))]
    [TemplatePart(Name = "PART_ComboPreviewtBox", Type = typeof(Popup))]
    [TemplatePart(Name = "PART_ComboButton", Type = typeof(Button))]
    [TemplatePart(Name = "PART_ComboHitRectangle", Type = typeof(Rectangle))]

    public class ComboBoxWithCheckBoxes : Control
    {
        private ListBox _ComboListBox;
        private ListBox _ComboListBoxPlain;

        private Popup _ComboPreviewBox;
        private Button _ComboButton;
        private Rectangle _ComboHitRectangle;

        /// <summary>
        /// The value is typed as object but must be null or implement IEnumerable, because it is
        /// cast to IEnumerable when it is handed to both list boxes.
        /// </summary>
        public static readonly DependencyProperty ItemsSourceProperty =
        DependencyProperty.Register("ItemsSource",
            typeof(object),
            typeof(ComboBoxWithCheckBoxes), new UIPropertyMetadata(OnItemsSourceChanged));

        /// <summary>
        /// No change callback: this is an output that only UpdateSelectedValues writes, after a
        /// recalculation.
        /// </summary>
        public static readonly DependencyProperty SelectedValuesProperty =
        DependencyProperty.Register("SelectedValues",
            typeof(string),
            typeof(ComboBoxWithCheckBoxes), new UIPropertyMetadata(null));

        public static readonly DependencyProperty DefaultTextProperty =
        DependencyProperty.Register("DefaultText",
            typeof(string),
            typeof(ComboBoxWithCheckBoxes), new UIPropertyMetadata(null));

        /// <summary>
        /// Defaults to true, so the multi-check list is used and the plain list starts hidden.
        /// </summary>
        public static readonly DependencyProperty UseCheckBoxesProperty =
        DependencyProperty.Register("UseCheckBoxes",
            typeof(bool),
            typeof(ComboBoxWithCheckBoxes), new UIPropertyMetadata(true, OnUseCheckBoxesChanged));

        static ComboBoxWithCheckBoxes()
        {
            // Makes the control use the default theme style keyed on this type, which supplies the
            // template whose named parts are looked up below.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(ComboBoxWithCheckBoxes), new FrameworkPropertyMetadata(typeof(ComboBoxWithCheckBoxes)));
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            // WPF can apply a template more than once, and each call looks up the parts again and
            // wires events on them.
            InitializeComboBoxWithCheckBoxes();
        }

        /// <summary>
        /// Update the selected values based on which combobox is used in the control
        /// </summary>
        public void UpdateSelectedValues()
        {
            // Starts as null, so the first checked item gets no leading separator. For example,
            // with A and C checked and B unchecked, the result is "A; C".
            String selectedValues = null;

            // look for checked items in the current checkbox combobox, and append text
            if (UseCheckBoxes)
            {
                foreach (var item in _ComboListBox.Items)
                {
                    // Each item must have a public bool IsChecked property. GetProperty returns
                    // null for a missing property, and the next call would then throw. This method
                    // also requires the template to be applied, because before that the list
                    // fields are null.
                    if ((bool)item.GetType().GetProperty("IsChecked").GetValue(item, null))
                    {
                        if (!String.IsNullOrEmpty(selectedValues))
                            selectedValues += "; ";
                        selectedValues += item.ToString();
                    }
                }
            }
            else
            {
                foreach (var item in _ComboListBoxPlain.Items)
                {
                    if ((bool)item.GetType().GetProperty("IsChecked").GetValue(item, null))
                    {
                        selectedValues += item.ToString();
                        // In plain mode only the first checked item is used, so no separator is
                        // ever added.
                        break;
                    }
                }
            }

            // there were no checked items, so set selectedvalue to default text
            String selectedValue;
            // If no item is checked, DefaultText is shown instead, which may itself be null.
            if (String.IsNullOrEmpty(selectedValues))
                selectedValue = DefaultText;
            else
                selectedValue = selectedValues;

            // set selectedvalue, if it has change
            if (this.SelectedValues != selectedValue)
                this.SelectedValues = selectedValue;
        }

        /// <summary>
        /// Finds all required controls in the template and initializes defaults and events.
        /// </summary>
        private void InitializeComboBoxWithCheckBoxes()
        {
            _ComboListBox = (ListBox)Template.FindName("PART_ComboListBox", this);
            _ComboListBoxPlain = (ListBox)Template.FindName("PART_ComboListBoxPlain", this);
            _ComboPreviewBox = (Popup)Template.FindName("PART_ComboPreviewBox", this);
            _ComboButton = (Button)Template.FindName("PART_ComboButton", this);
            _ComboHitRectangle = (Rectangle)Template.FindName("PART_ComboHitRectangle", this);

            _ComboButton.Click += _ComboButton_Click;
            // MouseButtonEventArgs derives from RoutedEventArgs, so the button's click handler can
            // also serve clicks on the rectangle.
            _ComboHitRectangle.MouseLeftButtonUp += _ComboButton_Click;
            // Every way of closing the popup leads here, so SelectedValues is recalculated after
            // keyboard, mouse or outside closes.
            _ComboPreviewBox.Closed += _ComboPreviewBox_Closed;
            _ComboListBox.KeyUp += _ComboListBox_KeyUp;
            _ComboListBoxPlain.KeyUp += _ComboListBox_KeyUp;
            _ComboListBoxPlain.MouseUp += _ComboListBoxPlain_MouseUp;

            if (UseCheckBoxes)
                _ComboListBoxPlain.Visibility = Visibility.Hidden;
            else
                _ComboListBoxPlain.Visibility = Visibility.Visible;

            if (ItemsSource != null)
            {
                // Covers an ItemsSource set before the template existed, when OnItemsSourceChanged
                // had no lists to update.
                _ComboListBox.ItemsSource = (IEnumerable)ItemsSource;
                _ComboListBoxPlain.ItemsSource = (IEnumerable)ItemsSource;
                UpdateSelectedValues();
            }
        }

        private void ClosePreviewBox()
        {
            _ComboPreviewBox.IsOpen = false;
        }

        private void OpenPreviewBox()
        {
            // Focus moves into the visible list so that the KeyUp handler can receive Tab and
            // Escape.
            _ComboPreviewBox.IsOpen = true;
            if (UseCheckBoxes)
                _ComboListBox.Focus();
            else
                _ComboListBoxPlain.Focus();
        }

        #region Events

        private void _ComboListBox_KeyUp(object sender, KeyEventArgs e)
        {
            switch (e.Key)
            {
                case Key.Tab:
                case Key.Escape:
                    ClosePreviewBox();
                    // Focus goes back to the button once the popup is closed, so keyboard
                    // navigation continues from the control.
                    _ComboButton.Focus();
                    break;
            }
        }

        private void _ComboPreviewBox_Closed(object sender, EventArgs e)
        {
            UpdateSelectedValues();
        }

        private void _ComboButton_Click(object sender, RoutedEventArgs e)
        {
            OpenPreviewBox();
        }

        /// <summary>
        /// Update the CheckedValues-items, when a different value is selected in the plainl listbox.
        /// </summary>
        private void _ComboListBoxPlain_MouseUp(object sender, MouseButtonEventArgs e)
        {
            foreach (var item in _ComboListBox.Items)
            {
                // The comparison is by reference. It matches because both lists are bound to the
                // same source and so hold the same item objects. All other items are cleared,
                // which leaves at most one item checked.
                if (item == _ComboListBoxPlain.SelectedItem)
                    item.GetType().GetProperty("IsChecked").SetValue(item, true, null);
                else
                    item.GetType().GetProperty("IsChecked").SetValue(item, false, null);
            }

            // This runs before closing the popup, so the Closed handler then recalculates the same
            // value and makes no further change.
            UpdateSelectedValues();
            ClosePreviewBox();
        }

        #endregion

        #region properties

        public object ItemsSource
        {
            get { return GetValue(ItemsSourceProperty); }
            set { SetValue(ItemsSourceProperty, value); }
        }

        public string SelectedValues
        {
            get { return (string)GetValue(SelectedValuesProperty); }
            set { SetValue(SelectedValuesProperty, value); }
        }

        public string DefaultText
        {
            get { return (string)GetValue(DefaultTextProperty); }
            set { SetValue(DefaultTextProperty, value); }
        }

        public bool UseCheckBoxes
        {
            get { return (bool)GetValue(UseCheckBoxesProperty); }
            set { SetValue(UseCheckBoxesProperty, value); }
        }

        private static void OnItemsSourceChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            var comboBox = sender as ComboBoxWithCheckBoxes;

            // ItemsSource can be set before the template is applied. Until then the template
            // parts are null, and OnApplyTemplate passes the source on instead.
            if (comboBox != null && comboBox._ComboListBox != null && comboBox._ComboListBoxPlain != null)
            {
                comboBox._ComboListBox.ItemsSource = (IEnumerable)comboBox.ItemsSource;
                comboBox._ComboListBoxPlain.ItemsSource = (IEnumerable)comboBox.ItemsSource;
                // Runs only when both lists exist. Otherwise the template is not yet applied and
                // InitializeComboBoxWithCheckBoxes does this work later.
                comboBox.UpdateSelectedValues();
            }
        }

        private static void OnUseCheckBoxesChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            var comboBox = sender as ComboBoxWithCheckBoxes;

            if (comboBox != null && comboBox._ComboListBoxPlain != null)
            {
                // Only the visibility changes here: SelectedValues keeps its old text until the
                // next recalculation. Hidden still reserves layout space, unlike Collapsed.
                if (comboBox.UseCheckBoxes)
                    comboBox._ComboListBoxPlain.Visibility = Visibility.Hidden;
                else
                    comboBox._ComboListBoxPlain.Visibility = Visibility.Visible;
            }
        }

        #endregion
    }
}
