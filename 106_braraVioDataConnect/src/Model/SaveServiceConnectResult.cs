/*
 * Pairs a save's error code with a database instance.
 */
using braraVio.Web.Public;

namespace braraVio.DataConnect.Model
{
   public class SaveServiceConnectResult : ISaveServiceConnectResult
   {
      public ServiceConnectErrorCode ErrorCode { get; set; }

      public Data.IOrgDbInstance Instance { get; set; }
   }
}
