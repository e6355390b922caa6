/*
 * Each test writes its XML to a temp file with a unique name, and Dispose deletes it. One test
 * reads a target with its table, field and property action. The other expects a document with a
 * DTD to be refused.
 */
using System;
using System.IO;
using System.Linq;
using System.Xml;
using braraVio.OdbUtil.Model;
using Xunit;

namespace braraVio.OdbUtil.Tests
{
    public class PropertiesReaderTests : IDisposable
    {
        private readonly string _file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".xml");

        public void Dispose() => File.Delete(_file);

        [Fact]
        public void ParseFromFile_ReadsTargetsAndTheirProperties()
        {
            // The target sits inside a group element and holds a property followed by an empty
            // checkonsave element. Only the first action is checked, and it must be a
            // PropertyAction.
            File.WriteAllText(_file, "<definitions><group><target table=\"Address\" field=\"Name\"><property name=\"Caption\">Full name</property><checkonsave /></target></group></definitions>");
            var reader = new PropertiesReader();
            reader.ParseFromFile(_file);

            var target = reader.Targets.Single();
            Assert.Equal("Address", target.Table);
            Assert.Equal("Name", target.Field);
            var property = Assert.IsType<PropertyAction>(target.Actions.First());
            Assert.Equal("Caption", property.Name);
            Assert.Equal("Full name", property.Value);
        }

        [Fact]
        public void ParseFromFile_RefusesADocumentWithADtd()
        {
            // The DTD declares an internal entity that the field attribute uses. The expected
            // XmlException shows the reader rejects the document rather than expanding the entity.
            File.WriteAllText(_file, "<!DOCTYPE definitions [<!ENTITY x \"y\">]><definitions><target table=\"A\" field=\"&x;\" /></definitions>");
            Assert.Throws<XmlException>(() => new PropertiesReader().ParseFromFile(_file));
        }
    }
}
