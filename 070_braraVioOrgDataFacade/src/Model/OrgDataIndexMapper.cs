/*
 * Entity Framework entity for rows of IndexMap. By convention the int Id is its database-generated
 * key.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace braraVio.OrgDataFacade.Model
{
	[Table("IndexMap")]
	public class OrgDataIndexMapper
	{
		public string AddExpressionLeft { get; set; }

		public string AddExpressionRight { get; set; }

		public int Id { get; set; }

		public string FieldName { get; set; }

		public string IndexName { get; set; }

		public string TableName { get; set; }
	}
}
