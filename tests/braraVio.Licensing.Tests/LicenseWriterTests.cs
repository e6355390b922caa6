/*
 * Checks the XML that LicenseWriter produces for a licence descriptor, both through an XmlWriter
 * and through the static CreateDescriptorElement, and that the descriptor catalogue ships as an
 * embedded resource. A settable ILicenseDescriptor supplies the values. Write serialises one
 * descriptor to text and parses it back so its attributes and child elements can be inspected.
 */
using System;
using System.IO;
using System.Text;
using System.Xml;
using System.Xml.Linq;
using braraVio.Licensing.Contracts;
using braraVio.Licensing.Contracts.ComponentModel;
using braraVio.Licensing.Xml;
using Xunit;

namespace braraVio.Licensing.Tests
{
	public class LicenseWriterTests
	{
		/// <summary>
		/// Plain settable implementation, so each test sets only the values it checks.
		/// </summary>
		private class Descriptor : ILicenseDescriptor
		{
			public Guid ObjectId { get; set; }
			public string Name { get; set; }
			public string ShortName { get; set; }
			public LicenseType LicenseType { get; set; }
			public string Version { get; set; }
			public string Comment { get; set; }
			public bool HasExpirationDate { get; set; }
			public bool HasMaxUsers { get; set; }
			public bool HasMaxUsersConcurrent { get; set; }
			public DateTime? RetiryDate { get; set; }
		}

		/// <summary>
		/// The writer is disposed before the text is read so buffered output is flushed; with
		/// OmitXmlDeclaration the text holds only the element.
		/// </summary>
		private static XElement Write(ILicenseDescriptor descriptor)
		{
			var text = new StringBuilder();
			using (XmlWriter writer = XmlWriter.Create(text, new XmlWriterSettings { OmitXmlDeclaration = true }))
			{
				new LicenseWriter(writer).WriteDescriptor(descriptor);
			}
			return XElement.Parse(text.ToString());
		}

		[Fact]
		public void WritesDescriptorElement()
		{
			Guid key = Guid.NewGuid();
			XElement element = Write(new Descriptor { ObjectId = key, Name = "Base licence", ShortName = "BASE", LicenseType = LicenseType.License, Version = "7", HasMaxUsers = true });

			Assert.Equal("Descriptor", element.Name.LocalName);
			// The key attribute is the hyphenated D form of the Guid, uppercased.
			Assert.Equal(key.ToString("D").ToUpperInvariant(), (string)element.Attribute("key"));
			Assert.Equal("BASE", (string)element.Attribute("shortName"));
			Assert.Equal("License", (string)element.Attribute("licenseType"));
			Assert.Equal("7", (string)element.Attribute("version"));
			Assert.Equal("Base licence", (string)element.Element("Name"));
			// A null Comment produces no Comment element at all.
			Assert.Null(element.Element("Comment"));
			Assert.Equal("false", (string)element.Element("HasExpirationDate"));
			Assert.Equal("true", (string)element.Element("HasMaxUsers"));
			// HasMaxUsersConcurrent is written under the element name HasMaxConcurrentUsers.
			Assert.Equal("false", (string)element.Element("HasMaxConcurrentUsers"));
		}

		[Fact]
		public void PerpetualLicenceHasNoLimitFlags()
		{
			XElement element = LicenseWriter.CreateDescriptorElement(new Descriptor { ObjectId = Guid.NewGuid(), Name = "Site", ShortName = "SITE", LicenseType = LicenseType.Perpetual, Comment = "c", RetiryDate = new DateTime(2030, 1, 1) });

			// For a Perpetual licence the limit flags are left out, while Comment and the
			// retirement date, written as Retires, still appear.
			Assert.Null(element.Element("HasExpirationDate"));
			Assert.Null(element.Element("HasMaxUsers"));
			Assert.Equal("c", (string)element.Element("Comment"));
			Assert.NotNull(element.Element("Retires"));
		}

		[Fact]
		public void DescriptorCatalogueIsEmbedded()
		{
			// read the way 065's LicenseExporter reads it
			using Stream stream = typeof(LicenseWriter).Assembly.GetManifestResourceStream("braraVio.Licensing.Xml.Data.LicenseDescriptors.xml");
			Assert.NotNull(stream);
			// The catalogue nests Descriptors inside a Licensing element below the document root.
			Assert.NotNull(XDocument.Load(stream).Root.Element("Licensing").Element("Descriptors"));
		}
	}
}
