using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.Serialization;

namespace braraVio.CRM.ConfidenceCenter.ConfidenceCenterSoapService
{
    [GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
    [Serializable]
    [DebuggerStepThrough]
    [DataContract(Name = "File", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class File : IExtensibleDataObject, INotifyPropertyChanged
    {
        [NonSerialized]
        private ExtensionDataObject extensionDataField;

        private int SignMethodField;

        private int SignDocumentTypeField;

        private int DeliverByField;

        [OptionalField]
        private string FilenameField;

        [OptionalField]
        private byte[] BytesField;

        [OptionalField]
        private byte[] CompressedBytesField;

        private int ConvertToField;

        private bool ColorField;

        private bool DuplexField;

        private int EnvelopingField;

        [OptionalField]
        private Signature SignatureField;

        [OptionalField]
        private NotePaper NotePaperField;

        private bool BorderlessField;

        private bool HeavyPaperField;

        private int PaymentFormField;

        [OptionalField]
        private ArrayOfJobAttachment AttachmentsField;

        [Browsable(false)]
        public ExtensionDataObject ExtensionData
        {
            get => extensionDataField;
            set => extensionDataField = value;
        }

        [DataMember(IsRequired = true)]
        internal int SignMethod
        {
            get => SignMethodField;
            set
            {
                if (!SignMethodField.Equals(value))
                {
                    SignMethodField = value;
                    RaisePropertyChanged("SignMethod");
                }
            }
        }

        [DataMember(IsRequired = true, Order = 1)]
        internal int SignDocumentType
        {
            get => SignDocumentTypeField;
            set
            {
                if (!SignDocumentTypeField.Equals(value))
                {
                    SignDocumentTypeField = value;
                    RaisePropertyChanged("SignDocumentType");
                }
            }
        }

        [DataMember(IsRequired = true, Order = 2)]
        internal int DeliverBy
        {
            get => DeliverByField;
            set
            {
                if (!DeliverByField.Equals(value))
                {
                    DeliverByField = value;
                    RaisePropertyChanged("DeliverBy");
                }
            }
        }

        [DataMember(EmitDefaultValue = false, Order = 3)]
        internal string Filename
        {
            get => FilenameField;
            set
            {
                if ((object)FilenameField != value)
                {
                    FilenameField = value;
                    RaisePropertyChanged("Filename");
                }
            }
        }

        [DataMember(EmitDefaultValue = false, Order = 4)]
        internal byte[] Bytes
        {
            get => BytesField;
            set
            {
                if (BytesField != value)
                {
                    BytesField = value;
                    RaisePropertyChanged("Bytes");
                }
            }
        }

        [DataMember(EmitDefaultValue = false, Order = 5)]
        internal byte[] CompressedBytes
        {
            get => CompressedBytesField;
            set
            {
                if (CompressedBytesField != value)
                {
                    CompressedBytesField = value;
                    RaisePropertyChanged("CompressedBytes");
                }
            }
        }

        [DataMember(IsRequired = true, Order = 6)]
        internal int ConvertTo
        {
            get => ConvertToField;
            set
            {
                if (!ConvertToField.Equals(value))
                {
                    ConvertToField = value;
                    RaisePropertyChanged("ConvertTo");
                }
            }
        }

        [DataMember(IsRequired = true, Order = 7)]
        internal bool Color
        {
            get => ColorField;
            set
            {
                if (!ColorField.Equals(value))
                {
                    ColorField = value;
                    RaisePropertyChanged("Color");
                }
            }
        }

        [DataMember(IsRequired = true, Order = 8)]
        internal bool Duplex
        {
            get => DuplexField;
            set
            {
                if (!DuplexField.Equals(value))
                {
                    DuplexField = value;
                    RaisePropertyChanged("Duplex");
                }
            }
        }

        [DataMember(IsRequired = true, Order = 9)]
        internal int Enveloping
        {
            get => EnvelopingField;
            set
            {
                if (!EnvelopingField.Equals(value))
                {
                    EnvelopingField = value;
                    RaisePropertyChanged("Enveloping");
                }
            }
        }

        [DataMember(EmitDefaultValue = false, Order = 10)]
        internal Signature Signature
        {
            get => SignatureField;
            set
            {
                if ((object)SignatureField != value)
                {
                    SignatureField = value;
                    RaisePropertyChanged("Signature");
                }
            }
        }

        [DataMember(EmitDefaultValue = false, Order = 11)]
        internal NotePaper NotePaper
        {
            get => NotePaperField;
            set
            {
                if ((object)NotePaperField != value)
                {
                    NotePaperField = value;
                    RaisePropertyChanged("NotePaper");
                }
            }
        }

        [DataMember(IsRequired = true, Order = 12)]
        internal bool Borderless
        {
            get => BorderlessField;
            set
            {
                if (!BorderlessField.Equals(value))
                {
                    BorderlessField = value;
                    RaisePropertyChanged("Borderless");
                }
            }
        }

        [DataMember(IsRequired = true, Order = 13)]
        internal bool HeavyPaper
        {
            get => HeavyPaperField;
            set
            {
                if (!HeavyPaperField.Equals(value))
                {
                    HeavyPaperField = value;
                    RaisePropertyChanged("HeavyPaper");
                }
            }
        }

        [DataMember(IsRequired = true, Order = 14)]
        internal int PaymentForm
        {
            get => PaymentFormField;
            set
            {
                if (!PaymentFormField.Equals(value))
                {
                    PaymentFormField = value;
                    RaisePropertyChanged("PaymentForm");
                }
            }
        }

        [DataMember(EmitDefaultValue = false, Order = 15)]
        internal ArrayOfJobAttachment Attachments
        {
            get => AttachmentsField;
            set
            {
                if ((object)AttachmentsField != value)
                {
                    AttachmentsField = value;
                    RaisePropertyChanged("Attachments");
                }
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected void RaisePropertyChanged(string propertyName)
        {
            var propertyChanged = PropertyChanged;
            if (propertyChanged != null)
            {
                propertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
