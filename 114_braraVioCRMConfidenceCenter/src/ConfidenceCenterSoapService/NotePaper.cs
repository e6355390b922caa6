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
    [DataContract(Name = "NotePaper", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class NotePaper : IExtensibleDataObject, INotifyPropertyChanged
    {
        [NonSerialized]
        private ExtensionDataObject extensionDataField;

        [OptionalField]
        private string NameField;

        private int WeightField;

        [Browsable(false)]
        public ExtensionDataObject ExtensionData
        {
            get => extensionDataField;
            set => extensionDataField = value;
        }

        [DataMember(EmitDefaultValue = false)]
        internal string Name
        {
            get => NameField;
            set
            {
                if ((object)NameField != value)
                {
                    NameField = value;
                    RaisePropertyChanged("Name");
                }
            }
        }

        [DataMember(IsRequired = true)]
        internal int Weight
        {
            get => WeightField;
            set
            {
                if (!WeightField.Equals(value))
                {
                    WeightField = value;
                    RaisePropertyChanged("Weight");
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
