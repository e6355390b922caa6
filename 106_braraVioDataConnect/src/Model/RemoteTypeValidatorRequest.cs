/*
 * Serializable request to validate the named fields of a type for a given culture, stamped with
 * version 1.0.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using log4net;
using braraVio.Common.Diagnostics;

namespace braraVio.DataConnect.Model
{
   [Serializable]
   public class RemoteTypeValidatorRequest : Common.ServiceModel.MessageBodyBase<RemoteTypeValidatorRequest>,
                                             IRemoteTypeValidatorRequest
   {
      public string Culture { get; set; }

      public IEnumerable<string> Fieldnames { get; set; }

      public string Typename { get; set; }

      public string Version { get; set; }

      private static readonly ILog _logger = LoggerExtensions.Logger(typeof(RemoteTypeValidatorRequest));

      /// <summary>
      /// Protected, so outside code must use a constructor that fills the request.
      /// </summary>
      protected RemoteTypeValidatorRequest()
      {
      }

      public RemoteTypeValidatorRequest(string typename, IEnumerable<string> fieldnames, string culture)
      {
         Culture = culture;
         // ToList takes a snapshot of the field names, so later changes to the source do not alter
         // the request; a null fieldnames throws ArgumentNullException.
         Fieldnames = fieldnames.ToList();
         Typename = typename;
         Version = "1.0";
      }

      public RemoteTypeValidatorRequest(Type type, IEnumerable<string> fieldnames, string culture)
      {
         Culture = culture;
         Fieldnames = fieldnames.ToList();
         // type must be non-null; its assembly-qualified name becomes Typename.
         Typename = type.AssemblyQualifiedName;
         Version = "1.0";
      }
   }
}
