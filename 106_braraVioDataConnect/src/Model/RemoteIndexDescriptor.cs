/*
 * Wraps the index descriptors of an entity type for transfer as a message body.
 */
using System;
using braraVio.OrgDataFacade.Public.Model;

namespace braraVio.DataConnect.Model
{
   [Serializable]
   public class RemoteIndexDescriptor : Common.ServiceModel.MessageBodyBase<RemoteIndexDescriptor>
   {
      public IOrgDataIndexDescriptor[] Indices { get; set; }
   }
}
