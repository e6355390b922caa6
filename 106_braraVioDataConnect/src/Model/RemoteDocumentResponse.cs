/*
 * Serializable document info and content returned to a remote caller, with block fields for
 * sending a document in parts. The copy constructor takes the descriptive values and DocData from
 * any IOrgDataDocumentInfo. DocSize, DocType and the block fields keep their defaults and must be
 * set separately. DocData goes through RemoteDocumentInfoBinaryConverter, so JSON carries it as a
 * base64 string.
 */
using System;
using Newtonsoft.Json;
using braraVio.OrgDataFacade.Public.Model;

namespace braraVio.DataConnect.Model
{
   [Serializable]
   public class RemoteDocumentResponse : Common.ServiceModel.MessageBodyBase<RemoteDocumentResponse>, IOrgDataDocumentInfo
   {
      /// <summary>
      /// Standard Ctor
      /// <remarks>
      /// JSON de-serializing seems to need a parameterless Ctor
      /// </remarks>
      /// </summary>
      public RemoteDocumentResponse()
      {
      }

      /// <summary>
      /// Ctor to copy from a <see cref="IOrgDataDocumentInfo"/>
      /// </summary>
      /// <param name="docinfo"></param>
      public RemoteDocumentResponse(IOrgDataDocumentInfo docinfo)
      {
         CanRead = docinfo.CanRead;
         CanWrite = docinfo.CanWrite;
         Description = docinfo.Description;
         DocExtension = docinfo.DocExtension;
         DownloadName = docinfo.DownloadName;
         DocId = docinfo.DocId;
         IsLink = docinfo.IsLink;
         IsUrl = docinfo.IsUrl;
         IsValid = docinfo.IsValid;
         LinkName = docinfo.LinkName;
         PseudoLink = docinfo.PseudoLink;
         Mime = docinfo.Mime;
         // The array reference is shared with docinfo, not cloned, so a later change to either
         // buffer shows in both.
         DocData = docinfo.DocData;
      }

      public int BlockCount { get; set; }

      public int BlockNumber { get; set; }

      public int BlockSize { get; set; }

      public bool CanRead { get; set; }

      public bool CanWrite { get; set; }

      public string Description { get; set; }

      /// <summary>
      /// Written and read as a base64 string by the attached converter; a JSON null reads back as
      /// null.
      /// </summary>
      [JsonConverter(typeof(RemoteDocumentInfoBinaryConverter))]
      public byte[] DocData { get; set; }

      public Guid DocId { get; set; }

      public string DocExtension { get; set; }

      public long DocSize { get; set; }

      public int DocType { get; set; }

      public string DownloadName { get; set; }

      public bool IsLastBlock { get; set; }

      public bool IsLink { get; set; }

      public bool IsUrl { get; set; }

      public bool IsValid { get; set; }

      public string LinkName { get; set; }

      public string PseudoLink { get; set; }

      public string Mime { get; set; }
   }
}
