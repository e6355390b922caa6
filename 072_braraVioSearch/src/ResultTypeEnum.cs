/*
 * Flag values that select how much a search result carries; they can be combined.
 */
using System;

namespace braraVio.Search
{
    [Flags]
    public enum ResultTypeEnum
    {
        Normal = 0,
        /// <summary>
        /// Combined with Api this gives 3; Normal, being 0, means that no flag is set.
        /// </summary>
        Extendet = 1,
        Api = 2,
    }
}
