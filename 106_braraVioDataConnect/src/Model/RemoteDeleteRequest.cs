namespace braraVio.DataConnect.Model
{
   public class RemoteDeleteRequest<T> : RemoteDeleteRequest where T : class
   {
      public RemoteDeleteRequest()
      {
         Typename = typeof(T).AssemblyQualifiedName;
      }
   }

   public class RemoteDeleteRequest : Common.ServiceModel.MessageBodyBase<RemoteDeleteRequest>
   {
      public string Oid { get; set; }

      public string Typename { get; set; }
   }
}
