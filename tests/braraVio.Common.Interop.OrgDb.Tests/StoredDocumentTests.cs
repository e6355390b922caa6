using System;
using System.Reflection;
using System.Runtime.Serialization;
using braraVio.Common.Interop.OrgDb;
using Xunit;

// The compound storage itself needs Windows' ole32 (absent under Mono: the constructor throws); the
// document is taken without its constructor, the header and link name that IsUrl reads are given
// as the loaded header would.
public class StoredDocumentTests
{
    private static StoredDocument Document(string linkName, Guid userClsId)
    {
        var document = (StoredDocument)FormatterServices.GetUninitializedObject(typeof(StoredDocument));
        typeof(StoredDocument).GetField("_linkName", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(document, linkName);
        typeof(StoredDocument).GetField("_docHdr", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(document, new DocumentHeader { UserClsId = userClsId });
        return document;
    }

    [Fact]
    public void IsUrl_ALinkedDocumentOfTheHtmlClassIsAUrl()
    {
        Assert.True(Document("intranet/start", DocumentHeader.GuidHtmlDocument).IsUrl);
        Assert.False(Document(null, DocumentHeader.GuidHtmlDocument).IsUrl);
        Assert.Throws<ArgumentNullException>(() => new StoredDocument(null));
    }
}
