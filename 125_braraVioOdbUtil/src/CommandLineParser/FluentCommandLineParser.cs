// The fluent command line parser that Program imports from braraVio.Common.CommandLineParser:
// no served package has this API, so it holds the members Program calls. Options are given as
// -x value or --long value; a required option that is missing is an error.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using System.Reflection;

namespace braraVio.Common.CommandLineParser
{
    /// <summary>
    /// Each Setup call records one option. Parse then fills the properties of Object from the
    /// arguments, in the order the options were set up, and it collects every failure instead of
    /// stopping at the first.
    /// </summary>
    public class FluentCommandLineParser<T> where T : new()
    {
        private readonly List<Option> _options = new List<Option>();

        public T Object { get; } = new T();

        public Option Setup<TProperty>(Expression<Func<T, TProperty>> property)
        {
            // The lambda's body must be a plain property access such as x => x.File. A field, a
            // method call or a boxing conversion makes one of these casts throw
            // InvalidCastException.
            var option = new Option((PropertyInfo)((MemberExpression)property.Body).Member);
            _options.Add(option);
            return option;
        }

        public ParserResult Parse(string[] args)
        {
            var errors = new List<string>();
            foreach (var option in _options)
            {
                // Only the first exact match counts, so -f=a.odb is not recognised and a repeated
                // -f is not read.
                var at = Array.FindIndex(args, a => a == "-" + option.ShortName || a == "--" + option.LongName);
                // The raw next argument is written by reflection, so the property must accept a
                // string. It is taken even when it looks like an option: -f -v sets the property
                // to -v.
                if (at >= 0 && at + 1 < args.Length) option.Property.SetValue(Object, args[at + 1]);
                else if (at >= 0 || option.IsRequired) errors.Add($"Option '{option.ShortName}:{option.LongName}' {(at >= 0 ? "has no value" : "is required")}.");
                else if (option.Default != null) option.Property.SetValue(Object, option.Default);
            }
            // ErrorText gets one line per failure, for example: Option 'f:file' is required.
            return new ParserResult(errors);
        }

        public class Option
        {
            internal Option(PropertyInfo property) { Property = property; }
            internal PropertyInfo Property { get; }
            internal char ShortName { get; private set; }
            internal string LongName { get; private set; }
            internal bool IsRequired { get; private set; }
            internal object Default { get; private set; }
            public Option As(char shortName, string longName) { ShortName = shortName; LongName = longName; return this; }
            public Option Required() { IsRequired = true; return this; }
            public Option SetDefault(object value) { Default = value; return this; }
        }
    }

    public class ParserResult
    {
        internal ParserResult(IList<string> errors) { ErrorText = string.Join(Environment.NewLine, errors); HasErrors = errors.Count > 0; }
        public bool HasErrors { get; }
        public string ErrorText { get; }
    }
}
