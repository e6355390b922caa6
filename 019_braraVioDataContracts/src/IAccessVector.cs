/*
 * Declares access-right entries: nullable create, delete, execute, read and update flags, ids for
 * the referenced object and the owner, and a CheckAccess test. Generic forms add a typed owner and
 * a collection of such entries.
 */
using System;
using Autofac;

namespace braraVio.Data.Contracts
{
    public interface IAccessVector : Entity.IDataEntityBase
    {
        Nullable<bool> IsCanCreate { get; set; }
        Nullable<bool> IsCanDelete { get; set; }
        Nullable<bool> IsCanExecute { get; set; }
        Nullable<bool> IsCanRead { get; set; }
        Nullable<bool> IsCanUpdate { get; set; }
        Guid ReferenceObjectId { get; }
        Guid OwnerObjectId { get; }

        bool CheckAccess(ComponentModel.AccessMode access);
    }

	public interface IAccessVectorCollection<T>:Collections.IDataCollection<IAccessVector<T>> where T:Entity.IDataEntityBase
	{
		T Owner { get; set;}
	}
	
    public interface IAccessVector<T>:IAccessVector where T: Entity.IDataEntityBase
    {
        T Owner { get; set; }
    }
}
