/*
 * Declares a delegate that takes three inputs plus a fourth argument by reference and returns a
 * result.
 */
using braraVio.Interop.DbServer;
using System.Data.Common;

namespace braraVio.OrgDataFacade.ComponentModel
{
	internal delegate TResult ActionWithRef<in T1, in T2, in T3, T4, out TResult>(T1 arg1, T2 arg2, T3 arg3, ref T4 arg4);

}
