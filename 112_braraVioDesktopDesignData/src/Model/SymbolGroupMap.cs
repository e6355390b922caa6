/*
 * Maps a symbol into a symbol group at a given position, stored as a row in LayoutSymbolGroupMaps.
 * The interface-typed Group and Symbol properties forward to the concrete navigation properties,
 * whose setters keep the foreign-key Guid fields in step; the key setters in turn raise change
 * notifications under the interface property names. Save only sets the entity state in the given
 * context.
 */
using System;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data.Common;
using System.Data.SqlClient;
using System.Linq.Expressions;
using System.Runtime.Serialization.Json;
using System.Security;
using log4net;
using Autofac;
using braraVio.Common.Collections;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts;
using braraVio.Desktop.Design.Contracts;
using braraVio.Desktop.Design.Contracts.ComponentModel;

namespace braraVio.Desktop.Design.Data.Model
{
    [Table("LayoutSymbolGroupMaps")]
    public class SymbolGroupMap : DataEntityWithCreationInfo
    {
        private static readonly ILog _logger = typeof(SymbolGroupMap).Logger();
        private Symbol _symbol;
        private Guid _symbolObjectId;
        private int _position;
        private SymbolGroup _groupElement;
        private Guid _groupObjectId;

        public SymbolGroupMap()
        {
        }

        public SymbolGroupMap(ISymbolGroup group, ISymbol symbol, int position)
        {
            // Both arguments must be the concrete SymbolGroup and Symbol types; the property
            // setters then fill in the matching foreign keys.
            Group = group.ArgumentIsOfType<SymbolGroup>();
            Symbol = symbol.ArgumentIsOfType<Symbol>();
            Position = position;
        }

        [Column("Position")]
        public int Position
        {
            get => _position;
            set => SetPropertyValue(ref _position, value);
        }

        [NotMapped]
        public ISymbolGroup Group
        {
            get => GroupElement;
            // Null is rejected before the type check, so a map cannot have its group cleared
            // through this property.
            set => GroupElement = value.ArgumentNotNull(nameof(Group))
                                       .ArgumentIsOfType<SymbolGroup>();
        }

        [ForeignKey("GroupObjectId")]
        public virtual SymbolGroup GroupElement
        {
            get => _groupElement;
            set
            {
                value = value.ArgumentNotNull(nameof(GroupElement));
                _groupElement = value;
                // Assigning the group also sets GroupObjectId, which raises the change
                // notification for Group.
                GroupObjectId = value.ObjectId;
            }
        }

        [Column("GroupObjectId")]
        public Guid GroupObjectId
        {
            get => _groupObjectId;
            set
            {
                _groupObjectId = value;
                // Notifies under Group rather than GroupObjectId, so listeners bound to Group
                // refresh when only the key changes.
                OnPropertyChanged(nameof(Group));
            }
        }

        [NotMapped]
        protected override ILog Logger => _logger;

        [NotMapped]
        public new string Name
        {
            // Hides the inherited Name and delegates to the mapped symbol: it reads null and
            // ignores assignments while no symbol is set.
            get => SymbolElement?.Name;
            set
            {
                if(SymbolElement != null)
                {
                    SymbolElement.Name = value;
                }
            }
        }

        [NotMapped]
        public virtual ISymbol Symbol
        {
            get => SymbolElement;
            set => SymbolElement = value.ArgumentIsOfType<Symbol>();
        }

        [ForeignKey("SymbolObjectId")]
        public virtual Symbol SymbolElement { get => _symbol; set { _symbol = value; SymbolObjectId = value?.ObjectId ?? Guid.Empty; } }

        [Column("SymbolObjectId")]
        public Guid SymbolObjectId
        {
            get => _symbolObjectId;
            set
            {
                _symbolObjectId = value;
                OnPropertyChanged(nameof(Symbol));
            }
        }

        [NotMapped]
        protected override ILifetimeScope Scope => ((IContextBase)MetadataInstance).Scope;

        protected override TContext CreateDataContext<TContext>()
        {
            // Resolves the requested context type from the Autofac lifetime scope instead of
            // constructing it directly.
            return Scope.Resolve<TContext>();
        }

        /// <summary>
        /// The group saves its maps (<see cref="SymbolGroup.Save{TContext}"/>); a map on its own is added
        /// to the context when new and marked modified otherwise, the same way.
        /// </summary>
        public override void Save<TContext>(TContext context) =>
            context.Entry(this).State = UniqueId == 0 ? System.Data.Entity.EntityState.Added : System.Data.Entity.EntityState.Modified;

        /// <summary>
        /// Display the context of this element in a human-readable format
        /// </summary>
        public override string ToString()
        {
            // Formats as GroupObjectId->SymbolObjectId@Position, so a map at Position 2 ends in
            // @2.
            return $"LayoutSymbolGrouMap: {GroupObjectId}->{SymbolObjectId}@{Position}";
        }
    }
}
