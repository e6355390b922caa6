/*
 * MEF-exported holder that exposes one settable ICommand.
 */
using System.ComponentModel.Composition;
using System.Windows.Input;

namespace braraVio.ePost.Filing
{
	[Export]
	public sealed class SearchMemory
	{
		public ICommand LastSearchCommand { get; set; }
	}
}
