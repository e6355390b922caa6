/*
 * Extends the shared data context with Entity Framework Core sets for metadata entities and
 * decides, by contract interface, which elements it can save, drop or look up. CanSave and CanDrop
 * name the types handled here and otherwise defer to the base context; DropAsync checks CanDrop
 * first and then hands the element to a behavior class chosen by type. The two single-argument
 * existence checks accept either a Guid ObjectId or a string Name and query the matching set. The
 * three-argument Exists override handles four descriptor kinds itself and passes every other type
 * to the base context.
 */
using Microsoft.EntityFrameworkCore;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using System.Threading.Tasks;
using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts;
using braraVio.Data.Shared;
using braraVio.Data.SqlProvider;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Shared;
using braraVio.Metadata.SqlProvider.Behaviors;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.SqlProvider.Extensions;

namespace braraVio.Metadata.SqlProvider
{
	public partial class MetadataDataContext : SharedDataContext
	{
		/// <summary>
		/// Entity sets mapped by this context; the existence checks below query the descriptor,
		/// function, variable, sum expression and tenant sets directly.
		/// </summary>
		public DbSet<BinaryObject> BinaryObjects { get; set; }
		public DbSet<CustomFunction> CustomFunctions { get; set; }
		public DbSet<FieldDescriptor> FieldDescriptors { get; set; }
		public DbSet<IndexDescriptor> IndexDescriptors { get; set; }
		public DbSet<PersistedVariable> PersistedVariables { get; set; }
		public DbSet<RelationDescriptor> RelationDescriptors { get; set; }
		public DbSet<SumExpression> SumExpressions { get; set; }
		public DbSet<TableDescriptor> TableDescriptors { get; set; }
		public DbSet<Tenant> Tenants { get; set; }
		public DbSet<UserMark> UserMarks { get; set; }
		public DbSet<UserMarkExpression> UserMarkExpressions { get; set; }

		/// <summary>
		/// Static list holding a single entry, Language.Default.
		/// </summary>
		static IEnumerable<ILanguage> _supportedLanguages = new[] { Language.Default };


		/// <summary>
		/// Only field, table, index and relation descriptors are dropped here; any other type is
		/// accepted only if the base context accepts it.
		/// </summary>
		public override bool CanDrop<T>(T element)
		{
			return element is IFieldDescriptor ||
			       element is ITableDescriptor ||
			       element is IIndexDescriptor ||
			       element is IRelationDescriptor ||
			       base.CanDrop(element);
		}

		/// <summary>
		/// Covers more types than CanDrop. A tenant or custom function, for example, passes here,
		/// but whether it can be dropped is left to the base context.
		/// </summary>
		public override bool CanSave<T>(T element)
		{
			return
				element is IFieldDescriptor
				|| element is ITableDescriptor
				|| element is IIndexDescriptor
				|| element is ITenant
				|| element is IPersistedVariable
				|| element is IRelationDescriptor
				|| element is IUserMarkExpression
				|| element is ISumExpression
				|| element is IUserMark
				|| element is ICustomFunction
				|| base.CanSave(element);
		}

		public override async Task DropAsync<T>(T element, bool configureAwait = false)
		{
			// A null element fails here before any type test.
			Guard.ArgumentNotNull(element, nameof(element));

			// test if removal is possible
			if (!CanDrop(element))
			{
				// The message uses the runtime type name, so an implementing class is reported
				// rather than the contract interface T.
				throw new NotSupportedException($"Type {element.GetType().Name} cannot be handled");
			}

			// The type tests run in this order and the first match returns. An element
			// implementing several descriptor interfaces is therefore dropped as a field
			// descriptor before any other kind.
			var fieldDescriptor = element as IFieldDescriptor;
			if (fieldDescriptor != null)
			{
				await FieldDescriptorBehaviors.DropAsync(fieldDescriptor, this);
				return;
			}

			var tableDescriptor = element as ITableDescriptor;
			if (tableDescriptor != null)
			{
				// Table descriptors go through TableDetailsBehaviors, not a behavior class named
				// after the descriptor.
				await TableDetailsBehaviors.DropAsync(tableDescriptor, this);
				return;
			}

			var indexDescriptor = element as IIndexDescriptor;
			if (indexDescriptor != null)
			{
				await IndexDescriptorBehavior.DropAsync(indexDescriptor, this);
				return;
			}

			var relationDescriptor = element as IRelationDescriptor;
			if (relationDescriptor != null)
			{
				// Relation descriptors use the generic entity behavior, with the set name passed
				// as a string.
				await DataEntityBaseBehaviors.DropAsync(relationDescriptor, "RelationDescriptors", this);
			}
		}

