/*
 * Extends the shared layout element with a macro string and a shortcut-key flag, both mapped to
 * columns and both appended as SQL parameters to the command the base class builds. Text is
 * computed rather than stored, and the lifetime scope comes from the metadata instance.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data.Common;
using System.Data.SqlClient;
using log4net;
using braraVio.Common.Diagnostics;
using Autofac;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts;
using braraVio.Desktop.Design.Contracts;
using braraVio.Data.Contracts.Entity;
using braraVio.Desktop.Design.Contracts.ComponentModel;

namespace braraVio.Desktop.Design.Data.Model
{
    public class ActionButton : LayoutElement, IActionButton
    {
        private static readonly ILog _logger = typeof(ActionButton).Logger();
        private string _macro;
        private bool _useShortcutKey;

        protected override ILog Logger => _logger;

        [Column("Macro")]
        public string Macro
        {
            get => _macro;
            set => SetPropertyValue(ref _macro, value);
        }

        [NotMapped]
        protected override ILifetimeScope Scope => ((IContextBase)MetadataInstance).Scope;

        [NotMapped]
        public string Text
        {
            // Setting Text writes only StaticText; the getter passes Expression and StaticText to
            // TryEvaluateText, so the value read back is that method's result and need not equal
            // the string assigned.
            get => TryEvaluateText(Expression, StaticText);
            set => StaticText = value;
        }

        [Column("UseShortcutKey")]
        public bool UseShortcutKey
        {
            get => _useShortcutKey;
            set => SetPropertyValue(ref _useShortcutKey, value);
        }

        protected override DbCommand CreateCommand<TContext>(TContext context)
        {
            var command = base.CreateCommand(context);
            command.Parameters.AddRange(new[]
            {
                new SqlParameter("@useShortcutKey", UseShortcutKey),
                new SqlParameter("@macro", (object)Macro ?? DBNull.Value)
            });
            return command;
        }

        public ActionButton()
            : this(Guid.NewGuid())
        { }

        public ActionButton(Guid objectId)
            : base(objectId)
        {
            // Every constructor path ends here, so each instance is tagged as an ActionButton
            // whether or not an id was passed.
            ElementType = LayoutElementType.ActionButton;
        }
    }
}
