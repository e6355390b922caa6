/*
 * Writes bytes to a new file in the system temp directory, named with a lowercase GUID plus the
 * extension. Any write exception yields false and a null file.
 */
using System;
using System.IO;
using Environment = System.Environment;

namespace braraVio.Preview
{
	static class Temp
	{
		public static bool TryStoreFile(string extension, byte[] bytes, out FileInfo file)
		{
			var dir = Path.GetTempPath();
			var name = Guid.NewGuid().ToString().ToLower();
			string path = Path.Combine(dir, name + "." + extension);
			try
			{
				File.WriteAllBytes(path, bytes);
				file = new FileInfo (path);
				return true;
			}
			catch (Exception)
			{
				file = null;
				return false;
			}
		} 
	}
}
