/*
 * Types of SQL columns that the search code tells apart.
 */
namespace braraVio.Search
{
    public enum SQLFieldType
    {
        Digit,
        Text,
        /// <summary>
        /// String is an alias with the same value as Text, so Date continues the numbering at 2.
        /// </summary>
        String = Text,
        Date,
        Uniqueidentifier,
        Unknown
    }
}
