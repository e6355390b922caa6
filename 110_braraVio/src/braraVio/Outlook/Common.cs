using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Xml.Serialization;
using log4net;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Properties;

namespace braraVio.Outlook
{
	public class Common
    {
		private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		internal static void Serialize(Template template, string path)
		{
			FileStream fileStream = null;
			try
			{
				var xmlSerializer = new XmlSerializer(typeof(Template));
				// Truncate rewrites an existing file in place and CreateNew makes a new one, so a
				// shorter template never leaves old XML bytes at the end of the file.
				fileStream = File.Exists(path) ? new FileStream(path, FileMode.Truncate) : new FileStream(path, FileMode.CreateNew);
				xmlSerializer.Serialize(fileStream, template);
			}
			finally
			{
				if (fileStream != null)
					fileStream.Close();
			}
		}

		internal static Template Deserialize(string path)
		{
			if (!File.Exists(path))
			{
				throw new FileNotFoundException("Folgende Datei ist nicht vorhanden: " + path);
			}

			FileStream fileStream = null;
			try
			{
				// The whole file is read into a string before parsing, so the file handle is
				// already released when the XML is deserialized.
				string data = File.ReadAllText(path);
				var xmlSerializer = new XmlSerializer(typeof(Template));
				Template template = null;

				using (StringReader reader = new StringReader(data))
					template = (Template)xmlSerializer.Deserialize(reader);

				return template;
			}
			catch (Exception ex)
			{
				// Any read or XML failure, including a wrong root element, is rethrown as
				// CorruptTemplateException carrying the path; only a missing file escapes as
				// FileNotFoundException.
				throw new CorruptTemplateException(path, ex);
			}
			finally
			{
				if (fileStream != null)
					fileStream.Close();
			}
		}

		/// <summary>
		/// Unlike Deserialize, a missing template is logged as fatal here before the
		/// FileNotFoundException is thrown.
		/// </summary>
		internal static Template GetTemplate(string templatePath)
		{
			if (Log.IsDebugEnabled) Log.Debug("Entering...");

			Template template;					// Datenvorlage
			if (!File.Exists(templatePath))
			{
				string message = $"Template: \"{templatePath}\" wasn`t found - aborting request";
				Log.Fatal(message);
				throw new FileNotFoundException(message);
			}
			
			//lade die Vorlage aus der Datei in ein Template-Objekt 
			template = Deserialize(path: templatePath);
			
			if (Log.IsInfoEnabled) Log.InfoFormat("Template generated for \"{0}\"", templatePath);
			if (Log.IsDebugEnabled) Log.Debug("Leaving...");
			
			return template;
		}

		/// <summary>
		/// Create a new Directory in Temp. Only for internal use.
		/// </summary>
		/// <returns>temporary directory</returns>
		private static string GetTempDirectory()
		{
			if (Log.IsDebugEnabled) Log.Debug("Entering...");

			try
			{
				string tempDir = Path.GetTempPath();						// get temp path
				// GetRandomFileName returns a random name without creating anything, so the
				// directory is made explicitly on the next step.
				string randomFileName = Path.GetRandomFileName();			// random filename
				var fullTemp = Path.Combine(tempDir, randomFileName);		// combine both to one filename

				Directory.CreateDirectory(fullTemp);						// create the directory
				if (Log.IsInfoEnabled) Log.InfoFormat("Temp-Dir created: \"{0}\"", fullTemp);
				
				return fullTemp;
			}
			catch (Exception e)
			{
				if (Log.IsFatalEnabled) Log.FatalFormat("Exception while creating temp dir - aborting request: {0}", e);
				throw;
			}
			finally
			{
				if (Log.IsDebugEnabled) Log.Debug("Leaving...");
			}
		}

		/// <summary>
		/// Deleting is best effort: a null or empty path is skipped and any failure is only logged
		/// as a warning, never rethrown.
		/// </summary>
		internal static void DeleteTempDir(string tempDir)
		{
			if (Log.IsDebugEnabled) Log.Debug("Entering...");

			try
			{
				if (!string.IsNullOrEmpty(tempDir)) Directory.Delete(tempDir, recursive: true);
			}
			catch (Exception e)
			{
				if (Log.IsWarnEnabled) Log.WarnFormat("Exception while deleting temp dir \"{0}\": {1}", tempDir, e);
			}
			finally
			{
				if (Log.IsDebugEnabled) Log.Debug("Leaving...");
			}
		}

