/*
 * Models a label-type layout element that adds a shortcut-key flag and a display text to the
 * shared layout element behavior. Text is resolved from translations, a static text or the name.
 * CreateCommand extends the base database command with the flag as an extra SQL parameter. Both
 * constructors mark the element type as Label.
 */
using System;
using System.Data.Common;
using System.Data.SqlClient;
using braraVio.Desktop.Design.Contracts;
using braraVio.Desktop.Design.Contracts.ComponentModel;
using braraVio.Data.Contracts;
using braraVio.Common.Diagnostics;
using log4net;

namespace braraVio.Desktop.Design.Data.Model
{
    public class LayoutLabel : LayoutElement, ILayoutLabel
    {
        private bool _useShortcutKey;

        protected override ILog Logger
        {
            get
            {
                return _logger;
            }
        }

        public string Text
        {
            get
            {
                // Falls back in order: the current translation, then StaticText, then Name; for
                // example, with no Translations and a null StaticText, Name is returned.
                return this.Translations?.CurrentValue ?? this.StaticText ?? this.Name;
            }
        }

        public bool UseShortcutKey
        {
            get
            {
                return this._useShortcutKey;
            }
            set
            {
                // Goes through the base SetPropertyValue with the property name instead of
                // assigning directly.
                this.SetPropertyValue(ref this._useShortcutKey, value, nameof(UseShortcutKey));
            }
        }

        protected override Autofac.ILifetimeScope Scope
        {
            get
            {
                return ((IContextBase)this.MetadataInstance).Scope;
            }
        }

        #region Members - Helper <-> Data Access

        protected override DbCommand CreateCommand<TContext>(TContext context)
        {
            // The base command is built first, so this parameter is appended to the ones it
            // already holds.
            var command = base.CreateCommand(context);
            command.Parameters.Add(new SqlParameter("@useShortcutKey", this.UseShortcutKey));
            return command;
        }

        #endregion

        #region Members - Overrides object.ToString

        public override string ToString()
        {
            return $"LayoutLabel: {ObjectId} [{Name}|{Position}|{CoordsToString()}]";
        }

        #endregion

        #region Members - Ctor

        /// <summary>
        /// A label created without an id gets a newly generated Guid.
        /// </summary>
        public LayoutLabel() : this(Guid.NewGuid())
        {
        }

        public LayoutLabel(Guid objectId) : base(objectId)
        {
            // Set after the base constructor has run, so it overrides any element type assigned
            // there.
            this.ElementType = LayoutElementType.Label;
        }

        #endregion

        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(LayoutLabel));
    }
}
