namespace braraVio.ePost.Filing
{
    /// <summary>
    /// 此列舉定義 Query 的型態。
    /// </summary>
    public enum QueryType
    {
        /// <summary>
        /// 動態的
        /// </summary>
        Default = 0,

        /// <summary>
        /// 靜態的
        /// </summary>
        Constant = 1
    }
}
