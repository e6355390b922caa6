namespace braraVio.Search.Application.Model
{
	/// <summary>
	/// The column of a search result, as the header control names it.
	/// </summary>
	public interface IColumnModel
	{
	}
}