		/// <summary>
		/// Returns true if an element of type T with the given ObjectId or Name exists in the database
		/// </summary>
		/// <typeparam name="T">Contract type of the element</typeparam>
		/// <param name="objectIdOrName">ObjectId (GUID) or Name (string) of the element</param>
		public virtual bool Exists<T>(object objectIdOrName)
		{
			// A null argument is rejected before any type test, so even an unsupported T fails
			// here first.
			Guard.ArgumentNotNull(objectIdOrName, nameof(objectIdOrName));

			// The branches are tried in a fixed order, each testing whether T is assignable to a
			// contract interface. T may therefore be the interface itself or a type that
			// implements it.
			if (typeof(IFieldDescriptor).IsAssignableFrom(typeof(T)))
			{
				// A boxed Guid unboxes into the nullable and a string casts to the string, so at
				// most one of the two is non-null. Any other argument, such as the int 5, leaves
				// both null and throws.
				Guid? fieldGuid = objectIdOrName as Guid?;
				string fieldName = objectIdOrName as string;
				if (fieldGuid == null && fieldName == null)
				{
					throw new ArgumentException($"ObjectId (GUID) or Name (string) expected");
				}
				// Short-circuiting runs only one query. Exists<IFieldDescriptor>("Amount") finds
				// fieldGuid null, skips the ObjectId query and checks only whether a field is
				// named "Amount".
				return (fieldGuid != null && FieldDescriptors.Any(p => p.ObjectId == fieldGuid)) || (fieldName != null && FieldDescriptors.Any(p => p.Name == fieldName));
			}
			// Same pattern as the field branch, applied to table descriptors.
			if (typeof(ITableDescriptor).IsAssignableFrom(typeof(T)))
			{
				Guid? tableGuid = objectIdOrName as Guid?;
				string tableName = objectIdOrName as string;
				if (tableGuid == null && tableName == null)
				{
					throw new ArgumentException($"ObjectId (GUID) or Name (string) expected");
				}
				return (tableGuid != null && TableDescriptors.Any(p => p.ObjectId == tableGuid)) || (tableName != null && TableDescriptors.Any(p => p.Name == tableName));
			}
			// Custom functions can be looked up here, although CanDrop does not cover them.
			if (typeof(ICustomFunction).IsAssignableFrom(typeof(T)))
			{
				Guid? functionGuid = objectIdOrName as Guid?;
				string functionName = objectIdOrName as string;
				if (functionGuid == null && functionName == null)
				{
					throw new ArgumentException($"ObjectId (GUID) or Name (string) expected");
				}
				return (functionGuid != null && CustomFunctions.Any(p => p.ObjectId == functionGuid)) || (functionName != null && CustomFunctions.Any(p => p.Name == functionName));
			}
			if (typeof(IIndexDescriptor).IsAssignableFrom(typeof(T)))
			{
				Guid? indexGuid = objectIdOrName as Guid?;
				string indexName = objectIdOrName as string;
				if (indexGuid == null && indexName == null)
				{
					throw new ArgumentException($"ObjectId (GUID) or Name (string) expected");
				}
				return (indexGuid != null && IndexDescriptors.Any(p => p.ObjectId == indexGuid)) || (indexName != null && IndexDescriptors.Any(p => p.Name == indexName));
			}
			// Persisted variables follow the same Guid-or-Name rule.
			if (typeof(IPersistedVariable).IsAssignableFrom(typeof(T)))
			{
				Guid? variableGuid = objectIdOrName as Guid?;
				string variableName = objectIdOrName as string;
				if (variableGuid == null && variableName == null)
				{
					throw new ArgumentException($"ObjectId (GUID) or Name (string) expected");
				}
				return (variableGuid != null && PersistedVariables.Any(p => p.ObjectId == variableGuid)) || (variableName != null && PersistedVariables.Any(p => p.Name == variableName));
			}
			if (typeof(ISumExpression).IsAssignableFrom(typeof(T)))
			{
				Guid? sumGuid = objectIdOrName as Guid?;
				string sumName = objectIdOrName as string;
				if (sumGuid == null && sumName == null)
				{
					throw new ArgumentException($"ObjectId (GUID) or Name (string) expected");
				}
				return (sumGuid != null && SumExpressions.Any(p => p.ObjectId == sumGuid)) || (sumName != null && SumExpressions.Any(p => p.Name == sumName));
			}
			// Tenants are the last type tested before the method gives up.
			if (typeof(ITenant).IsAssignableFrom(typeof(T)))
			{
				Guid? tenantGuid = objectIdOrName as Guid?;
				string tenantName = objectIdOrName as string;
				if (tenantGuid == null && tenantName == null)
				{
					throw new ArgumentException($"ObjectId (GUID) or Name (string) expected");
				}
				return (tenantGuid != null && Tenants.Any(p => p.ObjectId == tenantGuid)) || (tenantName != null && Tenants.Any(p => p.Name == tenantName));
			}

			// Relation descriptors, user marks and other types not tested above end here. This
			// overload throws instead of deferring to the base context.
			throw new NotSupportedException($"Type {typeof(T).Name} is not supported");
		}

