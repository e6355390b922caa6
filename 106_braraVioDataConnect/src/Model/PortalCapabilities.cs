/*
 * Serializable snapshot of a portal's leased, used and unexpired channel counts and of its leased
 * and used quota with a QuotaSince timestamp. CopyFrom overwrites all six values from another
 * IPortalCapabilities, so an existing instance can be refreshed in place.
 */
using System;
using System.Runtime.Serialization;

namespace braraVio.DataConnect.Model
{
   [DataContract]
   public class PortalCapabilities : IPortalCapabilities
   {
      [DataMember]
      public int ChannelsLeased { get; set; }

      [DataMember]
      public int ChannelsNotExpired { get; set; }

      [DataMember]
      public int ChannelsUsed { get; set; }

      [DataMember]
      public long QuotaLeased { get; set; }

      [DataMember]
      public DateTime QuotaSince { get; set; }

      [DataMember]
      public long QuotaUsed { get; set; }

      /// <summary>
      /// Copy the properties from the specified <paramref name="capabilities"/> object.
      /// </summary>
      /// <param name="capabilities">
      /// A <see cref="IPortalCapabilities"/> instance.
      /// </param>
      public void CopyFrom(IPortalCapabilities capabilities)
      {
         // capabilities must not be null; the first read would throw a NullReferenceException.
         ChannelsLeased = capabilities.ChannelsLeased;
         ChannelsNotExpired = capabilities.ChannelsNotExpired;
         ChannelsUsed = capabilities.ChannelsUsed;
         QuotaLeased = capabilities.QuotaLeased;
         QuotaSince = capabilities.QuotaSince;
         QuotaUsed = capabilities.QuotaUsed;
      }
   }
}
