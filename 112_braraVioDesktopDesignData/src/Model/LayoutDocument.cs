/*
 * A layout element of document type built on DataboundElement. It supplies its own logger, takes
 * its dependency scope from the metadata instance, and sets ElementType to Document in its
 * constructor.
 */
using Autofac.Core;
using Autofac;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Common.Contracts.Json;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts.Entity;
using braraVio.Desktop.Design.Contracts.ComponentModel;
using braraVio.Metadata.Entity;
using braraVio.Metadata.Contracts;
using braraVio.Common.Data;
using System;
using braraVio.Desktop.Design.Contracts;

using System.ComponentModel.DataAnnotations.Schema;

namespace  braraVio.Desktop.Design.Data.Model
{
    public class LayoutDocument : DataboundElement, ILayoutDocument
    {
        private static readonly ILog _logger = typeof(LayoutDocument).Logger();

        protected override ILog Logger
        {
            get { return _logger; }
        }

        /// <summary>
        /// NotMapped keeps Entity Framework from treating the scope as a mapped column.
        /// </summary>
        [NotMapped]
        protected override ILifetimeScope Scope
        {
            get { return this.MetadataInstance.Scope; }
        }

        public override string ToString()
        {
            return string.Format("LayoutDocument: {0} [{1}]", ObjectId, Name);
        }

        /// <summary>
        /// The parameterless constructor gives each new document a fresh random ObjectId.
        /// </summary>
        public LayoutDocument() : this(Guid.NewGuid()) { }

        public LayoutDocument(Guid objectId) : base(objectId)
        {
            this.ElementType = LayoutElementType.Document;
        }
    }
}
