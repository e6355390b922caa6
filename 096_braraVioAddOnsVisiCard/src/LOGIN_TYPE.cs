/*
 * Gives names to four integer login result codes.
 */
using braraVio.Interop.DbServer;

namespace braraVio.AddOns.VisiCard{
    public enum LOGIN_TYPE:int{
        LOGIN_AddOnOK = 0,
        LOGIN_DemoDB = 1,
        LOGIN_NoLic = 2,
        LOGIN_Error = 16
    }

}
