/*
 * Interfaces for a named, ordered property value tied to an owner by numeric id and by Guid; the
 * generic form hides Value with a typed one.
 */
namespace braraVio.OrgDataFacade.Public
{
    using System;
    using ComponentModel;

    public interface IOrgDataProperty
    {
        string Name { get; set; }
        long OwnerId { get; set; }
        Guid OwnerGuid { get; set; }
        int Sequence { get; set; }
        long UniqueId { get; }
        object Value { get; set; }
    }

    public interface IOrgDataProperty<T> : IOrgDataProperty
    {
        new T Value { get; set; }
    }
}
