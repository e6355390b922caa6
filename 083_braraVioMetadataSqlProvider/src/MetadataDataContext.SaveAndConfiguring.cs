/*
 * Persists metadata elements by first checking that each one can be saved, then picking a save
 * routine from its runtime type and passing it this context, so every type-specific routine writes
 * through the same context instance. Types with no dedicated routine fall through to the shared
 * base save. A separate check validates relation descriptors, and the context is configured for
 * SQL Server from its ConnectionString.
 */
using System.Threading.Tasks;
using Microsoft.EntityFrameworkCore;
using braraVio.Data.Contracts.Entity;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Shared;
using braraVio.Metadata.SqlProvider.Behaviors;
using braraVio.Data.SqlProvider;


namespace braraVio.Metadata.SqlProvider
{
    /// <summary>
    /// A context for reading and writing metadata.
    /// </summary>
    // ReSharper disable once ClassNeverInstantiated.Global
    public partial class MetadataDataContext : SharedDataContext
    {
        /// <inheritdoc />
        public override async Task SaveAsync<T>(T element, params object[] args)
        {
            // This guard runs before any dispatch. A rejected element throws with its
            // namespace-qualified type name, so a type Foo in namespace Bar is reported as
            // 'Bar.Foo', and nothing is written.
            if (!CanSave(element))
                throw new System.InvalidOperationException($"Element of type '{ typeof(T).Namespace }.{ typeof(T).Name }' cannot be saved by the context");
            // Cases are tested top to bottom and the first match wins, so an element that
            // implements several of these interfaces is saved only by the earliest listed routine.
            // Reordering the cases changes which routine handles such an element.
            switch (element)
            {
                // The type-specific routines receive only the element and this context; args is
                // not passed to them.
                case IFieldDescriptor fieldDescriptor:
                    await FieldDescriptorBehaviors
                        .SaveAsync(fieldDescriptor, this);
                    break;
                case ITableDescriptor tableDescriptor:
                    await TableDetailsBehaviors
                        .SaveAsync(tableDescriptor, this);
                    break;
                case IIndexDescriptor indexDescriptor:
                    await IndexDescriptorBehavior
                        .SaveAsync(indexDescriptor, this);
                    break;
                case IRelationDescriptor relationDescriptor:
                    await RelationDescriptorBehavior
                        .SaveAsync(relationDescriptor, this);
                    break;
                case ITenant tenant:
                    await TenantBehavior
                        .SaveAsync(tenant, this);
                    break;
                case IPersistedVariable variable:
                    await PersistedVariableBehavior
                        .SaveAsync(variable, this);
                    break;
                case IUserMarkExpression userMarkExpression:
                    await UserMarkExpressionBehaviors
                        .SaveAsync(userMarkExpression, this);
                    break;
                case ISumExpression sumExpression:
                    await SumExpressionBehaviors
                        .SaveAsync(sumExpression, this);
                    break;
                case IUserMark userMark:
                    await UserMarkBehaviors
                        .SaveAsync(userMark, this);
                    break;
                case ICustomFunction customFunction:
                    await CustomFunctionBehaviors
                        .SaveAsync(customFunction, this);
                    break;
                default:
                    // This is the fallback for any type that no case matches, and it is the only
                    // path that forwards args.
                    await base.SaveAsync(element, args);
                    break;
            }
        }

        /// <summary>
        /// Validates that the element can be saved.
        /// Only relation descriptors are validated; any other element yields false.
        /// </summary>
        /// <param name="element">The element to be validated.</param>
        /// <returns>true if the element is a relation descriptor that passes validation; otherwise false.</returns>
        public bool ValidateElement(IDataEntityBase element)
        {
            // The test is against the concrete RelationDescriptor class, so an IRelationDescriptor
            // implemented by any other class returns false without Validate being called.
            return element is RelationDescriptor relationDescriptor &&
                   RelationDescriptorBehavior.Validate(relationDescriptor);
        }

        /// <summary>
        /// Configures the SQL connection information.
        /// </summary>
        /// <param name="optionsBuilder">Connection information options.</param>
        protected override void OnConfiguring(DbContextOptionsBuilder optionsBuilder)
            => optionsBuilder.UseSqlServer(ConnectionString);
    }
}
