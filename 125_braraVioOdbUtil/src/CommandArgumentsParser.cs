/*
 * Declares a class whose only member is a parameterless constructor that does nothing.
 */
using braraVio.Common.CommandLineParser;

namespace braraVio.OdbUtil
{
    public class CommandArgumentsParser
    {
		#region Constructors
		public CommandArgumentsParser()
		{
		}
		#endregion

		#region Methods
		#endregion
	}
}
