/*
 * Wraps one AttributeValue as a leaf node of the tree, exposing its name, a readable validity
 * period and its string date value as a nullable DateTime. The model's PropertyChanged is listened
 * to so that a change of ValidFrom or ValidTo is raised again as a change of Period, keeping bound
 * text current.
 */
using braraVio.CRM.Attributes.DataModel;
using braraVio.CRM.Attributes.Gui.Resources.Localization;
using System;

namespace braraVio.CRM.Attributes.Gui.ViewModel
{
    public class AttributeValueViewModel : TreeViewItemViewModel
    {
        /// <summary>
        /// Passing false means no placeholder child is added, so this node never lazy-loads
        /// anything.
        /// </summary>
        public AttributeValueViewModel(AttributeValue attributeValue, AttributeViewModel parentAttribute)
            : base(parentAttribute, false)
        {
            Value = attributeValue;
            // IsInSet is copied once from the model here; nothing in this class updates it later.
            IsInSet = attributeValue.IsInSet;
            Value.PropertyChanged += (sender, e) => OnPropertyChanged(e.PropertyName);
        }

        private void OnPropertyChanged(string propertyName)
        {
            if (propertyName == nameof(Value.ValidFrom) || propertyName == nameof(Value.ValidTo))
            {
                InvokePropertyChanged(nameof(Period));
            }
        }

        public AttributeValue Value { get; set; }
        public string AttributeValueName { get { return Value.Name; } }
        public string Period { get { return DateToTextConverter(Value.ValidFrom, Value.ValidTo); } }
        public DateTime? DateValue {
            get {
                // The model keeps the date as a string; empty or unparsable text reads as null.
                return DateTime.TryParse(Value.DateValue, out DateTime parsedTime) ? parsedTime : (DateTime?)null;
            }
            set
            {
                // Writes the current culture's short date string, or an empty string for null or
                // the OLE Automation zero date, which TryParse above reads back with the same
                // culture.
                Value.DateValue = GetValueAsNullableDate(value);
            }
        }

        /// <summary>
        /// Only an end date gives " &lt;" + Label_To + date + "&gt;", only a start date gives "
        /// &lt;" + Label_From + date + "&gt;", and both give "&lt;start - end&gt;" with no leading
        /// space.
        /// </summary>
        private string DateToTextConverter(DateTime? validFrom, DateTime? validTo)
        {
            if (validFrom == null && validTo == null)
            {
                return string.Empty;
            }
            else
            {
                if (validFrom == null)
                {
                    return " <" + Strings.Label_To + GetValueAsNullableDate(validTo) + ">";
                }
                else
                {
                    if (validTo == null)
                    {
                        return " <" + Strings.Label_From + GetValueAsNullableDate(validFrom) + ">";
                    }
                    else
                    {
                        return "<" + GetValueAsNullableDate(validFrom) + " - " + GetValueAsNullableDate(validTo) + ">";
                    }
                }
            }
        }

        private string GetValueAsNullableDate(DateTime? value)
        {
            // The OLE Automation zero date is treated like a missing date and shown as empty text.
            if (value == null || value == DateTime.FromOADate(0))
            {
                return string.Empty;
            }
            else
            {
                return ((DateTime)value).ToShortDateString();
            }
        }
    }
}
