/*
 * Plain data record for one attribute value of a table, carrying its display name, group,
 * validity, count and an obsolete flag, with no behaviour of its own.
 */
namespace braraVio.CRM.AttributeFilterWizard.Model
{
    public class AttributeModel
    {
        public string TableName { get; set; }
        public string TableDisplayName { get; set; }
        public string Group { get; set; }
        public string Attribute { get; set; }
        public string Value { get; set; }
        public bool IsValid { get; set; }
        public int Count { get; set; }

        public bool IsObsolete { get; set; }

        public string AttributeTableName { get; set; }

    }
}
