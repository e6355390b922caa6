/*
 * Maps one row of the CustomFunctions table: a named expression with a comment, a return type and
 * a list of argument types. The argument types are stored as one delimiter-joined string in the
 * Arguments column. Arguments and ArgumentTypes are parsed views over that string, and ReturnType
 * is an enum view over a short column. Changes are written either by staging them on an Entity
 * Framework context in Save, or by calling a stored procedure in SaveAsync, which reads back the
 * database-assigned UniqueId.
 */
using System;
using System.Data;
using TB.ComponentModel;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data.Common;
using System.Data.Entity;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using Autofac;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Metadata.Contracts;

namespace braraVio.Metadata.Entity
{
	[Table("CustomFunctions")]
	public sealed class CustomFunction : EntityWithProperties, ICustomFunction
	{
		public const string ArgumentsDelimiter = ",";

		private static readonly ILog _logger = typeof(CustomFunction).Logger();

		private string _arguments;
		private short _returnTypeValue = (short)PropertyType.String;
		private PropertyType[] _argumentTypes;
		private string _comment;
		private string _expression;
		/// <summary>
		/// Guards the _argumentTypes field that GetArgumentTypes reads.
		/// </summary>
		private readonly object _syncLock = new object();

		#region Constructors

		public CustomFunction()
		{
		}

		public CustomFunction(string name)
		{
			Name = name;
		}

		public CustomFunction(Guid objectId, string name) : this(name)
		{
			ObjectId = objectId;
		}

		#endregion

		#region Properties
		
		[NotMapped]
		public PropertyDescriptor[] Arguments
		{
			get
			{
				// Each entry is trimmed, and any entry that fails to parse becomes the default
				// PropertyType. Empty entries are dropped, so "String,,String" yields two
				// descriptors. SystemType comes from the DataProperty.DefaultSystemTypes table.
				if (string.IsNullOrEmpty(ArgumentValues))
				{
					return new PropertyDescriptor[0];
				}
				var arguments = ArgumentValues.Split(new[] { ArgumentsDelimiter }, StringSplitOptions.RemoveEmptyEntries);
				if (arguments.Length == 0)
				{
					return new PropertyDescriptor[0];
				}
				var args = new PropertyDescriptor[arguments.Length];
				for (var index = 0; index < arguments.Length; index++)
				{
					var type = Enum.TryParse(arguments[index].Trim(), out PropertyType argType) ? argType : default(PropertyType);
					var desc = new PropertyDescriptor
					{
						PropertyType = type,
						SystemType = DataProperty.DefaultSystemTypes[type]
					};
					args[index] = desc;
				}
				return args;
			}
			set
			{
				lock (_syncLock)
				{
					_argumentTypes = null;
				}
				// A null or empty array stores null rather than an empty string. Otherwise only
				// the PropertyType names are kept, joined by the delimiter; other descriptor
				// fields are not persisted.
				if (value == null || value.Length == 0)
				{
					ArgumentValues = null;
				}
				else
				{
					var sb = new StringBuilder();
					foreach (var type in value)
					{
						if (sb.Length > 0)
						{
							sb.Append(ArgumentsDelimiter);
						}
						sb.Append(type.PropertyType);
					}
					ArgumentValues = sb.ToString();
				}
				OnPropertyChanged("ArgumentValues");
				OnPropertyChanged("ArgumentTypes");
			}
		}

		[Column("Arguments")]
		public string ArgumentValues
		{
			get { return _arguments; }
			set
			{
				// Clearing the field first means GetArgumentTypes parses the new value instead of
				// returning an older array.
				_argumentTypes = null;
				if (string.IsNullOrEmpty(value))
				{
					SetPropertyValue(ref _arguments, value, "ArgumentValues");
				}
				else
				{
					// Normalize the argument types
					var args = GetArgumentTypes(value);
					var sb = new StringBuilder();
					foreach (var arg in args)
					{
						if (sb.Length > 0)
						{
							sb.Append(ArgumentsDelimiter);
						}
						sb.Append(arg);
					}
					SetPropertyValue(ref _arguments, sb.ToString(), "ArgumentValues");
				}
				// Arguments and ArgumentTypes are derived from this text, so their listeners are
				// notified as well.
				OnPropertyChanged("Arguments");
				OnPropertyChanged("ArgumentTypes");
			}
		}

		[NotMapped]
		public PropertyType[] ArgumentTypes => GetArgumentTypes(ArgumentValues);

		public string Comment
		{
			get { return _comment; }
			set { SetPropertyValue(ref _comment, value, nameof(Comment)); }
		}

		public string Expression
		{
			get { return _expression; }
			set { SetPropertyValue(ref _expression, value, nameof(Expression)); }
		}

		public override bool IsModified
		{
			// The function also counts as modified when only its attached data properties have
			// changed.
			get => base.IsModified || (base.InternalDataProperties?.IsModified ?? false);
			set => base.IsModified = value;
		}

