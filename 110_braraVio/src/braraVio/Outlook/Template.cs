/*
 * Holds one mail template as lists of strings for sender, subject, recipients, CC, BCC, body,
 * signature and attachments, plus a body type. MailBuilder hands these lists to parsing helpers
 * and reads Attachments entry by entry. The class is XML-serializable, and the template path is
 * excluded from serialization, so it has to be set after loading. MailBuilder resolves relative
 * image and attachment paths under that path's "Bilder und Anhänge" folder.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using Microsoft.Office.Interop.Outlook;

namespace braraVio.Outlook
{
    [Serializable]
    public class Template
    {
        private List<String> _sender;
        private List<String> _subject;
        private List<String> _recipients;
        private List<String> _ccs;
        private List<String> _bccs;
        private List<String> _body;
        private List<String> _signature;
        private List<String> _attachments;
        private BodyType _bodyType;
        /// <summary>
        /// Marked XmlIgnore, so it is not serialized; it stays null until it is assigned after
        /// loading.
        /// </summary>
        [XmlIgnore]
        public string _templatePath
        {
            get;
            set;
        }
        public List<String> Sender
        {
            get { return _sender; }
            set { _sender = value; }
        }
        public List<String> Subject
        {
            get { return _subject; }
            set { _subject = value; }
        }
        public List<String> Recipients
        {
            get { return _recipients; }
            set { _recipients = value; }
        }
        public List<String> CCs
        {
            get { return _ccs; }
            set { _ccs = value; }
        }
        public List<String> BCCs
        {
            get { return _bccs; }
            set { _bccs = value; }
        }
        public List<String> Body
        {
            get { return _body; }
            set { _body = value; }
        }
        public List<String> Signature
        {
            get { return _signature; }
            set { _signature = value; }
        }
        public List<String> Attachments
        {
            get { return _attachments; }
            set { _attachments = value; }
        }
        public BodyType Type
        {
            get { return _bodyType; }
            set { _bodyType = value; }
        }

        /// <summary>
        /// Every list starts empty rather than null, so a template with no entries for a field
        /// still iterates safely, although the setters can still assign null.
        /// </summary>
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
        }
    }
}
