/*
 * Chooses a WPF DataTemplate for IPortalDomain items. It reads, through reflection, the property
 * named by each DynamicDataTemplate entry and compares that property's value with the entry's
 * Value. Entries are tried in collection order and the first match wins. When none matches, or the
 * item is not an IPortalDomain, the base selector decides. DynamicDataTemplate holds Selector,
 * Value and DataTemplate as dependency properties so XAML can set or bind them.
 */
using System;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;

using braraVio.DataConnect.Model;

namespace braraVio.PortalConnector.ComponentModel {
    /// <summary>
    /// Child elements written inside the selector in XAML are added to Templates.
    /// </summary>
    [System.Windows.Markup.ContentProperty("Templates")]
    public class DynamicTemplateSelector : DataTemplateSelector {
        private DataTemplateCollection _templates;
        /// <summary>
        /// Created on first access, so callers and XAML never see a null collection.
        /// </summary>
        public DataTemplateCollection Templates {
            get {
                return this._templates ?? (this._templates = new DataTemplateCollection());
            }
        }

        /// <summary>
        /// Converts templateValue to value's runtime type and compares with Equals; for an int
        /// property, "3" matches 3, "abc" fails with FormatException and "9999999999" with
        /// OverflowException, both giving false. value must be non-null.
        /// </summary>
        private static bool ValueMatches(object value, object templateValue) {
            try {
                return value.Equals(Convert.ChangeType(templateValue, value.GetType()));
            } catch(InvalidCastException) {
                return false;
            } catch(FormatException) {
                return false;
            } catch(OverflowException) {
                return false;
            }
        }

        public override DataTemplate SelectTemplate(object item, DependencyObject container) {
            if(item is IPortalDomain) {
                var s = (IPortalDomain)item;
                // Each entry must be a DynamicDataTemplate or the cast throws.
                foreach(DynamicDataTemplate template in this.Templates) {
                    var property = s.GetType().GetProperty(template.Selector);
                    // Value, often a XAML string, is converted to the property's runtime type
                    // before comparing, e.g. "True" becomes true for a bool property. A null
                    // property value or an unconvertible Value skips the template.
                    var value = property != null ? property.GetValue(s) : null;
                    if(value != null && ValueMatches(value, template.Value)) {
                        return template.DataTemplate;
                    }
                }
                return base.SelectTemplate(item, container);
            } else {
                return base.SelectTemplate(item, container);
            }
        }
    }
    public class DynamicDataTemplate : DependencyObject {
        public static readonly DependencyProperty SelectorProperty =
            DependencyProperty.Register("Selector", typeof(string), typeof(DynamicDataTemplate));

        public string Selector {
            get { return (string)GetValue(SelectorProperty); }
            set { SetValue(SelectorProperty, value); }
        }

        public static readonly DependencyProperty ValueProperty =
            DependencyProperty.Register("Value", typeof(object), typeof(DynamicDataTemplate));

        public object Value {
            get { return GetValue(ValueProperty); }
            set { SetValue(ValueProperty, value); }
        }

        public static readonly DependencyProperty DataTemplateProperty =
            DependencyProperty.Register("DataTemplate", typeof(DataTemplate), typeof(DynamicDataTemplate));

        public DataTemplate DataTemplate {
            get { return (DataTemplate)GetValue(DataTemplateProperty); }
            set { SetValue(DataTemplateProperty, value); }
        }
    }
}
