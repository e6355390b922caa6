/*
 * Represents a tab control as a layout container whose children are exposed as tab items; it adds
 * no columns of its own, only the element type, a typed view of the children and a display string.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data.Common;
using System.Data.Entity;
using System.Linq;
using System.Runtime.CompilerServices;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Desktop.Design.Contracts;
using braraVio.Desktop.Design.Contracts.ComponentModel;

namespace braraVio.Desktop.Design.Data.Model
{
    public class LayoutTabControl : LayoutContainer, ITabControl
    {
        private static readonly ILog _logger = typeof(LayoutTabControl).Logger();
        protected override ILog Logger => _logger;

        public LayoutTabControl()
            : this(System.Guid.NewGuid())
        { }

        public LayoutTabControl(Guid objectId)
            : base(objectId)
        {
            ElementType = LayoutElementType.TabControl;
        }

        [NotMapped]
        public IEnumerable<ITabItem> TabItems => Children.Cast<ITabItem>();

        public void Add(ITabItem item)
        {
            // Forwards to the two-argument Add with -1 as the position.
            Add(item, -1);
        }


        public override string ToString()
        {
            return $"LayoutTabControl: {ObjectId} [{Name}] items={Count}, {CoordsToString()}";
        }        
    }
}