		/// <summary>
		/// Create a Random Filename. Only for internal use.
		/// </summary>
		/// <returns>A randomdome File-Name.</returns>
		private static string GetRandomFileName()
		{
			if (Log.IsDebugEnabled) Log.Debug("Entering...");

			// The random name carries its own random extension, which ChangeExtension replaces
			// with the mail extension, e.g. "ab12cd34.xyz" becomes "ab12cd34" plus that extension.
			var rndFileName = Path.GetRandomFileName();
			// Changing Extension
			rndFileName = Path.ChangeExtension(rndFileName, Resources.OutlookMailExtensionWithDot);
			
			if (Log.IsInfoEnabled) Log.InfoFormat("Random filename for mailtype {0} created: \"{0}\"", rndFileName);
			if (Log.IsDebugEnabled) Log.Debug("Leaving...");
			return rndFileName;

		}

		/// <summary>
		/// Create a complete Path with a random File-Name inside the Temp-Directory.
		/// </summary>
		/// <returns>A random Path inside the Temp-Directory.</returns>
		internal static string GetTempFile()
		{
			if (Log.IsDebugEnabled) Log.Debug("Entering...");
			
			var tempDir = GetTempDirectory();
			var rndFile = GetRandomFileName();

			string templatePath = Path.Combine(tempDir, rndFile);
			if (Log.IsInfoEnabled) Log.InfoFormat("Complete filePath: \"{0}\"", templatePath);
			
			if (Log.IsDebugEnabled) Log.Debug("Leaving...");
			
			return templatePath;
		}

		/// <summary>
		/// Evaluating Expression in Subject
		/// </summary>
		/// <param name="subjects">Template-Subject</param>
		/// <param name="odb">Database to resolve referenced records</param>
		/// <returns>parsed Subject</returns>
		public static string ParseSubject(List<string> subjects, Database odb)
		{
			// Parts are joined with no separator; empty parts and parts that evaluate to null or
			// empty add nothing.
			using (StringWriter writer = new StringWriter())
			{
				foreach (var subject in subjects)
				{
					if (string.IsNullOrEmpty(subject)) 
						continue;
					
					var expression = subject;

					//evaluate the subject of the mail
					if (expression.StartsWith("%%") && expression.EndsWith("%%"))
						expression = expression.Replace(oldValue: "%%", newValue: string.Empty);

					// A negative CheckExpression result is taken as a valid expression; otherwise
					// the text is written literally.
					if (odb.Parser.CheckExpression(expression, out _) < 0)
					{
						var parserEvalResult = odb.Parser.CreateRequest(expression, OrgDbCreateRequestEnum.orgDbNone).Evaluate(Mode: OrgDbFieldEvalModesEnum.orgDbFetchValue);
						var eval = (string)parserEvalResult;

						if (string.IsNullOrEmpty(eval))
						{
							continue;
						}

						// Line breaks in evaluated values become spaces so the subject stays on
						// one line.
						var wo = eval.Replace(oldValue: Environment.NewLine, newValue: " ");
						writer.Write(wo);
					}
					else
						writer.Write(expression);
				}
				return writer.ToString();
			}
		}

