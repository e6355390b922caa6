namespace braraVio.Interop.Data
{
    /// <summary>
    /// Horizontal values use the low nibble and vertical values bits 4-5, so one of each combines
    /// with bitwise OR.
    /// </summary>
    public enum OrgDataAlignEnum
    {
        ORGDATA_ALIGN_HORZ_LEFT = 0,
        ORGDATA_ALIGN_HORZ_CENTER = 1,
        ORGDATA_ALIGN_HORZ_RIGHT = 2,
        /// <summary>
        /// Zero, like left and normal, so top alignment cannot be tested with a flag mask.
        /// </summary>
        ORGDATA_ALIGN_VERT_TOP = 0,
        ORGDATA_ALIGN_VERT_CENTER = 0x10,
        ORGDATA_ALIGN_VERT_BOTTOM = 0x20,
        ORGDATA_ALIGN_NORMAL = 0

    }

}
