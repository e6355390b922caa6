/*
 * Carries the OID and type name of an entity to delete; the generic form fills Typename from T
 * automatically.
 */
namespace braraVio.DataConnect.Model
{
   [System.Serializable]
   public class RemoteDeleteRequest<T> : RemoteDeleteRequest where T : class
   {
      public RemoteDeleteRequest()
      {
         Typename = typeof(T).AssemblyQualifiedName;
      }
   }

   [System.Serializable]
   public class RemoteDeleteRequest : Common.ServiceModel.MessageBodyBase<RemoteDeleteRequest>
   {
      public string Oid { get; set; }

      public string Typename { get; set; }
   }
}