		/// <summary>
		/// Evaluating Expression in Body
		/// </summary>
		/// <param name="body">Template-Body</param>
		/// <param name="odb">Database to resolve referenced records</param>
		/// <returns>parsed Body</returns>
		public static string ParseBody(List<string> body, Database odb)
		{
			// Lines are concatenated without line breaks, so any break must be inside the template
			// lines themselves.
			if (body.Count == 0)
			{
				return string.Empty;
			}

			using (StringWriter writer = new StringWriter())
			{
				foreach (var line in body)
				{
					var expression = line;
					var regex = new Regex("%%.*?%%");
					var matches = regex.Matches(line);
					// Each non-greedy match covers one "%%...%%" pair, e.g. "Hi %%A%% and %%B%%"
					// yields "%%A%%" and "%%B%%"; invalid or null-valued expressions stay in the
					// text with their markers.
					foreach (Match match in matches)
					{
						var exp = match.Value.Replace(oldValue: "%%", newValue: string.Empty);
						if (odb.Parser.CheckExpression(exp, out _) < 0)
						{
							var result = odb.Parser.CreateRequest(exp, OrgDbCreateRequestEnum.orgDbNone)
									.Evaluate(Mode: OrgDbFieldEvalModesEnum.orgDbFetchValue); 

							if (result == null) 
								continue;
							// Replace changes every occurrence of the same placeholder on this
							// line at once.
							expression = expression.Replace(oldValue: match.Value, newValue: (string)result);
						}
					}

					writer.Write(expression);
				}

				return writer.ToString();
			}
		}

		/// <summary>
		/// Check a List of recipients if the is a Database-field and evaluate it.
		/// </summary>
		/// <param name="recipients">List of CC or BCC in Template</param>
		/// <param name="odb">Database to resolve referenced records</param>
		/// <returns>List of Mail-Adresses</returns>
		public static string ParseMailCCandBCC(List<string> recipients, Database odb)
		{
			using (StringWriter writer = new StringWriter())
			{	
				foreach (var str in ParseMailAdresses(recipients, odb))
				{
					// Each address ends with exactly one ";" so the result can be used directly as
					// a recipient list, e.g. "a@x" becomes "a@x;".
					writer.Write(str + (str.EndsWith(";") ? "" : ";"));	
				}

				return writer.ToString();
			}
		}

		/// <summary>
		/// Check a List of recipients if the is a Database-field and evaluate it.
		/// </summary>
		/// <param name="recipients">List of CC or BCC in Template</param>
		/// <param name="odb">Database to resolve referenced records</param>
		/// <returns>List of Mail-Adresses</returns>
		public static List<string> ParseMailAdresses(List<string> recipients, Database odb)
		{
			List<string> eval = new List<string>();
			if (recipients.Count == 0)
			{
				return eval;
			}

			foreach (var line in recipients)
			{
				if (string.IsNullOrEmpty(line))
					continue;

				var expression = line;

				//strip the expression markers
				if (expression.StartsWith("%%") && expression.EndsWith("%%"))
					expression = expression.Replace(oldValue: "%%", newValue: string.Empty);

				// Evaluated values that are blank are dropped, while lines that are not valid
				// expressions are kept as literal addresses.
				if (odb.Parser.CheckExpression(expression, out _) < 0)
				{
					var result = odb.Parser.CreateRequest(expression, OrgDbCreateRequestEnum.orgDbNone)
						.Evaluate(Mode: OrgDbFieldEvalModesEnum.orgDbFetchValue);
					var res = (string)result;

					if (!string.IsNullOrWhiteSpace(res))
					{
						eval.Add(res);
					}
				}
				else
				{
					eval.Add(expression);
				}
			}
			return eval;
		}

		/// <summary>
		/// Evaluate Signature
		/// </summary>
		/// <param name="signature">Signature-List in Template</param>
		/// <param name="odb">Database to resolve referenced records</param>
		/// <returns>evaluated Signatur</returns>
		public static string ParseSignature(List<string> signature, Database odb)
		{
			// Lines are joined without separators.
			if (signature.Count == 0)
			{
				return string.Empty;
			}

			string eval = string.Empty;
			foreach (var line in signature)
			{
				var expression = line;

				//strip the expression markers
				if (expression.StartsWith("%%") && expression.EndsWith("%%"))
					expression = expression.Replace(oldValue: "%%", newValue: string.Empty);
				if (odb.Parser.CheckExpression(expression, out _) < 0)
				{
					var result = odb.Parser.CreateRequest(expression, OrgDbCreateRequestEnum.orgDbNone)
						.Evaluate(Mode: OrgDbFieldEvalModesEnum.orgDbFetchValue);
					// A null result adds nothing to the signature.
					eval += (string)result;
				}
				else
				{
					// The unstripped line is appended here, so literal text keeps any "%%"
					// markers.
					eval += line;
				}
			}

			return eval;
		}
	}
}
