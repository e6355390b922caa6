/*
 * Describes a document attachment: read-only access flags, description, size, extension, MIME type
 * and validity, plus settable raw bytes, Guid id, type number, download and link names and a URL
 * flag. IsLink is read-only while IsUrl can be set.
 */
using System;

namespace braraVio.OrgDataFacade.Public.Model {
  public interface IOrgDataDocumentInfo {
    #region Properties
    bool CanRead { get; }
    bool CanWrite { get; }
    string Description { get; }

    byte[] DocData {
      get;
      set;
    }

    Guid DocId {
      get;
      set;
    }

    string DocExtension {
      get;
    }

    long DocSize { get; }

    int DocType {
      get;
      set;
    }

    string DownloadName {
      get;
      set;
    }

    bool IsLink { get; }

    bool IsUrl {
      get;
      set;
    }

    bool IsValid { get; }

    string LinkName {
      get;
      set;
    }

    string PseudoLink { get; }

    string Mime { get; }
    #endregion Properties
  }
}
