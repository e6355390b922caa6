using System;
using System.ComponentModel.DataAnnotations.Schema;
using System.IO;

using log4net;

using Newtonsoft.Json;

using braraVio.Common.Contracts.Json;
using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Desktop.Design.Contracts;
using braraVio.Desktop.Design.Contracts.ComponentModel;

using JsonSerializer = Newtonsoft.Json.JsonSerializer;

namespace braraVio.Desktop.Design.Data.Model
{
	/// <summary>
	/// Represente an ActiveX element placed in a layout
	/// </summary>
	public class ActiveXElement : DataboundElement, IActiveXElement
	{
		#region private members

		private readonly AxProperties _axProperties = new AxProperties();

		#endregion

		#region properties

		/// <summary>
		/// Gets the <see cref="IActiveXElement.ClsId"/>
		/// </summary>
		[NotMapped]
		public string ClsId
		{
			get => _axProperties.ClsId;
			set
			{
				_axProperties.ClsId = value;
				OnPropertyChanged(nameof(ClsId));
			}
		}

		/// <summary>
		/// Gets a flag if the ActiveX element is licensed to be deployed at a client
		/// </summary>
		[NotMapped]
		public bool IsLicensed { get; set; }

		/// <summary>
		/// Gets or <see cref="IActiveXElement.ActiveXProperties"/>
		/// </summary>
		[Column("Macro")]
		public string ActiveXProperties
		{
			get => _axProperties.ToJson();
			set => _axProperties.ParseJson(value);
		}

		/// <summary>
		/// Gets or sets the <see cref="IActiveXElement.CustomProperties"/>
		/// </summary>
		[NotMapped]
		public byte[] CustomProperties
		{
			get => _axProperties.CustomProperties == null ? null : Convert.FromBase64String(_axProperties.CustomProperties);
			set
			{
				_axProperties.CustomProperties = Convert.ToBase64String(value);
				OnPropertyChanged(nameof(CustomProperties));
			}
		}

		#endregion

		#region DataboundElement / DataEntity / PersistenceBase members

		/// <summary>
		/// Gets the <see cref="Data.LayoutElement.Logger"/>
		/// </summary>
		[NotMapped]
		protected override ILog Logger => _logger;

		/// <summary>
		/// Gets the corresponding <see cref="Data.LayoutElement.Scope"/>
		/// </summary>
		[NotMapped]
		protected override Autofac.ILifetimeScope Scope => MetadataInstance.Scope;

		#endregion


		/// <summary>
		/// Gets the <see cref="IActiveXElement.Path"/>
		/// </summary>
		[NotMapped]
		public string Path => _axProperties.Path;


		/// <summary>
		/// Gets or sets the <see cref="IActiveXElement.ProgId"/>
		/// </summary>
		[NotMapped]
		public string ProgId
		{
			get => _axProperties.ProgId;
			set
			{
				_axProperties.ProgId = value;
				OnPropertyChanged(nameof(ProgId));
			}
		}

		/// <summary>
		/// Gets or sets the <see cref="IActiveXElement.Text"/>
		/// </summary>
		[NotMapped]
		public string Text
		{
			get => StaticText;
			set => StaticText = value;
		}

		#region constructors

		/// <summary>
		/// Initializes a new instance of this <see cref="ActiveXElement"/> class.
		/// </summary>
		public ActiveXElement() : this(Guid.NewGuid())
		{
		}

		/// <summary>
		/// Initializes a new instance of this <see cref="ActiveXElement"/> class.
		/// </summary>
		/// <param name="objectId">The object identifier of this instance</param>
		public ActiveXElement(Guid objectId) : base(objectId)
		{
			ElementType = LayoutElementType.ActiveXElement;
		}

		#endregion

		#region private static fields

		private static readonly ILog _logger = typeof(ActiveXElement).Logger();

		#endregion

		#region private classes

		private class AxProperties
		{
			public string ClsId { get; set;}
			public string CustomProperties { get; set;}

			public string Path { get; set;}

			public string ProgId { get; set;}

			private void Clear()
			{
				ClsId = null;
				CustomProperties = null;
				Path = null;
				ProgId = null;
			}

			public void ParseJson(string jsonString)
			{
				if (string.IsNullOrEmpty(jsonString))
				{
					Clear();
					return;
				}

				var serializer = new JsonSerializer();

				using (var reader = new JsonTextReader(new StringReader(jsonString)))
				{
					var macromedia = serializer.Deserialize(reader, typeof(AxProperties)) as AxProperties;

					if (macromedia == null)
					{
						throw new ArgumentException("The given string is invalid");
					}

					ClsId = macromedia.ClsId;
					CustomProperties = macromedia.CustomProperties;
					ProgId = macromedia.ProgId;
					Path = macromedia.Path;
				}
			}

			public string ToJson()
			{
				return JsonConvert.SerializeObject(this);
			}
		}

		#endregion
	}
}
