/*
 * Numeric codes that classify a system object, read through IOrgSysObject.ObjectType; the values
 * are explicit and skip 6 through 15.
 */
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;

namespace braraVio.Metadata.Public.ComponentModel
{
    public enum OrgObjectType
    {
        Undefined = 0,
        Table = 1,
        Column = 2,
        Row = 3,
        Field = 4,
        MetaTable = 5,
        Binary = 16,
    }
}
