/*
 * Names horizontal alignments in the low values 0 to 2 and vertical ones in the separate bits 0x10
 * and 0x20, so one of each can be OR-ed, e.g. 1 | 0x20 = 0x21.
 */
namespace braraVio.Interop.Data
{
    public enum OrgDataAlignEnum
    {
        ORGDATA_ALIGN_HORZ_LEFT = 0,
        ORGDATA_ALIGN_HORZ_CENTER = 1,
        ORGDATA_ALIGN_HORZ_RIGHT = 2,
        /// <summary>
        /// Left, top and normal all equal 0, so a zero value reads as any of them.
        /// </summary>
        ORGDATA_ALIGN_VERT_TOP = 0,
        ORGDATA_ALIGN_VERT_CENTER = 0x10,
        ORGDATA_ALIGN_VERT_BOTTOM = 0x20,
        ORGDATA_ALIGN_NORMAL = 0,
        /// <summary>
        /// These names are aliases that repeat the numbers above.
        /// </summary>
        horizontalAlignLeft = ORGDATA_ALIGN_HORZ_LEFT,
        horizontalAlignCenter = ORGDATA_ALIGN_HORZ_CENTER,
        horizontalAlignRight = ORGDATA_ALIGN_HORZ_RIGHT,
        verticalAlignTop = ORGDATA_ALIGN_VERT_TOP,
        verticalAlignCenter = ORGDATA_ALIGN_VERT_CENTER,
        verticalAlignBottom = ORGDATA_ALIGN_VERT_BOTTOM,
        orgDataAlignLeft = ORGDATA_ALIGN_HORZ_LEFT,
        orgDataAlignCenter = ORGDATA_ALIGN_HORZ_CENTER,
        orgDataAlignRight = ORGDATA_ALIGN_HORZ_RIGHT,
        orgDataAlignVCenter = ORGDATA_ALIGN_VERT_CENTER,
        // A value that no existing member has; 055 tests for it (an alignment it does not know).
        orgDataAlignUnknown = -1,

    }

}
