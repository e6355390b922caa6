/*
 * Describes a registered context by instance id, title, module name and connection string. It is
 * built either by copying another IContextReference or from explicit values. The instance id is
 * kept in the base class's ObjectId, Name is an alias of ModuleName, and the string setters go
 * through SetPropertyValue.
 */
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Data.Contracts;
using braraVio.Data.Shared;
using System;

namespace braraVio.Licensing.Shared
{
	public class SecurityReference : BaseWithModificationInfo, IContextReference
	{
		#region Fields

		private static readonly ILog _logger = LoggerExtensions.Logger( typeof( SecurityReference ) );

		private string _connectionString;

		private string _moduleName;

		private string _title;

		#endregion

		public string ConnectionString
		{
			get => _connectionString;
			set => SetPropertyValue( ref _connectionString, value );
		}

		public Guid InstanceId
		{
			get => ObjectId;
			set => ObjectId = value;
		}

		public string ModuleName
		{
			get => _moduleName;
			set => SetPropertyValue( ref _moduleName, value );
		}

		public string Name
		{
			get => ModuleName;
			set => ModuleName = value;
		}

		public string Title
		{
			// With no title set, the instance id, formatted without braces, stands in.
			get => _title ?? InstanceId.ToStringWithoutBraces();
			set => SetPropertyValue( ref _title, value );
		}

		#region De/Constructors

		public SecurityReference( IContextReference context )
		{
			ObjectId = context.InstanceId;
			ConnectionString = context.ConnectionString;
			// Records the runtime type of the copied context, not its ModuleName.
			ModuleName = context.GetType().AssemblyQualifiedName;
			Title = context.Title;
		}

		public SecurityReference( Guid instanceId, string title, string moduleName, String connectionString )
		{
			ObjectId = instanceId;
			Title = title;
			ModuleName = moduleName;
			ConnectionString = connectionString;
		}

		#endregion
	}
}
