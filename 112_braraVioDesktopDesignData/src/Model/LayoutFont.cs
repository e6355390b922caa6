/*
 * Describes a stored font entity (color, family, size and style flags) that can be loaded, saved
 * and converted to and from JSON. Load resolves an instance through the Autofac container with the
 * requested object id and then refreshes its values from a DesignDataContext. Save decides per
 * entity whether it is inserted or updated. ToJson builds its text by hand, while ParseJson fills
 * the current instance through Json.NET. All property setters go through SetPropertyValue.
 */
using System;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data.Entity;
using System.Globalization;
using System.IO;
using System.Text;
using System.Threading.Tasks;
using Autofac;
using Autofac.Core;
using log4net;
using Newtonsoft.Json;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts;
using braraVio.Desktop.Design.Contracts;
using braraVio.Common.Contracts.Json;

namespace braraVio.Desktop.Design.Data.Model
{
	public class LayoutFont : DataEntityWithModificationInfo, ILayoutFont, IJsonSerializable
	{
		#region Fields

		private string _color;
		private string _fontFamily;
		private double _fontSize;
		private bool _isAttachedFont;
		private bool _isBold;
		private bool _isItalic;
		private bool _isStandardFont;
		private bool _isUnderline;
		private int? _colorValueValue;

		#endregion

		#region Properties

		public string Color
		{
			get { return _color; }
			set { SetPropertyValue(ref _color, value); }
		}

		/// <summary>
		/// Exposes the nullable ColorValueValue column as a plain int. A null column reads as 0,
		/// and any assignment stores a non-null value.
		/// </summary>
		[JsonProperty]
		[NotMapped]
		public int ColorValue
		{
			get { return ColorValueValue.GetValueOrDefault(); }
			set { ColorValueValue = value; }
		}

		[Column("ColorValue")]
		public int? ColorValueValue
		{
			get { return _colorValueValue; }
			// Passes the name ColorValue to SetPropertyValue instead of its own name, so the
			// nullable column is reported under the public property.
			set { SetPropertyValue(ref _colorValueValue, value, "ColorValue"); }
		}

		public string FontFamily
		{
			get { return _fontFamily; }
			set { SetPropertyValue(ref _fontFamily, value); }
		}

		public double FontSize
		{
			get { return _fontSize; }
			set { SetPropertyValue(ref _fontSize, value); }
		}

		public bool IsAttachedFont
		{
			get { return _isAttachedFont; }
			set { SetPropertyValue(ref _isAttachedFont, value); }
		}

		public bool IsBold
		{
			get { return _isBold; }
			set { SetPropertyValue(ref _isBold, value); }
		}

		public bool IsItalic
		{
			get { return _isItalic; }
			set { SetPropertyValue(ref _isItalic, value); }
		}

		public bool IsStandardFont
		{
			get { return _isStandardFont; }
			set { SetPropertyValue(ref _isStandardFont, value); }
		}

		public bool IsUnderline
		{
			get { return _isUnderline; }
			set { SetPropertyValue(ref _isUnderline, value); }
		}

		#endregion

		#region ILogHelper members

		private static readonly ILog _logger = typeof(LayoutFont).Logger();

		/// <summary>Gets the <see cref="ILog" /> instance used by the functions of the Data subsystem of the application.</summary>
		/// <value>The <see cref="ILog" /> instance used by the functions of the Data subsystem of the application.</value>
		protected override ILog Logger
		{
			get { return _logger; }
		}

		#endregion

		#region IDataEntity members

		[NotMapped]
		protected override ILifetimeScope Scope
		{
			// The container scope comes from MetadataInstance rather than from the entity itself.
			get { return MetadataInstance.Scope; }
		}

		protected override TContext CreateDataContext<TContext>()
		{
			// Data contexts are resolved from that Autofac scope rather than constructed directly.
			return Scope.Resolve<TContext>();
		}

		#endregion

		#region Load methods

