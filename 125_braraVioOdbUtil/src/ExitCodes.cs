namespace braraVio.OdbUtil
{
	// The program's exit codes, as declared beside the interop copies in
	// braraVio/Interop/DbServer/OdbUtil.Interop.cs, which stays out of the build.
	public enum ExitCodes
	{
	   Normal,
	   BadArguments,
	   FileNotFound,
	   InternalError
	}
}
