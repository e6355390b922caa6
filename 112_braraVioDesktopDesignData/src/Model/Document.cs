using System;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data.SqlClient;

using log4net;

using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Desktop.Design.Contracts;
using braraVio.Metadata.Entity;

namespace braraVio.Desktop.Design.Data.Model
{
	/// <summary>
	/// Represents a document entity as part of a <see cref="Data.Layout"/>
	/// </summary>
	public class Document : DataboundElement, IDocument
	{
		#region LayoutElement overrides

		/// <summary>
		/// Gets the corresponding <see cref="LayoutElement.Scope"/> for managing component registrations
		/// </summary>
		protected override Autofac.ILifetimeScope Scope => MetadataInstance.Scope;

		#endregion

		#region DataboundElement / DataEntity / PersistenceBase members

		/// <summary>
		/// Gets the <see cref="Data.LayoutElement.Logger"/>
		/// </summary>
		protected override ILog Logger => _logger;

		#endregion

		#region constructors

		/// <summary>
		/// Initializes a new instance of this <see cref="Document"/> class.
		/// </summary>
		public Document() : this(Guid.NewGuid()) {}

		/// <summary>
		/// Initializes a new instance of this <see cref="Document"/> class.
		/// </summary>
		/// <param name="objectId">The object identifier of this instance</param>
		public Document(Guid objectId) : base(objectId) {}

		#endregion

		#region private static fields

		private static readonly ILog _logger = typeof(Document).Logger();

		#endregion
	}
}
