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
    [DataContract(Name = "CreateJob_Response", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CreateJob_Response : IExtensibleDataObject, INotifyPropertyChanged
    {
        [NonSerialized]
        private ExtensionDataObject extensionDataField;

        [OptionalField]
        private Result ResultField;

        [OptionalField]
        private string JobIdField;

        private double ContingentField;

        private double PriceField;

        private double PriceVATField;

        [Browsable(false)]
        public ExtensionDataObject ExtensionData
        {
            get => extensionDataField;
            set => extensionDataField = value;
        }

        [DataMember(EmitDefaultValue = false)]
        internal Result Result
        {
            get => ResultField;
            set
            {
                if ((object)ResultField != value)
                {
                    ResultField = value;
                    RaisePropertyChanged("Result");
                }
            }
        }

        [DataMember(EmitDefaultValue = false, Order = 1)]
        internal string JobId
        {
            get => JobIdField;
            set
            {
                if ((object)JobIdField != value)
                {
                    JobIdField = value;
                    RaisePropertyChanged("JobId");
                }
            }
        }

        [DataMember(IsRequired = true, Order = 2)]
        internal double Contingent
        {
            get => ContingentField;
            set
            {
                if (!ContingentField.Equals(value))
                {
                    ContingentField = value;
                    RaisePropertyChanged("Contingent");
                }
            }
        }

        [DataMember(IsRequired = true, Order = 3)]
        internal double Price
        {
            get => PriceField;
            set
            {
                if (!PriceField.Equals(value))
                {
                    PriceField = value;
                    RaisePropertyChanged("Price");
                }
            }
        }

        [DataMember(IsRequired = true, Order = 4)]
        internal double PriceVAT
        {
            get => PriceVATField;
            set
            {
                if (!PriceVATField.Equals(value))
                {
                    PriceVATField = value;
                    RaisePropertyChanged("PriceVAT");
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
