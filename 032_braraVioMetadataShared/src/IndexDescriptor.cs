/*
 * Describes an SQL index on a table: uniqueness, an auto-count flag, position, string length, the
 * SQL and parser expressions, and the owning table both as an id and as an optional
 * TableDescriptor object. Further settings live in a property group, fetched from the shared
 * metadata facade when that service is registered and otherwise built empty. Only DataProperty
 * elements can be added to or removed from that group.
 */
using log4net;
using Newtonsoft.Json;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Metadata.Contracts;
using System;

namespace braraVio.Metadata.Shared
{
	/// <summary>
	/// SQL Index definition
	/// </summary>
	public class IndexDescriptor : BaseWithTitle, IIndexDescriptor
	{
		private static readonly ILog _logger = typeof(IndexDescriptor).Logger();

		private ISharedMetadataFacade _dataFacade;
		private bool _isAutoCount;
		private bool _isUnique;
		private string _parserExpression;
		private int _position;
		private string _sqlExpression;
		private int? _stringLength;
		private Guid _tableObjectId;

        #region public properties

        [JsonIgnore]
		public override string GroupName
		{
			get
			{
				return GetType().Name + "." + ObjectId.ToStringWithoutBraces();
			}
		}

		public bool IsAutoCount
		{
			get
			{
				return _isAutoCount;
			}
			set
			{
				SetPropertyValue(ref _isAutoCount, value, nameof(IsAutoCount));
			}
		}

		public bool IsUnique
		{
			get
			{
				return _isUnique;
			}
			set
			{
				SetPropertyValue(ref _isUnique, value, nameof(IsUnique));
			}
		}

		public string ParserExpression
		{
			get
			{
				return _parserExpression;
			}
			set
			{
				SetPropertyValue(ref _parserExpression, value, nameof(ParserExpression));
			}
		}

		public int Position
		{
			get
			{
				return _position;
			}
			set
			{
				SetPropertyValue(ref _position, value, nameof(Position));
			}
		}

		public int? StringLength
		{
			get
			{
				return _stringLength;
			}
			set
			{
				SetPropertyValue(ref _stringLength, value, nameof(StringLength));
			}
		}

		public string SqlExpression
		{
			get
			{
				return _sqlExpression;
			}
			set
			{
				SetPropertyValue(ref _sqlExpression, value, nameof(SqlExpression));
			}
		}

		/// <summary>
		/// TableInstance is a plain auto-property: setting it raises no change notification and
		/// does not update TableObjectId, so callers must keep the two in step.
		/// </summary>
		public ITableDetails Table => TableInstance;

		public TableDescriptor TableInstance { get; set; }

		public Guid TableObjectId
		{
			get
			{
				return _tableObjectId;
			}
			set
			{
				SetPropertyValue(ref _tableObjectId, value, nameof(TableObjectId));
			}
		}

		private ISharedMetadataFacade DataFacade
		{
			get
			{
				// Resolves ISharedMetadataFacade directly from the component factory rather than
				// through ISharedMetadataContext. An absent service leaves the field null, and the
				// check repeats on every access; the private setter lets a facade be assigned
				// without the lookup.
				return _dataFacade ?? (_dataFacade = ComponentFactory.HasService<ISharedMetadataFacade>() ? ComponentFactory.GetService<ISharedMetadataFacade>() : null);
			}
			set
			{
				_dataFacade = value;
			}
		}
		#endregion

		#region public methods

		public IndexDescriptor()
			: base(Guid.NewGuid())
		{

		}

		public IndexDescriptor(Guid objectId)
			: base(objectId)
		{

		}

		/// <summary>
		/// Only the name is set here; every other setting keeps its default.
		/// </summary>
		public IndexDescriptor(Guid objectId, string name)
			: base(objectId)
		{
			Name = name;
		}

		/// <summary>
		/// Only DataProperty is accepted; any other type throws ArgumentException, and a null
		/// element throws NullReferenceException.
		/// </summary>
		public void Add(IDataEntityBase element)
		{
			if (element is DataProperty property)
			{
				AddProperty(property);
			}
			else
			{
				throw new ArgumentException("Cannot add an element of type '" + element.GetType().FullName + "'");
			}
		}

		protected override IPropertyGroup LoadPropertyGroup()
		{
			// The facade's group is used first, and a new local group is used when there is no
			// facade or it returns null.
			return DataFacade?.GetPropertyGroup(ObjectId, true) ?? (IPropertyGroup)new PropertyGroup(ObjectId, GroupName);
		}

		public void Remove(IDataEntityBase element)
		{
			// Same type rule as Add.
			if (element is DataProperty property)
			{
				RemoveProperty(property);
			}
			else
			{
				throw new ArgumentException("Cannot remove an element of type '" + element.GetType().FullName + "'");
			}
		}

		public override string ToString()
		{
			// The ObjectId comes first and keeps the default lowercase Guid text, for example
			// "IndexDescriptor: <guid>|IX_Name|0".
			return string.Format("IndexDescriptor: {0}|{1}|{2}", ObjectId, Name, Position);
		}
        #endregion

		/// <summary>
		/// Explicit IDataEntityBase.IsNew forwards to the inherited IsNew.
		/// </summary>
		bool IDataEntityBase.IsNew => IsNew;
	}
}
