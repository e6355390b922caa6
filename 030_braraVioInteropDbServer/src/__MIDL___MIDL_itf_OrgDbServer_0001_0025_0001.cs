namespace braraVio.Interop.DbServer {
    public enum __MIDL___MIDL_itf_OrgDbServer_0001_0025_0001 {
        
        ORGDB_MARK_SHOWMARKED = 1,
        
        ORGDB_MARK_SHOWNOTMARKED = 2,
        
        /// <summary>
        /// Value 3 equals the bitwise OR of the two values above.
        /// </summary>
        ORGDB_MARK_SHOWALL = 3,
    }
}