		/// <summary>
		/// Asynchronous twin of Exists with the same type order and argument rules; each branch
		/// awaits AnyAsync instead of calling Any.
		/// </summary>
		public virtual async Task<bool> ExistsAsync<T>(object objectIdOrName)
		{
			Guard.ArgumentNotNull(objectIdOrName, nameof(objectIdOrName));

			if (typeof(IFieldDescriptor).IsAssignableFrom(typeof(T)))
			{
				Guid? fieldGuid = objectIdOrName as Guid?;
				string fieldName = objectIdOrName as string;
				if (fieldGuid == null && fieldName == null)
				{
					throw new ArgumentException($"ObjectId (GUID) or Name (string) expected");
				}
				// The second await runs only when the first operand is false and a name was given.
				// Because only one of the Guid and the name is ever set, at most one database
				// round trip happens per call.
				return (fieldGuid != null && await FieldDescriptors.AnyAsync(p => p.ObjectId == fieldGuid)) || (fieldName != null && await FieldDescriptors.AnyAsync(p => p.Name == fieldName));
			}
			if (typeof(ITableDescriptor).IsAssignableFrom(typeof(T)))
			{
				Guid? tableGuid = objectIdOrName as Guid?;
				string tableName = objectIdOrName as string;
				if (tableGuid == null && tableName == null)
				{
					throw new ArgumentException($"ObjectId (GUID) or Name (string) expected");
				}
				return (tableGuid != null && await TableDescriptors.AnyAsync(p => p.ObjectId == tableGuid)) || (tableName != null && await TableDescriptors.AnyAsync(p => p.Name == tableName));
			}
			if (typeof(ICustomFunction).IsAssignableFrom(typeof(T)))
			{
				Guid? functionGuid = objectIdOrName as Guid?;
				string functionName = objectIdOrName as string;
				if (functionGuid == null && functionName == null)
				{
					throw new ArgumentException($"ObjectId (GUID) or Name (string) expected");
				}
				return (functionGuid != null && await CustomFunctions.AnyAsync(p => p.ObjectId == functionGuid)) || (functionName != null && await CustomFunctions.AnyAsync(p => p.Name == functionName));
			}
			if (typeof(IIndexDescriptor).IsAssignableFrom(typeof(T)))
			{
				Guid? indexGuid = objectIdOrName as Guid?;
				string indexName = objectIdOrName as string;
				if (indexGuid == null && indexName == null)
				{
					throw new ArgumentException($"ObjectId (GUID) or Name (string) expected");
				}
				return (indexGuid != null && await IndexDescriptors.AnyAsync(p => p.ObjectId == indexGuid)) || (indexName != null && await IndexDescriptors.AnyAsync(p => p.Name == indexName));
			}
			if (typeof(IPersistedVariable).IsAssignableFrom(typeof(T)))
			{
				Guid? variableGuid = objectIdOrName as Guid?;
				string variableName = objectIdOrName as string;
				if (variableGuid == null && variableName == null)
				{
					throw new ArgumentException($"ObjectId (GUID) or Name (string) expected");
				}
				return (variableGuid != null && await PersistedVariables.AnyAsync(p => p.ObjectId == variableGuid)) || (variableName != null && await PersistedVariables.AnyAsync(p => p.Name == variableName));
			}
			if (typeof(ISumExpression).IsAssignableFrom(typeof(T)))
			{
				Guid? sumGuid = objectIdOrName as Guid?;
				string sumName = objectIdOrName as string;
				if (sumGuid == null && sumName == null)
				{
					throw new ArgumentException($"ObjectId (GUID) or Name (string) expected");
				}
				return (sumGuid != null && await SumExpressions.AnyAsync(p => p.ObjectId == sumGuid)) || (sumName != null && await SumExpressions.AnyAsync(p => p.Name == sumName));
			}
			if (typeof(ITenant).IsAssignableFrom(typeof(T)))
			{
				Guid? tenantGuid = objectIdOrName as Guid?;
				string tenantName = objectIdOrName as string;
				if (tenantGuid == null && tenantName == null)
				{
					throw new ArgumentException($"ObjectId (GUID) or Name (string) expected");
				}
				return (tenantGuid != null && await Tenants.AnyAsync(p => p.ObjectId == tenantGuid)) || (tenantName != null && await Tenants.AnyAsync(p => p.Name == tenantName));
			}

			// As in the synchronous version, unsupported types throw rather than reaching the base
			// context.
			throw new NotSupportedException($"Type {typeof(T).Name} is not supported");
		}

