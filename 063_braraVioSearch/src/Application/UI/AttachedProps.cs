/*
 * Defines an attachable SortDescription property that re-sorts the item view of the ListView it is
 * set on.
 */
using System.Windows;
using System.Windows.Controls;
using System.ComponentModel;

namespace braraVio.Search.Application.UI
{
    public class AttachedProps : DependencyObject
    {
        public static readonly DependencyProperty SortDescriptionProperty =
            DependencyProperty.RegisterAttached("SortDescription", typeof(SortDescription), typeof(AttachedProps), new UIPropertyMetadata(OnSortDescriptionPropertyChanged));

        public static SortDescription GetSortDescription(DependencyObject d)
        {
            return (SortDescription)d.GetValue(SortDescriptionProperty);
        }

        /// <summary>
        /// Takes object and passes it to SetValue unchanged, so the property change handler casts
        /// it to SortDescription.
        /// </summary>
        public static void SetSortDescription(DependencyObject d, object value)
        {
            d.SetValue(SortDescriptionProperty, value);
        }

        /// <summary>
        /// Clears the existing descriptions before adding the new one, so the list is sorted by one
        /// key only. Setting a second column replaces the first column's sort instead of adding to
        /// it.
        /// </summary>
        static void OnSortDescriptionPropertyChanged(DependencyObject source, DependencyPropertyChangedEventArgs e)
        {
            var lv = source as ListView;
            lv.Items.SortDescriptions.Clear();            
            lv.Items.SortDescriptions.Add((SortDescription)e.NewValue);
        }
    }
}
