/*
 * Holds the option values that Program binds from the command line and then reads to check the
 * files and run the update.
 */
namespace braraVio.OdbUtil
{
	public class ApplicationArguments
	{
	   public string DefinitionsPath { get; set; }
	   public string OdbPath { get; set; }
		public string Password { get; set; }
		public string Username { get; set; }
	}
}
