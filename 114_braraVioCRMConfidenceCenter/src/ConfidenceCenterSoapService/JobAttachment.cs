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
    [DataContract(Name = "JobAttachment", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class JobAttachment : IExtensibleDataObject, INotifyPropertyChanged
    {
        [NonSerialized]
        private ExtensionDataObject extensionDataField;

        [OptionalField]
        private string TitleField;

        [OptionalField]
        private byte[] AttachmentField;

        [OptionalField]
        private byte[] CompressedAttachmentField;

        private int MethodField;

        [OptionalField]
        private string ServerSideAttachmentField;

        private int CountField;

        [Browsable(false)]
        public ExtensionDataObject ExtensionData
        {
            get => extensionDataField;
            set => extensionDataField = value;
        }

        [DataMember(EmitDefaultValue = false)]
        internal string Title
        {
            get => TitleField;
            set
            {
                if ((object)TitleField != value)
                {
                    TitleField = value;
                    RaisePropertyChanged("Title");
                }
            }
        }

        [DataMember(EmitDefaultValue = false, Order = 1)]
        internal byte[] Attachment
        {
            get => AttachmentField;
            set
            {
                if (AttachmentField != value)
                {
                    AttachmentField = value;
                    RaisePropertyChanged("Attachment");
                }
            }
        }

        [DataMember(EmitDefaultValue = false, Order = 2)]
        internal byte[] CompressedAttachment
        {
            get => CompressedAttachmentField;
            set
            {
                if (CompressedAttachmentField != value)
                {
                    CompressedAttachmentField = value;
                    RaisePropertyChanged("CompressedAttachment");
                }
            }
        }

        [DataMember(IsRequired = true, Order = 3)]
        internal int Method
        {
            get => MethodField;
            set
            {
                if (!MethodField.Equals(value))
                {
                    MethodField = value;
                    RaisePropertyChanged("Method");
                }
            }
        }

        [DataMember(EmitDefaultValue = false, Order = 4)]
        internal string ServerSideAttachment
        {
            get => ServerSideAttachmentField;
            set
            {
                if ((object)ServerSideAttachmentField != value)
                {
                    ServerSideAttachmentField = value;
                    RaisePropertyChanged("ServerSideAttachment");
                }
            }
        }

        [DataMember(IsRequired = true, Order = 5)]
        internal int Count
        {
            get => CountField;
            set
            {
                if (!CountField.Equals(value))
                {
                    CountField = value;
                    RaisePropertyChanged("Count");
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
