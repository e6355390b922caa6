/*
 * WCF data contract reporting the outcome of a user connection.
 */
using System.Runtime.Serialization;
using braraVio.Web.Public;

namespace braraVio.DataConnect.Model
{
   [DataContract]
   public class UserConnectResult : IUserConnectResult
   {
      [DataMember]
      public int ErrorCode { get; set; }

      [DataMember]
      public ServiceConnectErrorCode ReasonCode { get; set; }

      [DataMember]
      public ServiceConnectResult ResultValue { get; set; }

      /// <summary>
      /// With no arguments the result is Success with reason code 0. The errorCode argument fills
      /// ReasonCode, while the integer ErrorCode stays 0.
      /// </summary>
      public UserConnectResult(ServiceConnectResult resultValue = ServiceConnectResult.Success,
                               ServiceConnectErrorCode errorCode = 0)
      {
         ReasonCode = errorCode;
         ResultValue = resultValue;
      }
   }
}