		protected override ILog Logger => _logger;

		protected override ILifetimeScope Scope => MetadataInstance.Scope;

		[NotMapped]
		public PropertyType ReturnType
		{
			get
			{
				try
				{
					return (PropertyType)ReturnTypeValue;
				}
				catch
				{
					_logger.Warn($"INVALID ReturnType value in database: '{ReturnTypeValue}'");
					return default(PropertyType);
				}
			}
			// Storing goes through ReturnTypeValue, so the column and the ReturnType notification
			// stay in step.
			set { ReturnTypeValue = (short)value; }
		}

		[Column("ReturnType")]
		public short ReturnTypeValue
		{
			get { return _returnTypeValue; }
			set
			{
				SetPropertyValue(ref _returnTypeValue, value, nameof(ReturnTypeValue));
				OnPropertyChanged("ReturnType");
			}
		}

		#endregion

		#region Methods

		protected override TContext CreateDataContext<TContext>()
		{
			// The connection string of the owning metadata instance is passed to the context
			// constructor parameter of type string.
			return Scope.Resolve<TContext>(new TypedParameter(typeof(string), MetadataInstance.ConnectionString));
		}

		/// <summary>
		/// Comment and Expression are cleared through their fields, so no change notifications are
		/// raised. Arguments and return type are left unchanged. IsModified is forced true so the
		/// cleared state is written on the next save.
		/// </summary>
		public override void ResetToDefault()
		{
			_comment = null;
			_expression = null;
			if (Properties.Count > 0)
			{
				Properties.Clear();
			}
			IsModified = true;
		}

		public override void Save<T>(T context)
		{
			var db = context.ArgumentIsOfType<DataContext>();
			// A UniqueId of 0 marks a function that has never been stored, so it is added as a new
			// row. A stored, modified function instead has its values copied onto the tracked
			// database copy, and a missing copy throws. Either way the changes are only staged on
			// the context.
			if (UniqueId == 0)
			{
				db.CustomFunctions.Add(this);
			}
			else if (IsModified)
			{
				var dbMetadata = db.CustomFunctions.FirstOrDefault(p => p.ObjectId == ObjectId);
				if (dbMetadata == null)
				{
					throw new EntityNotFoundException(ObjectId);
				}
				context.Entry(dbMetadata).CurrentValues.SetValues(this);
				context.Entry(dbMetadata).State = EntityState.Modified;
			}
			// Data properties are saved even when the function itself is unchanged. The modified
			// flag is cleared only after both are staged.
			base.InternalDataProperties?.Save(context);
			IsModified = false;
		}

		public override async Task SaveAsync<T>(T context)
		{
			var db = context.ArgumentIsOfType<DataContext>();
			using (var command = db.Database.Connection.CreateCommand())
			{
				command.CommandType = CommandType.StoredProcedure;
				command.CommandText = "[org].[spInsertCustomFunction]";
				command.Parameters.Add(new SqlParameter("@currentUser", CurrentUser.ObjectId));
				command.Parameters.Add(new SqlParameter("@objectId", ObjectId));
				// Null strings are sent as DBNull because SqlParameter does not treat a null value
				// as SQL NULL.
				command.Parameters.Add(new SqlParameter("@name", (object)Name ?? DBNull.Value));
				command.Parameters.Add(new SqlParameter("@expression", (object)Expression ?? DBNull.Value));
				command.Parameters.Add(new SqlParameter("@arguments", (object)ArgumentValues ?? DBNull.Value));
				command.Parameters.Add(new SqlParameter("@returnType", ReturnTypeValue));
				command.Parameters.Add(new SqlParameter("@comment", (object)Comment ?? DBNull.Value));
				command.Parameters.Add(new SqlParameter("@uniqueId", SqlDbType.Int) { Direction = ParameterDirection.Output });
				await SaveAsync(context, command);
				// The output parameter is read only after the command has finished. It gives a
				// newly inserted function its database UniqueId.
				UniqueId = command.Parameters["@uniqueId"].Value.To<int>();
			}
		}

		#region Helpers

		private PropertyType[] GetArgumentTypes(string arguments)
		{
			lock (_syncLock)
			{
				// A non-null cached array is returned as is and is not reparsed, which is why both
				// setters clear it before a new value is read.
				if (_argumentTypes != null)
				{
					return _argumentTypes;
				}
				if (string.IsNullOrEmpty(arguments))
				{
					return new PropertyType[0];
				}
				var values = arguments.Split(new[] { ArgumentsDelimiter }, StringSplitOptions.RemoveEmptyEntries);
				if (values.Length == 0)
				{
					return new PropertyType[0];
				}
				var args = new PropertyType[values.Length];
				var index = 0;
				foreach (var value in values)
				{
					args[index++] = Enum.TryParse(value.Trim(), out PropertyType argType) ? argType : default(PropertyType);
				}
				return args;
			}
		}

		#endregion

		#endregion
	}
}