		/// <summary>
		///   <para>Returns an instance of a layout font interface implemented by the <see cref="LayoutFont" /> type deriving from the <see cref="LayoutFont" /> class.</para>
		/// </summary>
		/// <param name="objectId">The unique object identifier of the instance that shall be loaded.</param>
		/// <returns>The instance that is identified by the specified unique object identifier or <see langword="null" />.</returns>
		public static ILayoutFont Load(Guid objectId)
		{
			// The container gets the object id as a typed Guid parameter. If the registered
			// ILayoutFont type does not derive from LayoutFont, the cast yields null.
			LayoutFont instance = ComponentFactory.CurrentScope.Resolve<ILayoutFont>(new TypedParameter(typeof(Guid), objectId)) as LayoutFont;
			if (instance == null)
			{
				throw new InvalidCastException("Only types deriving from class LayoutFont can be loaded");
			}
			return (instance.LoadFromDatastore(objectId));
		}

		#endregion

		#region Protected methods

		protected ILayoutFont LoadFromDatastore(Guid objectId)
		{
			using (DesignDataContext context = CreateSafeDataContext<DesignDataContext>())
			{
				// Attaching as Unchanged lets Reload overwrite every mapped property with the
				// database row. The context is disposed right afterwards, so the returned instance
				// is no longer attached.
				context.Entry(this).State = EntityState.Unchanged;
				context.Entry(this).Reload();
			}
			// Cleared so that the freshly loaded values count as unmodified.
			IsModified = false;
			return (this);
		}

		#endregion

		#region ILayoutFont Members

		public void ParseJson(string json)
		{
			JsonSerializer serializer = new JsonSerializer();
			using (StreamReader stream = new StreamReader(new MemoryStream(Encoding.UTF8.GetBytes(json))))
			{
				// Populate sets only the properties present in the JSON. Properties missing from
				// it keep their current values.
				serializer.Populate(stream, this);
			}
		}

		public void Save()
		{
			Save<DesignDataContext>();
		}

		public override void Save<TContext>(TContext context)
		{
			// A UniqueId of 0 marks an entity that was never stored, so it is inserted. Stored
			// entities are marked Modified only when IsModified is set. IsModified is cleared
			// before the caller runs SaveChanges.
			if (UniqueId == 0)
			{
				context.Entry(this).State = EntityState.Added;
			}
			else
			{
				if (IsModified)
				{
					context.Entry(this).State = EntityState.Modified;
				}
			}
			IsModified = false;
		}

		public override Task SaveAsync<TContext>(TContext context)
		{
			// Asynchronous saving is not available for this type and always throws.
			throw new NotSupportedException();
		}

		public string ToJson()
		{
			//....creating the JSON string manually
			string json;
			// ColorValue is written as a quoted string, while FontSize and the flags are bare JSON
			// values. The invariant culture keeps 12.5 as "12.5" rather than "12,5". The flags are
			// lowercased because bool.ToString gives "True".
			json = $@"{{""ObjectId"": ""{ObjectId}"", ""Name"": ""{Name}"", ";
			json += $@"""Color"": ""{Color}"", ""ColorValue"": ""{ColorValue}"", ";
			json += @"""FontFamily"": """ + FontFamily + @""", ";
			json += @"""FontSize"": " + FontSize.ToString(CultureInfo.InvariantCulture) + @", ";
			json += @"""IsAttachedFont"": " + IsAttachedFont.ToString().ToLowerInvariant() + @", ";
			json += @"""IsBold"": " + IsBold.ToString().ToLowerInvariant() + @", ";
			json += @"""IsItalic"": " + IsItalic.ToString().ToLowerInvariant() + @", ";
			json += @"""IsStandardFont"": " + IsStandardFont.ToString().ToLowerInvariant() + @", ";
			json += @"""IsUnderline"": " + IsUnderline.ToString().ToLowerInvariant() + @"}";

			return (json);
		}

		#endregion

		#region Construction and destruction

		/// <summary>
		/// A new font gets a fresh random Guid as its object id.
		/// </summary>
		public LayoutFont()
			: this(Guid.NewGuid())
		{
		}

		public LayoutFont(Guid objectId)
		{
			ObjectId = objectId;
		}

		public LayoutFont(Guid objectId, string name)
			: this(objectId)
		{
			Name = name;
		}

		#endregion

		#region Overloaded methods

		#region ToString

		public override string ToString()
		{
			// For example, "LayoutFont: 3f2a... [Arial]".
			return $"LayoutFont: {ObjectId} [{Name}]";
		}

		#endregion

		#endregion
	}
}
