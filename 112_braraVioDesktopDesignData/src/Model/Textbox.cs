/*
 * A data-bound text input element that adds multi-line, popup and string-length settings. Each
 * flag is a nullable column-mapped property with a wrapper that reads null as false. Loading
 * reloads the entity and its field reference before the base loader runs.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Data.Entity;
using System.Data.SqlClient;
using System.ComponentModel.DataAnnotations.Schema;

using Autofac;
using log4net;

using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts;
using braraVio.Desktop.Design.Contracts;
using braraVio.Desktop.Design.Contracts.ComponentModel;


namespace braraVio.Desktop.Design.Data.Model
{
	public class Textbox : DataboundElement, IInputField
	{
		private static readonly ILog _logger = LoggerExtensions.Logger(typeof(Textbox));
		private bool? _isMultiLine;
		private bool? _isPopup;
		private int? _stringLengthValue;

		protected override ILog Logger { get { return _logger; } }


		/// <summary>
		/// Unmapped wrapper: a null column reads as false, and a write goes through
		/// IsMultiLineValue, which raises the change notification.
		/// </summary>
		[NotMapped]
		public bool IsMultiLine
		{
			get => IsMultiLineValue ?? false;
			set => IsMultiLineValue = value;
		}

		[Column("IsMultiLine")]
		public bool? IsMultiLineValue
		{
			get => _isMultiLine;
			set => SetPropertyValue(ref _isMultiLine, value);
		}


		[NotMapped]
		public bool IsPopup
		{
			get => IsPopupValue ?? false;
			set => IsPopupValue = value;
		}

		[Column("IsPopup")]
		public bool? IsPopupValue
		{
			get => _isPopup;
			set => SetPropertyValue(ref _isPopup, value);
		}


		[Column("StringLength")]
		public int? StringLength
		{
			get => _stringLengthValue;
			set => SetPropertyValue(ref _stringLengthValue, value);
		}


		protected override ILifetimeScope Scope
        {
			get
            {
				var metadataInstance = this.MetadataInstance;
				// The cast throws InvalidCastException if the metadata instance does not implement
				// IContextBase.
				return ((IContextBase)metadataInstance).Scope;
			}
		}


		protected override DbCommand CreateCommand<TContext>(TContext context)
		{
			var command = base.CreateCommand(context);

			// The wrapped values are sent, so a null flag reaches the command as false.
			command.Parameters.AddRange(new SqlParameter[]
			{
				new SqlParameter("@isMultiline", IsMultiLine),
				new SqlParameter("@isPopup", IsPopup)
			});

			return command;
		}


		protected override T LoadFromDatastore<T>(Guid objectId, bool recursive = false)
		{
			ObjectId = objectId;

			using (var context = CreateSafeDataContext<DesignDataContext>())
            {
				// Setting the state to Unchanged attaches this instance, so Reload can refresh it
				// by the ObjectId set above.
				context.Entry(this).State = EntityState.Unchanged;
				context.Entry(this).Reload();

				context.Entry(this)
					.Reference(p => p.FieldElement)
					.Load();

				base.LoadFromDatastore<LayoutElement>(objectId, recursive);
				// The cast through object throws if T does not match this type.
				return (T)(object)this;
			}
		}


		public override string ToString()
		{
			return $"TextBox: {this.ObjectId} [{this.Name}|{this.Position}] {CoordsToString()}";
		}


		public Textbox() : this(Guid.NewGuid())
		{
			ElementType = LayoutElementType.Textbox;
		}

		public Textbox(Guid objectId) : base(objectId)
		{
			ElementType = LayoutElementType.Textbox;
		}
	}
}
