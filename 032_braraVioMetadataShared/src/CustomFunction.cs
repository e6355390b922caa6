/*
 * Describes a user-defined function by its expression, comment, return type and argument types.
 * Argument types are stored as a single comma-separated string of PropertyType names in
 * ArgumentsValue. Arguments and ArgumentTypes parse that string again on every read, and the
 * Arguments setter rebuilds it. Parsing trims each entry and maps a name it cannot parse to
 * AnsiString.
 */
using log4net;
using Newtonsoft.Json;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Metadata.Contracts;
using System;

namespace braraVio.Metadata.Shared
{
    /// <summary>
    /// Represents a custom function
    /// </summary>
    public class CustomFunction : BaseWithProperties, ICustomFunction
	{
		/// <summary>
		/// Used both to build and to split ArgumentsValue, so the two sides always agree on the
		/// separator.
		/// </summary>
		public const string ArgumentsDelimiter = ",";

		private string _comment;
		private string _expression;
		private PropertyType _returnType;
		private string _argumentsValue;

		public CustomFunction()
			: this(Guid.NewGuid())
		{

		}

		public CustomFunction(Guid objectId)
			: base(objectId)
		{

		}

		#region public properties

		public override string GroupName
		{
			get
			{
				// The prefix is fixed rather than taken from GetType(), so any subclass shares the
				// same group name pattern.
				return "CustomFunction." + ObjectId.ToStringWithoutBraces();
			}
		}

		public PropertyDescriptor[] Arguments
		{
			get
			{
				// A null or empty string means the function takes no arguments.
				if (string.IsNullOrEmpty(ArgumentsValue))
				{
					return Array.Empty<PropertyDescriptor>();
				}

				// Empty entries are dropped, so "AnsiString,,AnsiString" gives two descriptors; a
				// blank entry such as " " survives the split and becomes AnsiString after
				// trimming.
				var arguments = ArgumentsValue.Split(new [] { ArgumentsDelimiter }, StringSplitOptions.RemoveEmptyEntries);
                if (arguments.Length == 0)
                {
                    return Array.Empty<PropertyDescriptor>();
                }

                var returnValues = new PropertyDescriptor[arguments.Length];

				for (var index = 0; index < arguments.Length; index++)
				{
					var value = arguments[index];

					// Enum.TryParse is case-sensitive here and also accepts numeric text, so
					// "ansistring" falls back to AnsiString while "3" becomes (PropertyType)3;
					// SystemType is then looked up in DataProperty's map for the chosen type.
					var propertyType = Enum.TryParse<PropertyType>(value.Trim(), out var propType) ? propType : PropertyType.AnsiString;
					var descriptor = new PropertyDescriptor
					{
						PropertyType = propertyType,
						SystemType = DataProperty.PropertyTypeToSystemTypeMap[propertyType]
					};

                    returnValues[index] = descriptor;
				}

				return returnValues;
			}
			set
			{
				// A null or empty array stores null rather than an empty string; both read back as
				// no arguments.
				if (value == null || value.Length == 0)
				{
					ArgumentsValue = null;
				}
				else
				{
					var builder = new System.Text.StringBuilder();

					foreach (var descriptor in value)
					{
						if (builder.Length > 0)
						{
							builder.Append(ArgumentsDelimiter);
						}

						// Only PropertyType is stored, written as its enum name; SystemType is
						// rebuilt from the map on read. Two AnsiString arguments give
						// "AnsiString,AnsiString".
						builder.Append(descriptor.PropertyType);
					}
					
					ArgumentsValue = builder.ToString();
				}

				// ArgumentTypes is derived from ArgumentsValue, so its change is announced here;
				// assigning ArgumentsValue directly does not raise ArgumentTypes.
				OnPropertyChanged(nameof(ArgumentsValue));
				OnPropertyChanged(nameof(ArgumentTypes));
			}
		}

		public PropertyType[] ArgumentTypes
		{
			get
			{
				return GetArgumentTypes(ArgumentsValue);
			}
		}

		public string ArgumentsValue
		{
			get
			{
				return _argumentsValue;
			}
			set
			{
				SetPropertyValue(ref _argumentsValue, value, nameof(ArgumentsValue));
			}
		}

		public string Comment
		{
			get
			{
				return _comment;
			}
			set
			{
				SetPropertyValue(ref _comment, value, nameof(Comment));
			}
		}

		public string Expression
		{
			get
			{
				return _expression;
			}
			set
			{
				SetPropertyValue(ref _expression, value, nameof(Expression));
			}
		}

		public PropertyType ReturnType
		{
			get
			{
				return _returnType;
			}
			set
			{
				SetPropertyValue(ref _returnType, value, nameof(ReturnType));
			}
		}
		#endregion

		#region methods

		protected override IPropertyGroup LoadPropertyGroup()
		{
			// Builds the group locally from ObjectId and GroupName, without any data facade.
			return new PropertyGroup(ObjectId, GroupName);
		}

		/// <summary>
		/// As in Arguments, names here are trimmed before parsing and an unknown name falls
		/// back to AnsiString.
		/// </summary>
		private static PropertyType[] GetArgumentTypes(string arguments)
		{
			if (string.IsNullOrEmpty(arguments))
			{
				return Array.Empty<PropertyType>();
			}

			var types = arguments.Split(new[] { ArgumentsDelimiter }, StringSplitOptions.RemoveEmptyEntries);

            if (types.Length == 0)
            {
                return Array.Empty<PropertyType>();
            }

			PropertyType[] returnTypes = new PropertyType[types.Length];
			int index = 0;

			foreach (var type in types)
			{
				returnTypes[index++] = Enum.TryParse<PropertyType>(type.Trim(), out PropertyType argumentType) ? argumentType : PropertyType.AnsiString;
			}

			return returnTypes;
		}
        #endregion

		/// <summary>
		/// Explicit IDataEntityBase.IsNew forwards to the inherited IsNew.
		/// </summary>
		bool IDataEntityBase.IsNew => IsNew;
	}
}
