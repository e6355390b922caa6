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
    [DataContract(Name = "DocumentData", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class DocumentData : IExtensibleDataObject, INotifyPropertyChanged
    {
        [NonSerialized]
        private ExtensionDataObject extensionDataField;

        [OptionalField]
        private string DocumentIdField;

        [OptionalField]
        private string DocumentDateField;

        [OptionalField]
        private string BatchIdField;

        [OptionalField]
        private string CreditorIdField;

        [OptionalField]
        private string CustomerIdField;

        [OptionalField]
        private string DataIdentifierField;

        [Browsable(false)]
        public ExtensionDataObject ExtensionData
        {
            get => extensionDataField;
            set => extensionDataField = value;
        }

        [DataMember(EmitDefaultValue = false)]
        internal string DocumentId
        {
            get => DocumentIdField;
            set
            {
                if ((object)DocumentIdField != value)
                {
                    DocumentIdField = value;
                    RaisePropertyChanged("DocumentId");
                }
            }
        }

        [DataMember(EmitDefaultValue = false, Order = 1)]
        internal string DocumentDate
        {
            get => DocumentDateField;
            set
            {
                if ((object)DocumentDateField != value)
                {
                    DocumentDateField = value;
                    RaisePropertyChanged("DocumentDate");
                }
            }
        }

        [DataMember(EmitDefaultValue = false, Order = 2)]
        internal string BatchId
        {
            get => BatchIdField;
            set
            {
                if ((object)BatchIdField != value)
                {
                    BatchIdField = value;
                    RaisePropertyChanged("BatchId");
                }
            }
        }

        [DataMember(EmitDefaultValue = false, Order = 3)]
        internal string CreditorId
        {
            get => CreditorIdField;
            set
            {
                if ((object)CreditorIdField != value)
                {
                    CreditorIdField = value;
                    RaisePropertyChanged("CreditorId");
                }
            }
        }

        [DataMember(EmitDefaultValue = false, Order = 4)]
        internal string CustomerId
        {
            get => CustomerIdField;
            set
            {
                if ((object)CustomerIdField != value)
                {
                    CustomerIdField = value;
                    RaisePropertyChanged("CustomerId");
                }
            }
        }

        [DataMember(EmitDefaultValue = false, Order = 5)]
        internal string DataIdentifier
        {
            get => DataIdentifierField;
            set
            {
                if ((object)DataIdentifierField != value)
                {
                    DataIdentifierField = value;
                    RaisePropertyChanged("DataIdentifier");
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
