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
            {
                  TemplateInfo = new FileInfo(templatePath);
                  InnerException = innerException;
            }

            public FileInfo TemplateInfo { get; }

            /// <summary>
            /// Hides the base property, so a caller typed as Exception sees the base InnerException
            /// instead of this one.
            /// </summary>
            public new Exception InnerException { get; }

            /// <summary>
            /// Hides the base Message, so it only shows through a reference of this type.
            /// </summary>
            public new string Message =>
                 Properties.Resources.CorruptTemplateExceptionMessage + " (" + TemplateInfo.Name + ")";
      }
}
