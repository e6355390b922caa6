/*
 * Holds a lease whose expiry is fixed at construction while its owning session can be reassigned
 * later.
 */
using System;

namespace braraVio.DataConnect.Model
{
   public class LeaseInfo : ILeaseInfo
   {
      public LeaseInfo(DateTime expires, Guid sessionId)
      {
         Expires = expires;
         UsedBySession = sessionId;
      }

      public DateTime Expires { get; private set; }

      public Guid UsedBySession { get; set; }
   }
}
