/*
 * Serializable holder for a cache's item count and the names of its registered types; the list
 * starts empty and its reference never changes.
 */
using System;
using System.Collections.Generic;

namespace braraVio.PortalAdmin.Public.Model
{
    [Serializable]
    public class CacheInfo
    {
        #region Class Implementation.

        public int Count { get; set; }

        public List<string> RegisteredTypes { get; }

        public CacheInfo()
        {
            RegisteredTypes = new List<string>();
        }

        #endregion Class Implementation.
    }
}
