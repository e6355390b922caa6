using System;
using System.IO;
using braraVio.Outlook.Properties;

namespace braraVio.Outlook
{
	/// <summary>
	/// Message and InnerException hide the base members; the same message and inner exception
	/// are passed to the base, so code holding this as Exception sees them too.
	/// </summary>
	public class CorruptTemplateException : Exception
	{
		private readonly FileInfo _template;
		private readonly Exception _innerEx;


		public CorruptTemplateException(string templatePath, Exception innerException)
			: base(Resources.CorruptTemplateExceptionMessage + " (" + new FileInfo(templatePath).Name + ")", innerException)
		{
			_template = new FileInfo(templatePath);
			_innerEx = innerException;
		}

		public FileInfo TemplateInfo
		{
			get { return _template; }
		}

		public new Exception InnerException
		{
			get { return _innerEx; }
		}

		public new string Message
		{
			get
			{
				// Only the file name, not the full path, is added to the message.
				return Resources.CorruptTemplateExceptionMessage + " (" + _template.Name + ")";
			}
		}
	}
}
