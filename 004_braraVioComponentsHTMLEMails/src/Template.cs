/*
 * Holds the parts of a mail template as lists of strings ready for XML serialization: sender,
 * subject, recipients, copies, body, signature and attachment paths, plus the body type and a
 * serial-mail flag. The constructor fills all eight lists, so a new template has no null lists.
 * Path, Filename and DisplayName are marked XmlIgnore, so XmlSerializer neither writes nor reads
 * them.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace braraVio.Components.HTMLEMails
{
    [Serializable]
    public class Template
    {

        #region private fields

        private List<string> _sender;
        private List<string> _subject;
        private List<string> _ccs;
        private List<string> _bccs;
        private List<string> _recipients;
        /// <summary>
        /// Signature is the one list typed as nullable, so its setter may be given null.
        /// </summary>
        private List<string>? _signature;
        private List<string> _body;
        private List<string> _attachments;
        /// <summary>
        /// Not set in the constructor, so it starts at BodyType's default value.
        /// </summary>
        private BodyType _bodyType;
        private bool _isUsedForSerialMail;

        #endregion private fields

        #region constructors

        public Template()
        {
            _sender = new List<string>();
            _subject = new List<string>();
            _ccs = new List<string>();
            _bccs = new List<string>();
            _recipients = new List<string>();
            _signature = new List<string>();
            _body = new List<string>();
            _attachments = new List<string>();
            _isUsedForSerialMail = false;
        }
        #endregion constructors

        #region public properties
        public List<string> Sender
        {
            get { return _sender; }
            // Each setter replaces the whole list object, so a caller still holding the previous
            // list keeps a separate object.
            set { _sender = value; }
        }

        public List<string> Subject
        {
            get { return _subject; }
            set { _subject = value; }
        }

        public List<string> Recipients
        {
            get { return _recipients; }
            set { _recipients = value; }
        }

        public List<string> CCs
        {
            get { return _ccs; }
            set { _ccs = value; }
        }

        public List<string> BCCs
        {
            get { return _bccs; }
            set { _bccs = value; }
        }

        public List<string> Body
        {
            get { return _body; }
            set { _body = value; }
        }

        public List<string>? Signature
        {
            get { return _signature; }
            set { _signature = value; }
        }

        public List<string> Attachments
        {
            get { return _attachments; }
            set { _attachments = value; }
        }

        public BodyType Type
        {
            get { return _bodyType; }
            set { _bodyType = value; }
        }

        public bool IsUsedForSerialMail
        {
            get { return _isUsedForSerialMail; }
            set { _isUsedForSerialMail = value; }
        }

        [XmlIgnore()]
        public string Path { get; set; }

        [XmlIgnore()]
        public string Filename { get; set; }

        [XmlIgnore()]
        public string DisplayName { get; set; }
        #endregion public properties
    }
}