		/// <summary>
		/// Overload used through the base contract. Unlike the two methods above, it covers
		/// relation descriptors and lets unknown types fall through to the base context.
		/// </summary>
		public override bool Exists<T>(Guid? objectId, string name, bool checkBoth = false)
		{
			// An empty name counts as missing, so a call with no ObjectId and a name of "" throws
			// here.
			if (!objectId.HasValue && string.IsNullOrEmpty(name))
			{
				// A null parameter name is passed because the check involves two arguments.
				throw new ArgumentNullException(null, "Either objectId or name must be set");
			}

			// Testing the concrete class as well lets T be the entity type, for example
			// Exists<FieldDescriptor>.
			bool isFieldDescriptor = typeof(IFieldDescriptor).IsAssignableFrom(typeof(T)) || typeof(FieldDescriptor).IsAssignableFrom(typeof(T));
			bool isTableDescriptor = typeof(ITableDescriptor).IsAssignableFrom(typeof(T)) || typeof(TableDescriptor).IsAssignableFrom(typeof(T));
			bool isIndexDescriptor = typeof(IIndexDescriptor).IsAssignableFrom(typeof(T)) || typeof(IndexDescriptor).IsAssignableFrom(typeof(T));
			bool isRelationDescriptor = typeof(IRelationDescriptor).IsAssignableFrom(typeof(T)) || typeof(RelationDescriptor).IsAssignableFrom(typeof(T));

			if (isFieldDescriptor)
			{
				// With checkBoth, ObjectId and Name must match on the same row, not on two
				// different records.
				if (checkBoth)
				{
					Guard.ArgumentNotNull(objectId, nameof(objectId));
					Guard.ArgumentNotNull(name, nameof(name));

					return FieldDescriptors.Any(p => p.ObjectId == objectId.Value && p.Name == name);
				}
				// Without checkBoth, the ObjectId wins whenever it is set.
				// Exists<TableDescriptor>(id, "Orders") queries only ObjectId == id and ignores
				// the name.
				if (objectId == null)
				{
					return FieldDescriptors.Any(p => p.Name == name);
				}
				return FieldDescriptors.Any(p => p.ObjectId == objectId);
			}

			// Table descriptors follow the same three cases as fields: both values, name only, or
			// ObjectId only.
			if (isTableDescriptor)
			{
				if (checkBoth)
				{
					Guard.ArgumentNotNull(objectId, nameof(objectId));
					Guard.ArgumentNotNull(name, nameof(name));

					return TableDescriptors.Any(p => p.ObjectId == objectId.Value && p.Name == name);
				}
				if (objectId == null)
				{
					return TableDescriptors.Any(p => p.Name == name);
				}
				return TableDescriptors.Any(p => p.ObjectId == objectId);
			}

			// Index descriptors use the same three-case rule.
			if (isIndexDescriptor)
			{
				if (checkBoth)
				{
					Guard.ArgumentNotNull(objectId, nameof(objectId));
					Guard.ArgumentNotNull(name, nameof(name));

					return IndexDescriptors.Any(p => p.ObjectId == objectId.Value && p.Name == name);
				}
				if (objectId == null)
				{
					return IndexDescriptors.Any(p => p.Name == name);
				}
				return IndexDescriptors.Any(p => p.ObjectId == objectId);
			}

			// Relation descriptors are supported here, though the object-argument Exists throws
			// for them.
			if (isRelationDescriptor)
			{
				if (checkBoth)
				{
					Guard.ArgumentNotNull(objectId, nameof(objectId));
					Guard.ArgumentNotNull(name, nameof(name));

					return RelationDescriptors.Any(p => p.ObjectId == objectId.Value && p.Name == name);
				}
				if (objectId == null)
				{
					return RelationDescriptors.Any(p => p.Name == name);
				}
				return RelationDescriptors.Any(p => p.ObjectId == objectId);
			}           

			// Types other than the four descriptor kinds go to the base context with the original
			// arguments, including checkBoth.
			return base.Exists<T>(objectId, name, checkBoth);
		}
	}
}
