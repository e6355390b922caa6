/*
 * Checks that RemoveHTMLTags strips tags before decoding entities, so markup written as entities
 * comes out as literal text and a lone '<' survives.
 */
using braraVio.TextModule;
using Xunit;

public class BusinessLogicTests
{
    [Fact]
    public void RemoveHTMLTags_DropsEveryTag_ThenDecodesTheEntities()
    {
        var logic = new BusinessLogic();

        Assert.Equal("Sehr geehrte Frau Muster, anbei & mit Gruß", logic.RemoveHTMLTags("<p>Sehr geehrte <b>Frau Muster</b>,<br/> anbei &amp; mit Gru&szlig;</p>"));
        Assert.Equal("<b>fett</b>", logic.RemoveHTMLTags("&lt;b&gt;fett&lt;/b&gt;"));   // escaped markup is text and stays
        Assert.Equal("a < b", logic.RemoveHTMLTags("a < b"));                    // a lone '<' stays
    }
}
