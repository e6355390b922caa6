using System;
using System.Collections.Generic;
using System.Linq.Expressions;
using System.Runtime.Serialization;
using braraVio.Common.ServiceModel;

namespace braraVio.DataConnect.Model
{
   [Serializable]
   [DataContract]
   public class RemoteChangeIndexRequest : MessageBodyBase<RemoteChangeIndexRequest>, IRemoteChangeIndexRequest
   {
      /// <summary>
      /// Gets/Sets the number (max) of items that shall be contained in the result.
      /// </summary>
      ///  <seealso cref="IRemoteChangeIndexRequest.Count"/>
      [DataMember]
      public int Count { get; set; }

      /// <summary>
      /// Gets/Sets a, possibly empty, collection of entities properties that shall be contained in the result.
      /// </summary>
      /// <seealso cref="IRemoteChangeIndexRequest.Fieldnames"/>
      [DataMember]
      public IEnumerable<string> Fieldnames { get; set; }

      /// <summary>
      /// Gets/Sets the name of the index that shall be observed.
      /// </summary>
      /// <seealso cref="IRemoteChangeIndexRequest.Index"/>
      [DataMember]
      public string Index { get; set; }

      /// <summary>
      /// Gets/Sets the index value that shall not be exceeded.
      /// </summary>
      /// <seealso cref="IRemoteChangeIndexRequest.Limit"/>
      [DataMember]
      public int Limit { get; set; }
      
      /// <summary>
      /// Gets/Sets the OID of the content managing entity if this shall be retrieved  
      /// explicitly.
      /// </summary>
      /// <seealso cref="IRemoteChangeIndexRequest.Oid"/>
      [DataMember]
      public string Oid { get; set; }

      /// <summary>
      /// Gets/Sets the .NET typename information about the content managing entity
      /// type.
      /// </summary>
      /// <seealso cref="IRemoteChangeIndexRequest.Typename"/>
      [DataMember]
      public string Typename { get; set; }

      public RemoteChangeIndexRequest()
      {
      }

      /// <summary>
      /// Standard ctor
      /// </summary>
      /// <param name="typename">
      /// A <see cref="String"/> value holding the .NET typename information about the
      /// content managing entity type.
      /// </param>
      /// <param name="index">
      /// A <see cref="String"/> value holding the index name for the entities that are 
      /// observed.
      /// </param>
      /// <param name="oid">
      /// A <see cref="String"/> value holding the OID information about the content 
      /// managing entity that shall be returned.
      /// <remarks>
      ///  Set to <see cref="String.Empty"/> to just return the first entities on the
      /// observed index.
      /// </remarks>
      /// </param>
      /// <param name="count">
      /// A <see cref="Int32"/> value holding the number (max) of items that shall be
      /// contained in the result.
      /// </param>
      /// <param name="limit">
      /// A <see cref="Int32"/> value holding the index value that shall not be exceeded.
      /// </param>
      /// <param name="fieldNames">
      /// A, possibly empty, collection of strings holding the individual names of
      /// entities properties that shall be returned.
      /// <remarks>
      ///  Set to <see cref="IEnumerable{T}.IsEmpty{T}"/> in order to return all 
      /// properties (i.e. using <see cref="Expression"/> trees and reflection for 
      /// shortening the property values is used internally).
      /// </remarks>
      /// </param>
      public RemoteChangeIndexRequest(string typename, string index, string oid, int count, int limit,
                                      IEnumerable<string> fieldNames)
      {
         Count = count;
         Fieldnames = fieldNames;
         Index = index;
         Limit = limit;
         Oid = oid;
         Typename = typename;
      }
   }
}
