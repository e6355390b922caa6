/*
 * Marks a method with a FormatterMode. The only constructor requires a mode, and it overwrites the
 * JSON initializer of Mode before any caller can read it.
 */
using System;

namespace braraVio.Common.ServiceModel.ComponentModel
{
    /// <summary>
    /// Specify client/service formatter mode.
    /// </summary>
    [global::System.ComponentModel.DefaultProperty("Mode")]
    [global::System.AttributeUsage(global::System.AttributeTargets.Method)]
    public class FormatterModeAttribute: Attribute
    {
        public FormatterMode Mode { get; set; } = FormatterMode.JSON;

        public FormatterModeAttribute(FormatterMode mode)
        {
            Mode = mode;
        }
    }
}
