/*
 * Serializable email template whose sender, subject, recipient, copy, body, signature and
 * attachment parts are each a list of strings, with Type choosing the body format. All lists start
 * empty, and each property simply reads or replaces its backing field. TemplatePath is left out of
 * XML serialization, so it is neither written nor read with the other parts and must be set by the
 * code that loads the template.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using braraVio.Outlook.Synchronisation.API.Enums.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Outlook;

namespace braraVio.Outlook.Synchronisation.Models.DTO.Outlook
{
    /// <inheritdoc cref="IEmailTemplate" />
    [Serializable]
    public class Template : IEmailTemplate
    {
        private List<string> _sender;
        private List<string> _subject;
        private List<string> _recipients;
        private List<string> _ccs;
        private List<string> _bccs;
        private List<string> _body;
        private List<string> _signature;
        private List<string> _attachments;
        /// <summary>
        /// The constructor does not set this, so a new template holds default(BodyType) until Type
        /// is assigned.
        /// </summary>
        private BodyType _bodyType;

        /// <summary>
        ///     Initializes a new instance of the <see cref="Template" /> class.
        /// </summary>
        public Template()
        {
            // Creating every list up front means the getters of a new template return empty lists
            // rather than null, so callers can add to them directly.
            _sender = new List<string>();
            _subject = new List<string>();
            _ccs = new List<string>();
            _bccs = new List<string>();
            _recipients = new List<string>();
            _signature = new List<string>();
            _body = new List<string>();
            _attachments = new List<string>();
        }

        /// <inheritdoc />
        public List<string> Sender
        {
            get => _sender;
            // The setters store the given reference as is, so assigning null or a shared list
            // replaces the empty list from the constructor.
            set => _sender = value;
        }

        /// <inheritdoc />
        public List<string> Subject
        {
            get => _subject;
            set => _subject = value;
        }

        /// <inheritdoc />
        public List<string> Recipients
        {
            get => _recipients;
            set => _recipients = value;
        }

        /// <inheritdoc />
        public List<string> CCs
        {
            get => _ccs;
            set => _ccs = value;
        }

        /// <inheritdoc />
        public List<string> BCCs
        {
            get => _bccs;
            set => _bccs = value;
        }

        /// <inheritdoc />
        public List<string> Body
        {
            get => _body;
            set => _body = value;
        }

        /// <inheritdoc />
        public List<string> Signature
        {
            get => _signature;
            set => _signature = value;
        }

        /// <inheritdoc />
        public List<string> Attachments
        {
            get => _attachments;
            set => _attachments = value;
        }

        /// <inheritdoc />
        public BodyType Type
        {
            get => _bodyType;
            set => _bodyType = value;
        }

        /// <inheritdoc />
        [XmlIgnore]
        public string TemplatePath { get; set; }
    }
}
