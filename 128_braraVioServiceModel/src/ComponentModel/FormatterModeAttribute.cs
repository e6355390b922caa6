/*
 * Defines the two wire formats, binary and JSON, and an attribute that tags a method with one of
 * them.
 */
using System;
using System.ComponentModel;

namespace braraVio.ServiceModel.ComponentModel
{
    public enum FormatterMode
    {
        Binary,
        JSON
    }
    
    [DefaultProperty("Mode")]
    [AttributeUsage(AttributeTargets.Method)]
    public class FormatterModeAttribute : Attribute
    {
        /// <summary>
        /// The JSON default is never seen through the public constructor, which always assigns
        /// Mode.
        /// </summary>
        private FormatterMode _mode = FormatterMode.JSON;

        public FormatterMode Mode
        {
            get
            {
                return _mode;
            }

            set
            {
                _mode = value;
            }
        }

        public FormatterModeAttribute(FormatterMode mode)
        {
            Mode = mode;
        }
    }
}
