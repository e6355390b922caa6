using System;
using System.IO;

namespace braraVio.Components.HTMLEMails
{
      /// <summary>
      /// Carries the template file so the message can name it; the message text comes from the
      /// resources.
      /// </summary>
      public class CorruptTemplateException : Exception
      {
            public CorruptTemplateException(string templatePath, Exception innerException)
                  : base(Properties.Resources.CorruptTemplateExceptionMessage + " (" + new FileInfo(templatePath).Name + ")", innerException)
            {
                  TemplateInfo = new FileInfo(templatePath);
                  InnerException = innerException;
            }

            public FileInfo TemplateInfo { get; }

            /// <summary>
            /// Hides the base property; the base InnerException holds the same exception.
            /// </summary>
            public new Exception InnerException { get; }

            /// <summary>
            /// Hides the base Message; the base carries the same text.
            /// </summary>
            public new string Message =>
                 Properties.Resources.CorruptTemplateExceptionMessage + " (" + TemplateInfo.Name + ")";
      }
}
