/*
 * Describes a lease: a read-only expiry time and the session currently using it.
 */
using System;

namespace braraVio.DataConnect
{
   public interface ILeaseInfo
   {
      DateTime Expires { get; }

      Guid UsedBySession { get; set; }
   }
}
