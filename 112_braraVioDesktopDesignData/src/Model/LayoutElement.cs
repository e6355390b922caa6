/*
 * Defines an abstract layout element for design data that can be persisted. It holds position and
 * size, alignment, expressions and static text, references to a font, a symbol and a symbol group,
 * and two translation groups, one for text and one for tooltips. Property setters go through
 * SetPropertyValue. Loading resolves an instance by id from the Autofac scope, reloads it through
 * an Entity Framework context, and refills its translations from a separate context on the
 * metadata connection string. Saving runs the stored-procedure command built by CreateCommand,
 * then saves translations and any data properties, and owns the connection and transaction only if
 * it opened them itself.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.Entity;
using System.Data.SqlClient;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Runtime.CompilerServices;
using braraVio.Desktop.Design.Contracts;
using braraVio.Desktop.Design.Contracts.ComponentModel;
using braraVio.Common.ComponentModel;
using braraVio.Common.Contracts;
using braraVio.Common.Contracts.Json;
using braraVio.Common.Diagnostics;
using braraVio.Common.Properties;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Design.Contracts.ComponentModel;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Entity;
using Autofac;
using Autofac.Core;
using log4net;
using Newtonsoft.Json;

namespace braraVio.Desktop.Design.Data.Model
{
	public abstract class LayoutElement : EntityWithProperties, ILayoutElement
	{
		#region static fields

		/// <summary>
		/// Shared by all instances; Save uses it to record a failure before rethrowing it.
		/// </summary>
		private static readonly ILog _logger = typeof(LayoutElement).Logger();

		#endregion

		#region static properties

		/// <summary>
		/// A process-wide default, read only by the HorizontalAlignment getter when no value is
		/// stored, so changing it affects every element whose stored value is null.
		/// </summary>
		public static braraVio.Design.Contracts.ComponentModel.HorizontalAlignment HorizontalAlignmentDefault { get; set; } = braraVio.Design.Contracts.ComponentModel.HorizontalAlignment.Left;

		/// <summary>
		/// A process-wide fallback for VerticalAlignment when VerticalAlignmentValue is null, used
		/// the same way as HorizontalAlignmentDefault.
		/// </summary>
		public static braraVio.Design.Contracts.ComponentModel.VerticalAlignment VerticalAlignmentDefault { get; set; } = braraVio.Design.Contracts.ComponentModel.VerticalAlignment.Middle;

		#endregion

		#region instance fields

		/// <summary>
		/// Assigned only through ContainerElement, which keeps ParentObjectId in step with it.
		/// </summary>
		private LayoutContainer _containerElement;

		private int _decimalDigits;

		private short _elementTypeValue;

		private string _expression;

		private Guid? _fontObjectId;

		private string _fontParserExpression;

		private double? _height;

		/// <summary>
		/// Null means unset: the getter falls back to HorizontalAlignmentDefault, and CreateCommand
		/// sends the null as DBNull.
		/// </summary>
		private short? _horizontalAlignmentValue;

		private bool _is3D;

		private double? _left;

		private int _position;

		private string _staticText;

		/// <summary>
		/// Navigation object whose ObjectId is copied into SymbolObjectId whenever SymbolElement is
		/// assigned.
		/// </summary>
		private Symbol _symbolElement;

		private SymbolGroup _symbolGroupElement;

		private Guid? _symbolGroupObjectId;

		private Guid? _symbolObjectId;

		/// <summary>
		/// Null here reads as StretchMode.Stretch through both SymbolStretchMode and
		/// SymbolStretchModeValue.
		/// </summary>
		private short? _symbolStretchModeValue;

		private string _tooltipExpression;

		private double? _top;

		private bool _useStandardFont;

		private short? _verticalAlignmentValue;

		private string _viewStateExpression;

		private double? _width;

		private Guid? _translationsObjectId;

		private Guid? _tooltipTranslationsObjectId;

		#endregion

		#region constructors

		/// <summary>
		/// Gives every element created without an id a new random Guid.
		/// </summary>
		protected LayoutElement()
			: this(Guid.NewGuid())
		{
		}

		protected LayoutElement(Guid objectId)
		{
			ObjectId = objectId;
			// Reset after ObjectId is assigned so that a fresh instance starts out unmodified.
			IsModified = false;
			// Each group gets this element and the name of the property that holds its reference
			// id.
			Translations = new TranslationGroup(this, nameof(TranslationsObjectId));
			TooltipTranslations = new TranslationGroup(this, nameof(TooltipTranslationsObjectId));
		}

		#endregion

		#region instance properties

		public virtual LayoutContainer ContainerElement
		{
			get => _containerElement;
			set
			{
				// The value is typed LayoutContainer, so the else branch runs only for null, which
				// clears both the reference and ParentObjectId.
				if (value is LayoutContainer container)
				{
					_containerElement = container;
					ParentObjectId = container.ObjectId;
				}
				else
				{
					_containerElement = null;
					ParentObjectId = null;
				}
			}
		}

		public int DecimalDigits
		{
			get => _decimalDigits;
			set => SetPropertyValue(ref _decimalDigits, value);
		}

		public LayoutElementType ElementType
		{
			// A plain cast with no range check, so a stored number outside the enum passes through
			// unchanged.
			get => (LayoutElementType)ElementTypeValue;
			set => ElementTypeValue = (short)value;
		}

		public short ElementTypeValue
		{
			get => _elementTypeValue;
			set => SetPropertyValue(ref _elementTypeValue, value);
		}

		public string Expression
		{
			get => _expression;
			set => SetPropertyValue(ref _expression, value);
		}

		public ILayoutFont Font
		{
			get => FontElement;
			// A null value clears FontElement. Unlike SymbolElement, assigning FontElement does
			// not update FontObjectId.
			set => FontElement = value?.ArgumentIsOfType<LayoutFont>();
		}

		public LayoutFont FontElement
		{
			get;
			set;
		}

		public Guid? FontObjectId
		{
			get => _fontObjectId;
			set => SetPropertyValue(ref _fontObjectId, value);
		}

		public string FontParserExpression
		{
			get => _fontParserExpression;
			set => SetPropertyValue(ref _fontParserExpression, value);
		}

		public LayoutFrame FrameElement
		{
			get;
			set;
		}

		public double? Height
		{
			// Null is never kept: setting null stores 0, and an unset field reads as 0. For
			// example, Height = null gives _height 0 and a getter result of 0.
			get => _height ?? 0;
			set => SetPropertyValue(ref _height, value ?? 0);
		}

		public HorizontalAlignment HorizontalAlignment
		{
			// For example, with no stored value and defaults unchanged this returns Left; setting
			// Right stores its short value and returns Right from then on.
			get => !HorizontalAlignmentValue.HasValue ? HorizontalAlignmentDefault : (HorizontalAlignment)HorizontalAlignmentValue.Value;
			set => HorizontalAlignmentValue = (short)value;
		}

		internal short? HorizontalAlignmentValue
		{
			get => _horizontalAlignmentValue;
			set => SetPropertyValue(ref _horizontalAlignmentValue, value);
		}

		public bool Is3D
		{
			get => _is3D;
			set => SetPropertyValue(ref _is3D, value);
		}

		public double? Left
		{
			get => _left ?? 0;
			set => SetPropertyValue(ref _left, value ?? 0);
		}

		public ILayoutContainer Parent
		{
			get => ContainerElement;
			set => ContainerElement = value.ArgumentIsOfType<LayoutContainer>();
		}

		public Guid? ParentObjectId
		{
			get;
			set;
		}

		public int Position
		{
			get => _position;
			set => SetPropertyValue(ref _position, value);
		}

		public string StaticText
		{
			get => _staticText;
			set => SetPropertyValue(ref _staticText, value);
		}

		public ISymbolGroup SymbolGroup
		{
			get => SymbolGroupElement;
			set => SymbolGroupElement = value.ArgumentIsOfType<SymbolGroup>();
		}

		internal SymbolGroup SymbolGroupElement
		{
			get => _symbolGroupElement;
			set
			{
				_symbolGroupElement = value;
				// Clearing the group with null also sets SymbolGroupObjectId to null, so the two
				// can't drift apart through this setter.
				SymbolGroupObjectId = value?.ObjectId;
			}
		}

		internal Guid? SymbolGroupObjectId
		{
			get => _symbolGroupObjectId;
			// Passes nameof(SymbolGroup) to SetPropertyValue as the property name instead of this
			// property's own name.
			set => SetPropertyValue(ref _symbolGroupObjectId, value, nameof(SymbolGroup));
		}

		public ISymbol Symbol
		{
			get => SymbolElement;
			// A null value clears both SymbolElement and SymbolObjectId without calling
			// ArgumentIsOfType.
			set => SymbolElement = value == null ? null : value.ArgumentIsOfType<Symbol>();
		}

		internal Symbol SymbolElement
		{
			get => _symbolElement;
			set
			{
				_symbolElement = value;
				SymbolObjectId = value?.ObjectId;
			}
		}

		internal Guid? SymbolObjectId
		{
			get => _symbolObjectId;
			set => SetPropertyValue(ref _symbolObjectId, value, nameof(Symbol));
		}

		public StretchMode SymbolStretchMode
		{
			// Reads the field directly, so an unset mode yields Stretch.
			get => !_symbolStretchModeValue.HasValue ? StretchMode.Stretch : (StretchMode)_symbolStretchModeValue.Value;
			set => SymbolStretchModeValue = (short)value;
		}

		internal short? SymbolStretchModeValue
		{
			// Because this getter substitutes Stretch for null, CreateCommand always sends a
			// concrete @symbolStretchMode and never DBNull.
			get => _symbolStretchModeValue ?? (short)StretchMode.Stretch;
			set => SetPropertyValue(ref _symbolStretchModeValue, value, nameof(SymbolStretchMode));
		}

		public string TooltipExpression
		{
			get => _tooltipExpression;
			set => SetPropertyValue(ref _tooltipExpression, value);
		}

		public string Tooltip
		{
			// Reading returns the group's CurrentValue. Writing adds or sets the entry for the
			// current UI culture name, for example "de-DE", so the same assignment under another
			// culture writes a different entry.
			get => TooltipTranslations.CurrentValue;
			set => TooltipTranslations.AddTranslation(Thread.CurrentThread.CurrentUICulture.Name, value);
		}

		public TranslationGroup TooltipTranslations
		{
			get;
			set;
		}

		public Guid? TooltipTranslationsObjectId
		{
			get => _tooltipTranslationsObjectId;
			set => SetPropertyValue(ref _tooltipTranslationsObjectId, value, nameof(TooltipTranslations));
		}

		public double? Top
		{
			get => _top ?? 0;
			set => SetPropertyValue(ref _top, value ?? 0);
		}

		public TranslationGroup Translations
		{
			get;
			set;
		}

		public Guid? TranslationsObjectId
		{
			get => _translationsObjectId;
			set => SetPropertyValue(ref _translationsObjectId, value, nameof(Translations));
		}

		public bool UseStandardFont
		{
			get => _useStandardFont;
			set => SetPropertyValue(ref _useStandardFont, value);
		}

		public VerticalAlignment VerticalAlignment
		{
			get => !VerticalAlignmentValue.HasValue ? VerticalAlignmentDefault : (VerticalAlignment)VerticalAlignmentValue.Value;
			set => VerticalAlignmentValue = (short)value;
		}

		internal short? VerticalAlignmentValue
		{
			get => _verticalAlignmentValue;
			set => SetPropertyValue(ref _verticalAlignmentValue, value, nameof(VerticalAlignment));
		}

		public string ViewStateExpression
		{
			get => _viewStateExpression;
			set => SetPropertyValue(ref _viewStateExpression, value);
		}

		public double? Width
		{
			get => _width ?? 0;
			set => SetPropertyValue(ref _width, value ?? 0);
		}

		#endregion

		#region instance methods

		/// <summary>
		/// For example, Left 10, Top 20, Height 5 and Width 30 give "L:10 T:20 H:5 W:30".
		/// </summary>
		protected virtual string CoordsToString()
		{
			return $"L:{Left} T:{Top} H:{Height} W:{Width}";
		}

		protected virtual DbCommand CreateCommand<TContext>(TContext context)
			where TContext : DbContext
		{
			var command = context.Database.Connection.CreateCommand();

			command.CommandText = "[org].[spInsertLayoutElement]";
			command.CommandType = CommandType.StoredProcedure;

			var uniqueIdOut = new SqlParameter("@uniqueId", SqlDbType.Int)
			{
				Direction = ParameterDirection.Output
			};

			command.Parameters.AddRange(new[]
			{
				new SqlParameter("@currentUser", CurrentUser.ObjectId),
				new SqlParameter("@objectId", ObjectId),
				new SqlParameter("@parentObjectId", ParentObjectId),
				new SqlParameter("@position", Position),
				new SqlParameter("@elementType", ElementTypeValue),
				new SqlParameter("@name", Name),
				new SqlParameter("@decimalDigits", DecimalDigits),
				new SqlParameter("@expression", Expression),
				new SqlParameter("@fontParserExpression", FontParserExpression),
				new SqlParameter("@tooltipExpression", TooltipExpression),
				new SqlParameter("@tooltipObjectId", TooltipTranslationsObjectId),
				new SqlParameter("@translationsObjectId", TranslationsObjectId),
				new SqlParameter("@viewStateExpression", ViewStateExpression),
				new SqlParameter("@staticText", StaticText),
				new SqlParameter("@fontObjectId", FontObjectId),
				new SqlParameter("@symbolGroupObjectId", SymbolGroupObjectId),
				new SqlParameter("@symbolObjectId", SymbolObjectId),
				new SqlParameter("@symbolStretchMode", SymbolStretchModeValue),
				new SqlParameter("@height", Height),
				new SqlParameter("@width", Width),
				new SqlParameter("xPos", Left),
				new SqlParameter("yPos", Top),
				new SqlParameter("@is3D", Is3D),
				new SqlParameter("@useStandardFont", UseStandardFont),
				new SqlParameter("@horizontalAlignment", HorizontalAlignmentValue),
				new SqlParameter("@verticalAlignment", VerticalAlignmentValue),
				uniqueIdOut
			});

			// ADO.NET does not send a parameter whose Value is null, so null inputs are replaced
			// by DBNull to pass SQL NULL. The output parameter is skipped because its direction is
			// Output.
			foreach (DbParameter parameter in command.Parameters)
			{
				if (parameter.Direction == ParameterDirection.Input && parameter.Value == null)
				{
					parameter.Value = DBNull.Value;
				}
			}

			return command;
		}

		protected override TContext CreateDataContext<TContext>()
		{
			// Passes the metadata connection string as the constructor's string argument when the
			// context is resolved.
			return Scope.Resolve<TContext>(new TypedParameter(typeof(string), ComponentFactory.GetService<IMetadataContext>().ConnectionString));
		}

		/// <summary>
		/// Hides the base static Load. T is resolved from the current scope with objectId as its
		/// Guid argument. A resolved type that isn't a LayoutElement throws InvalidCastException
		/// before any database access.
		/// </summary>
		public new static T Load<T>(Guid objectId, bool recursive = false) where T : ILayoutElement
		{
			var instance = ComponentFactory.CurrentScope.Resolve<T>(new TypedParameter(typeof(Guid), objectId)) as LayoutElement;

			if (instance == null)
			{
				throw new InvalidCastException("Only types deriving from class LayoutElement can be loaded");
			}

			return instance.LoadFromDatastore<T>(objectId, recursive);
		}

		/// <summary>
		/// Async counterpart of Load with the same resolution and type check.
		/// </summary>
		public new static async Task<T> LoadAsync<T>(Guid objectId, bool recursive = false) where T : ILayoutElement
		{
			var instance = ComponentFactory.CurrentScope.Resolve<T>(new TypedParameter(typeof(Guid), objectId)) as LayoutElement;

			if (instance == null)
			{
				throw new InvalidCastException("Only types deriving from class LayoutElement can be loaded");
			}

			return await instance.LoadFromDatastoreAsync<T>(objectId, recursive);
		}

		/// <summary>
		/// Turns off change detection and lazy loading for this short-lived context before
		/// delegating to the overload that takes a context.
		/// </summary>
		protected virtual T LoadFromDatastore<T>(Guid objectId, bool recursive = false) where T : ILayoutElement
		{
			ObjectId = objectId;

			using (var context = CreateSafeDataContext<DesignDataContext>())
			{
				context.Configuration.AutoDetectChangesEnabled = false;
				context.Configuration.LazyLoadingEnabled = false;

				return LoadFromDatastore<T>(ObjectId, context, recursive);
			}
		}

		protected override T LoadFromDatastore<T>(Guid objectId, DbContext context, bool recursive = false)
		{
			ObjectId = objectId;

			// Marking the entry Unchanged attaches this instance. Reload then overwrites its
			// in-memory values with the database row, so unsaved edits are lost. The font and
			// symbol references are loaded explicitly because they are not loaded lazily.
			context.Entry(this).State = EntityState.Unchanged;
			context.Entry(this).Reload();
			context.Entry(this).Reference(font => font.FontElement).Load();
			context.Entry(this).Reference(symbol => symbol.SymbolElement).Load();

			// Drops the cached data properties so they are rebuilt on next access and match the
			// reloaded element.
			InternalDataProperties?.Dispose();
			InternalDataProperties = null;

			// Clearing first means an element whose translation ids are null ends up with empty
			// groups instead of keeping stale entries.
			Translations.Clear();
			TooltipTranslations.Clear();
			using (var metaContext = new DesignDataContext(ComponentFactory.GetService<IMetadataContext>().ConnectionString))
			{
				if (TranslationsObjectId.HasValue)
				{
					// Only rows whose ReferenceObjectId equals this element's translations id
					// belong to the group.
					Translations.AddGroup(metaContext.Set<Translation>().Where(p => p.ReferenceObjectId == TranslationsObjectId));
				}

				if (TooltipTranslationsObjectId.HasValue)
				{
					TooltipTranslations.AddGroup(metaContext.Set<Translation>().Where(p => p.ReferenceObjectId == TooltipTranslationsObjectId));
				}
			}

			// T is constrained only to the interface, so the cast goes through ILayoutElement.
			return (T)(ILayoutElement)this;
		}

		/// <summary>
		/// Unlike the synchronous path, this one leaves change detection and lazy loading at the
		/// context's settings.
		/// </summary>
		protected virtual async Task<T> LoadFromDatastoreAsync<T>(Guid objectId, bool recursive = false) where T : ILayoutElement
		{
			ObjectId = objectId;

			using (var context = CreateSafeDataContext<DesignDataContext>())
			{
				return await LoadFromDatastoreAsync<T>(ObjectId, context, recursive);
			}
		}

		/// <summary>
		/// Same steps as the synchronous overload, with the reload and reference loads awaited in
		/// the same order.
		/// </summary>
		protected override async Task<T> LoadFromDatastoreAsync<T>(Guid objectId, DbContext context, bool recursive = false)
		{
			ObjectId = objectId;

			context.Entry(this).State = EntityState.Unchanged;
			await context.Entry(this).ReloadAsync();
			await context.Entry(this).Reference(font => font.FontElement).LoadAsync();
			await context.Entry(this).Reference(symbol => symbol.SymbolElement).LoadAsync();

			InternalDataProperties?.Dispose();
			InternalDataProperties = null;

			Translations.Clear();
			TooltipTranslations.Clear();
			using (var metaContext = new DesignDataContext(ComponentFactory.GetService<IMetadataContext>().ConnectionString))
			{
				if (TranslationsObjectId.HasValue)
				{
					Translations.AddGroup(metaContext.Set<Translation>().Where(p => p.ReferenceObjectId == TranslationsObjectId));
				}

				if (TooltipTranslationsObjectId.HasValue)
				{
					TooltipTranslations.AddGroup(metaContext.Set<Translation>().Where(p => p.ReferenceObjectId == TooltipTranslationsObjectId));
				}
			}

			return (T)(ILayoutElement)this;
		}

		/// <summary>
		/// Uses a new context from the scope, so the connection is closed on entry and
		/// Save(context) runs inside its own transaction. Any failure is logged and rethrown.
		/// </summary>
		public virtual void Save()
		{
			try
			{
				using (var context = Scope.Resolve<DesignDataContext>())
				{
					Save(context);
					context.SaveChanges();
				}
			}
			catch (Exception ex)
			{
				_logger.Error(ex);
				throw;
			}
		}

		public override void Save<TContext>(TContext context)
		{
			// True only when the caller hasn't opened the connection. In that case this method
			// opens it, starts the transaction, commits and closes. Otherwise it joins whatever
			// transaction the caller has and leaves the commit to the caller.
			var transactional = context.Database.Connection.State != ConnectionState.Open;

			try
			{
				using (var command = CreateCommand(context))
				{
					if (transactional)
					{
						context.Database.Connection.Open();
						context.Database.BeginTransaction();
					}

					// Null when no transaction is active on an already open connection, so the
					// command then runs outside any transaction.
					command.Transaction = context.Database.CurrentTransaction?.UnderlyingTransaction;
					command.ExecuteNonQuery();

					// Translations are saved only for a DesignDataContext; other context types
					// skip this step.
					if (context is DesignDataContext designDataContext)
					{
						designDataContext.SaveTranslationGroup(Translations.Translations);
						designDataContext.SaveTranslationGroup(TooltipTranslations.Translations);
					}

					// HINT: explicitly check for any DataProperties, since the internal list instantiates lazily on access to it
					if (InternalDataProperties != null && InternalDataProperties.Any())
					{
						InternalDataProperties.Save(context);

						context.SaveChanges();
					}

					if (transactional)
					{
						// Commits only the transaction started above; a transaction owned by the
						// caller is never committed here.
						command.Transaction?.Commit();
					}
				}

				// Cleared only after every step succeeded; an exception leaves the element marked
				// as modified.
				IsModified = false;
			}
			catch (Exception)
			{
				// Rolls back any current transaction, including one that the caller started.
				context.Database.CurrentTransaction?.Rollback();
				throw;
			}
			finally
			{
				// The connection is closed and the transaction disposed only when this method
				// opened them, so a caller's open connection stays usable.
				if (transactional)
				{
					context.Database.Connection.Close();
					context.Database.CurrentTransaction?.Dispose();
				}
			}
		}

		/// <summary>
		/// Connection and transaction handling is delegated to the base SaveAsync, with
		/// SaveAssociatedAsync passed as the callback for the dependent data.
		/// </summary>
		public override async Task SaveAsync<TContext>(TContext context)
		{
			try
			{
				using (var command = CreateCommand(context))
				{
					await SaveAsync(context, command, SaveAssociatedAsync);
				}

				IsModified = false;
			}
			catch (Exception)
			{
				context.Database.CurrentTransaction?.Rollback();
				throw;
			}
		}

		/// <summary>
		/// Accepts any DataContextBase, a wider check than the synchronous path's
		/// DesignDataContext, before the base saves its own associated data.
		/// </summary>
		protected override async Task SaveAssociatedAsync<TContext>(TContext context)
		{
			if (context is DataContextBase dataContext)
			{
				await dataContext.SaveTranslationGroupAsync(Translations.Translations);
				await dataContext.SaveTranslationGroupAsync(TooltipTranslations.Translations);
			}

			await base.SaveAssociatedAsync(context);
		}

		public override string ToString()
		{
			return $"LayoutElement {ElementType}: {ObjectId} [{Name}|{Position}]";
		}

		/// <summary>
		/// With an empty expression, or one starting with "translation" in any casing, it returns
		/// the translation whose culture exactly matches the current UI culture, else the fallback.
		/// A "de" entry does not match a "de-DE" culture. Any other expression is parsed, and a
		/// parse failure returns the fallback.
		/// </summary>
		protected override string TryEvaluateText(string expression, string fallback)
		{
			if (string.IsNullOrEmpty(expression))
			{
				if (!Translations.Any())
				{
					return fallback;
				}

				return Translations.FirstOrDefault(p => p.Culture == Thread.CurrentThread.CurrentUICulture.Name)
					?.Value ?? fallback;
			}

			if (expression.StartsWith("translation", StringComparison.OrdinalIgnoreCase))
			{
				return Translations.FirstOrDefault(p => p.Culture == Thread.CurrentThread.CurrentUICulture.Name)
					?.Value ?? fallback;
			}

			if (!TryParseExpression(expression, out var parserExpression))
			{
				return fallback;
			}

			return parserExpression.ToString();
		}

		/// <summary>
		/// Populates this existing instance rather than creating a new one. By default $type names
		/// are read for object members; caller-supplied settings are used unchanged.
		/// </summary>
		public void ParseJson(string jsonString, JsonSerializerSettings serializerSettings = null)
		{
			if (serializerSettings == null)
			{
				serializerSettings = new JsonSerializerSettings()
				{
					TypeNameHandling = TypeNameHandling.Objects
				};
			}

			JsonConvert.PopulateObject(jsonString, this, serializerSettings);
		}

		/// <summary>
		/// By default writes $type names for objects so that ParseJson with the same settings can
		/// restore concrete types.
		/// </summary>
		public string ToJson(JsonSerializerSettings serializerSettings = null)
		{
			if (serializerSettings == null)
			{
				serializerSettings = new JsonSerializerSettings()
				{
					TypeNameHandling = TypeNameHandling.Objects
				};
			}
			return JsonConvert.SerializeObject(this, serializerSettings);
		}

		#endregion
	}
}
