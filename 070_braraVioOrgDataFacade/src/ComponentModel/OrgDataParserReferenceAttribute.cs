/*
 * Property attribute that pairs a parser type with the names of a parser function and a key
 * property.
 */
using System;

namespace braraVio.OrgDataFacade.ComponentModel
{
	[AttributeUsage(AttributeTargets.Property)]
	public class OrgDataParserReferenceAttribute : Attribute
	{
		public string KeyProperty { get; set; } = null;
		public string ParserFunction { get; set; } = null;
		/// <summary>
		/// Only the constructor sets ParserType, while named arguments may also change the other
		/// two.
		/// </summary>
		public Type ParserType { get; private set; } = null;

		public OrgDataParserReferenceAttribute(Type parserType, string parserFunction, string keyProperty)
		{
			KeyProperty = keyProperty;
			ParserFunction = parserFunction;
			ParserType = parserType;
		}
	}
}
