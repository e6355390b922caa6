/*
 * Console entry point. It configures log4net and parses the definitions path, the database path
 * and optional credentials from the command line. It checks that both files exist, then reads the
 * definitions and applies them through OrgDbManager. Each stage that can fail exits with its own
 * ExitCodes value: bad arguments, missing files, or an exception while reading or executing.
 */
using System;
using System.IO;
using log4net.Config;
using braraVio.Common.CommandLineParser;
using braraVio.Common.Diagnostics;
using braraVio.OdbUtil.Model;
using braraVio.OdbUtil.Properties;

namespace braraVio.OdbUtil
{
	internal class Program
	{
		private static void Main(string[] args)
		{
			XmlConfigurator.Configure();

			var commandLineParser = new FluentCommandLineParser<ApplicationArguments>();

		   commandLineParser.Setup(d => d.DefinitionsPath)
			  .As('d', "definitions")
			  .Required();
		   commandLineParser.Setup(o => o.OdbPath)
			  .As('o', "odbpath")
			  .Required();
		   // Username falls back to ADMIN. Password has no default, so it stays null when it is
		   // omitted.
		   commandLineParser.Setup(u => u.Username)
			  .As('u', "username")
			  .SetDefault("ADMIN");
			commandLineParser.Setup(p => p.Password)
				.As('p', "password");

			var parserResult = commandLineParser.Parse(args);
			if (parserResult.HasErrors)
			{
				Console.Write(parserResult.ErrorText);
			   // Environment.Exit ends the process here, so the code below never runs with
			   // unparsed arguments.
			   Environment.Exit((int) ExitCodes.BadArguments);
			}

		   // Both paths are checked before exiting, so a single run reports every missing file on
		   // its own line.
		   var errors = string.Empty;

		   if (!File.Exists(commandLineParser.Object.DefinitionsPath))
		   {
			   errors = errors + string.Format(Resources.FileNotFoundFormat, commandLineParser.Object.DefinitionsPath) +
			            Environment.NewLine;
		   }

		   if (!File.Exists(commandLineParser.Object.OdbPath))
			{
				errors = errors + string.Format(Resources.FileNotFoundFormat, commandLineParser.Object.OdbPath) +
				         Environment.NewLine;
			}

			if (!string.IsNullOrEmpty(errors))
			{
				Console.Write(errors);
				Environment.Exit((int) ExitCodes.FileNotFound);
			}

		   try
		   {
			   var propertiesReader = new PropertiesReader();
			   propertiesReader.ParseFromFile(commandLineParser.Object.DefinitionsPath);
			   var manager = new OrgDbManager()
			                 {
				                 Filename = commandLineParser.Object.OdbPath,
				                 Password = commandLineParser.Object.Password,
				                 Username = commandLineParser.Object.Username
			                 };
			   manager.Execute(propertiesReader);

			   // Reached whenever no exception escapes, including runs where Execute logged and
			   // rolled back a failure.
			   Console.WriteLine(Environment.NewLine + Resources.String_Done);
		   }
		   catch (Exception e)
		   {
			  LoggerExtensions.Logger(typeof(Program)).Error(e, "Failed executing the changes!");
			  Environment.Exit((int)ExitCodes.InternalError);
		   }
		}
	}
}
