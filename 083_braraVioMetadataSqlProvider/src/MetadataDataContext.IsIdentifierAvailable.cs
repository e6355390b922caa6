/*
 * Checks whether the metadata store already holds a record of a given kind whose ObjectId or Name
 * matches a value, and returns true when such a record exists. The generic type argument picks
 * which entity set is queried. The runtime type of the argument picks whether the match is on
 * ObjectId or on Name. Each check is a single asynchronous existence query through Entity
 * Framework Core, so no entities are loaded.
 */
using Microsoft.EntityFrameworkCore;
using braraVio.Common.Diagnostics;
using braraVio.Data.SqlProvider;
using braraVio.Data.Shared;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Shared;
using System;
using System.Linq;
using System.Threading.Tasks;

namespace braraVio.Metadata.SqlProvider
{
    public partial class MetadataDataContext : SharedDataContext
    {
        /// <summary>
        /// Only typeof(T) is inspected, so T can be an interface or any type implementing one. The
        /// branches are tested in order, so a type implementing several of the interfaces goes to
        /// the first matching set, with field descriptors checked before table descriptors and so
        /// on. Example: T = ITableDescriptor with a Guid argument queries TableDescriptors by
        /// ObjectId and returns true if any row matches.
        /// </summary>
        public async Task<bool> IsIdentifierAvailable<T>(object objectIdOrName)
        {
            // Null is rejected before any type test, so a null argument never reaches the
            // ArgumentException branches.
            Guard.ArgumentNotNull(objectIdOrName, "objectIdOrName");

            if (typeof(IFieldDescriptor).IsAssignableFrom(typeof(T)))
            {
                // A boxed Guid matches here, while any other value type, such as an int, goes to
                // the exception branch.
                if (objectIdOrName is Guid)
                {
                    // AnyAsync returns true when at least one row matches, so false means no row
                    // holds this ObjectId.
                    return await this.FieldDescriptors.AnyAsync(p => p.ObjectId == (Guid)objectIdOrName);
                }
                else if (objectIdOrName is string)
                {
                    // The Name comparison is translated into the database query, so its matching
                    // rules come from the store rather than from C# string equality.
                    return await this.FieldDescriptors.AnyAsync(p => p.Name == (string)objectIdOrName);
                }
                else
                {
                    // Reached for any argument that is neither a Guid nor a string, and every
                    // entity branch below throws the same message for it.
                    throw new ArgumentException("ObjectId (GUID) or Name (string) expected");
                }
            }
            else if (typeof(ITableDescriptor).IsAssignableFrom(typeof(T)))
            {
                if (objectIdOrName is Guid)
                {
                    return await this.TableDescriptors.AnyAsync(p => p.ObjectId == (Guid)objectIdOrName);
                }
                else if (objectIdOrName is string)
                {
                    return await this.TableDescriptors.AnyAsync(p => p.Name == (string)objectIdOrName);
                }
                else
                {
                    throw new ArgumentException("ObjectId (GUID) or Name (string) expected");
                }
            }
            else if (typeof(ICustomFunction).IsAssignableFrom(typeof(T)))
            {
                if (objectIdOrName is Guid)
                {
                    return await this.CustomFunctions.AnyAsync(p => p.ObjectId == (Guid)objectIdOrName);
                }
                else if (objectIdOrName is string)
                {
                    return await this.CustomFunctions.AnyAsync(p => p.Name == (string)objectIdOrName);
                }
                else
                {
                    throw new ArgumentException("ObjectId (GUID) or Name (string) expected");
                }
            }
            else if (typeof(IIndexDescriptor).IsAssignableFrom(typeof(T)))
            {
                if (objectIdOrName is Guid)
                {
                    return await this.IndexDescriptors.AnyAsync(p => p.ObjectId == (Guid)objectIdOrName);
                }
                else if (objectIdOrName is string)
                {
                    return await this.IndexDescriptors.AnyAsync(p => p.Name == (string)objectIdOrName);
                }
                else
                {
                    throw new ArgumentException("ObjectId (GUID) or Name (string) expected");
                }
            }
            else if (typeof(IPersistedVariable).IsAssignableFrom(typeof(T)))
            {
                if (objectIdOrName is Guid)
                {
                    return await this.PersistedVariables.AnyAsync(p => p.ObjectId == (Guid)objectIdOrName);
                }
                else if (objectIdOrName is string)
                {
                    return await this.PersistedVariables.AnyAsync(p => p.Name == (string)objectIdOrName);
                }
                else
                {
                    throw new ArgumentException("ObjectId (GUID) or Name (string) expected");
                }
            }
            else if (typeof(ISumExpression).IsAssignableFrom(typeof(T)))
            {
                if (objectIdOrName is Guid)
                {
                    return await this.SumExpressions.AnyAsync(p => p.ObjectId == (Guid)objectIdOrName);
                }
                else if (objectIdOrName is string)
                {
                    return await this.SumExpressions.AnyAsync(p => p.Name == (string)objectIdOrName);
                }
                else
                {
                    throw new ArgumentException("ObjectId (GUID) or Name (string) expected");
                }
            }
            else if (typeof(braraVio.Data.Contracts.Entity.ITenant).IsAssignableFrom(typeof(T)))
            {
                // Tenants are matched through the ITenant contract from the data layer rather than
                // a metadata contract, but they are checked the same way by ObjectId or Name.
                if (objectIdOrName is Guid)
                {
                    return await this.Tenants.AnyAsync(p => p.ObjectId == (Guid)objectIdOrName);
                }
                else if (objectIdOrName is string)
                {
                    return await this.Tenants.AnyAsync(p => p.Name == (string)objectIdOrName);
                }
                else
                {
                    throw new ArgumentException("ObjectId (GUID) or Name (string) expected");
                }
            }
            else
            {
                // A T that implements none of the seven listed interfaces is never queried and
                // fails here instead of returning false.
                throw new NotSupportedException("Type " + typeof(T).Name + " is not supported");
            }
        }
    }
}
