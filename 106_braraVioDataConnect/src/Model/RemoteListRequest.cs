/*
 * Serializable list query for an entity type, limited to Count items and to the named fields. Each
 * constructor fills one query shape: a plain first page, a page reached by SkipPages from an OID,
 * or a lookup by index name and value with IsMultiIndex. Members that a constructor does not take
 * stay at their defaults.
 */
using System;
using System.Collections.Generic;

namespace braraVio.DataConnect.Model
{
   [Serializable]
   public class RemoteListRequest : Common.ServiceModel.MessageBodyBase<RemoteListRequest>
   {
      public int Count { get; set; }

      public string Shortcut { get; set; }

      public IEnumerable<string> Fieldnames { get; set; }

      public string Index { get; set; }

      public bool IsMultiIndex { get; set; }

      public string Oid { get; set; }

      public int SkipPages { get; set; }

      public string Typename { get; set; }

      public string Value { get; set; }

      public RemoteListRequest()
      {
      }

      /// <summary>
      /// type must be non-null, because its assembly-qualified name becomes Typename.
      /// </summary>
      public RemoteListRequest(Type type, int count, IEnumerable<string> fieldnames)
      {
         Count = count;
         Fieldnames = fieldnames;
         Typename = type.AssemblyQualifiedName;
      }

      public RemoteListRequest(Type type, int count, int skipPages, string oid, IEnumerable<string> fieldnames)
      {
         Count = count;
         Fieldnames = fieldnames;
         Oid = oid;
         SkipPages = skipPages;
         Typename = type.AssemblyQualifiedName;
      }

      public RemoteListRequest(Type type, int count, string index, string value, bool isMultiIndex, IEnumerable<string> fieldnames)
      {
         Count = count;
         Fieldnames = fieldnames;
         Index = index;
         IsMultiIndex = isMultiIndex;
         Typename = type.AssemblyQualifiedName;
         Value = value;
      }
   }
}
