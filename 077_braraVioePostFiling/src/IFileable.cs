/*
 * Combines query and synchronization contracts with a data type string, an image and a text.
 */
using System.Drawing;
using System.Linq;
using System.Windows.Media;

namespace braraVio.ePost.Filing
{
	public interface IFileable : IQueryable, ISynchronizable
	{
		string DataType { get; }
		ImageSource Image { get; }
		string Text { get; }
	}
}
