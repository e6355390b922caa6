using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;
using System;

namespace braraVio.Outlook.Synchronisation.Common.Exceptions
{
    /// <summary>
    /// InnerException and Message hide the base members and do not override them. Code holding this
    /// as Exception sees the same message and inner exception, which are passed to the base.
    /// </summary>
    public class CorruptTemplateException : Exception
    {
        //------------------------------------------------------------
        //  constructors
        //------------------------------------------------------------
        public CorruptTemplateException(string templatePath, Exception innerException)
            : base(ResourcesDecoder.CorruptTemplateExceptionMessage + " (" + new System.IO.FileInfo(templatePath).Name + ")", innerException)
        {
            // FileInfo throws for an empty or invalid path, so building this exception can itself
            // fail.
            _template = new System.IO.FileInfo(templatePath);
            _innerEx = innerException;
        }

        //------------------------------------------------------------
        //  properties
        //------------------------------------------------------------
        public System.IO.FileInfo TemplateInfo
        {
            get
            {
                return _template;
            }
        }

        public Exception InnerException
        {
            get
            {
                return _innerEx;
            }
        }

        public string Message
        {
            get
            {

                return ResourcesDecoder.CorruptTemplateExceptionMessage + " (" + _template.Name + ")";
            }
        }

        //------------------------------------------------------------
        //  members
        //------------------------------------------------------------
        private readonly System.IO.FileInfo _template;
        private readonly Exception _innerEx;
    }
}
