/*
 * Holds two string constants whose values equal their own field names.
 */
using System.Windows;

namespace braraVio.ePost.Filing
{
	internal static class FieldNames
	{
		public const string DisplayName = "DisplayName";
		public const string ItemExpression = "ItemExpression";
	}
}
