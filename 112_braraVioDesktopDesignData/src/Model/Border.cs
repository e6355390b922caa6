/*
 * Declares the border layout element, which adds only a computed Text, a logger and a lifetime
 * scope taken from the metadata instance to the base layout element; the constructor tags it with
 * the Border element type.
 */
using System;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data.Common;
using log4net;
using braraVio.Common.Diagnostics;
using Autofac;
using braraVio.Data.Contracts;
using braraVio.Desktop.Design.Contracts;
using braraVio.Data.Contracts.Entity;
using braraVio.Desktop.Design.Contracts.ComponentModel;

namespace braraVio.Desktop.Design.Data.Model
{
    public class Border : LayoutElement, IBorder
    {
        private static readonly ILog _logger = typeof(Border).Logger();
        protected override ILog Logger => _logger;

        [NotMapped]
        public string Text
        {
            // Assignment stores into StaticText alone; reading returns whatever TryEvaluateText
            // yields for StaticText and Expression.
            get => TryEvaluateText(StaticText, Expression);
            set => StaticText = value;
        }

        [NotMapped]
        protected override ILifetimeScope Scope => ((IContextBase)MetadataInstance).Scope;

        public Border()
            : this(Guid.NewGuid())
        { }

        public Border(Guid objectId)
            : base(objectId)
        {
            ElementType = LayoutElementType.Border;
        }
    }
}
