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
    [DataContract(Name = "Signature", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class Signature : IExtensibleDataObject, INotifyPropertyChanged
    {
        [NonSerialized]
        private ExtensionDataObject extensionDataField;

        private int TypeField;

        [OptionalField]
        private string PositionField;

        [OptionalField]
        private string TagField;

        private int ZoomField;

        [OptionalField]
        private string NameField;

        [OptionalField]
        private byte[] ImageField;

        [OptionalField]
        private byte[] DataField;

        [OptionalField]
        private byte[] CompressedImageField;

        [OptionalField]
        private byte[] CompressedDataField;

        [OptionalField]
        private string ImageSignatureField;

        [Browsable(false)]
        public ExtensionDataObject ExtensionData
        {
            get => extensionDataField;
            set => extensionDataField = value;
        }

        [DataMember(IsRequired = true)]
        internal int Type
        {
            get => TypeField;
            set
            {
                if (!TypeField.Equals(value))
                {
                    TypeField = value;
                    RaisePropertyChanged("Type");
                }
            }
        }

        [DataMember(EmitDefaultValue = false, Order = 1)]
        internal string Position
        {
            get => PositionField;
            set
            {
                if ((object)PositionField != value)
                {
                    PositionField = value;
                    RaisePropertyChanged("Position");
                }
            }
        }

        [DataMember(EmitDefaultValue = false, Order = 2)]
        internal string Tag
        {
            get => TagField;
            set
            {
                if ((object)TagField != value)
                {
                    TagField = value;
                    RaisePropertyChanged("Tag");
                }
            }
        }

        [DataMember(IsRequired = true, Order = 3)]
        internal int Zoom
        {
            get => ZoomField;
            set
            {
                if (!ZoomField.Equals(value))
                {
                    ZoomField = value;
                    RaisePropertyChanged("Zoom");
                }
            }
        }

        [DataMember(EmitDefaultValue = false, Order = 4)]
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

        [DataMember(EmitDefaultValue = false, Order = 5)]
        internal byte[] Image
        {
            get => ImageField;
            set
            {
                if (ImageField != value)
                {
                    ImageField = value;
                    RaisePropertyChanged("Image");
                }
            }
        }

        [DataMember(EmitDefaultValue = false, Order = 6)]
        internal byte[] Data
        {
            get => DataField;
            set
            {
                if (DataField != value)
                {
                    DataField = value;
                    RaisePropertyChanged("Data");
                }
            }
        }

        [DataMember(EmitDefaultValue = false, Order = 7)]
        internal byte[] CompressedImage
        {
            get => CompressedImageField;
            set
            {
                if (CompressedImageField != value)
                {
                    CompressedImageField = value;
                    RaisePropertyChanged("CompressedImage");
                }
            }
        }

        [DataMember(EmitDefaultValue = false, Order = 8)]
        internal byte[] CompressedData
        {
            get => CompressedDataField;
            set
            {
                if (CompressedDataField != value)
                {
                    CompressedDataField = value;
                    RaisePropertyChanged("CompressedData");
                }
            }
        }

        [DataMember(EmitDefaultValue = false, Order = 9)]
        internal string ImageSignature
        {
            get => ImageSignatureField;
            set
            {
                if ((object)ImageSignatureField != value)
                {
                    ImageSignatureField = value;
                    RaisePropertyChanged("ImageSignature");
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
