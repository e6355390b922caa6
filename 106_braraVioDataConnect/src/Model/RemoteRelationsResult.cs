/*
 * Serializable result of a relations query, carrying a success flag, relation results, a type name
 * and errors. The error list is created lazily and goes through
 * RemoteOperationResultErrorsConverter, so JSON carries concrete RemoteOperationError items.
 */
using System;
using System.Collections.Generic;
using Newtonsoft.Json;
using braraVio.OrgDataFacade.Public.ComponentModel;

namespace braraVio.DataConnect.Model
{
   [Serializable]
   public class RemoteRelationsResult : Common.ServiceModel.MessageBodyBase<RemoteRelationsResult>
   {
      [JsonConverter(typeof(RemoteOperationResultErrorsConverter))]
      public IList<IDataOperationError> Errors
      {
         get { return _errors ?? (_errors = new List<IDataOperationError>()); }
         set { _errors = value; }
      }

      public IRelationsResult[] Relations { get; set; }

      public bool Success { get; set; }

      public string Typename { get; set; }

      private IList<IDataOperationError> _errors;
   }
}
