namespace braraVio.CRM.ConfidenceCenter.ConfidenceCenterSoapService {
    using System.Runtime.Serialization;

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CalculateAdvertisingJobRequestBody {
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=0)]
        public Credential Authentication;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=1)]
        public File File;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=2)]
        public byte[] Recipients;
        
        public CalculateAdvertisingJobRequestBody() {
        }
        
        public CalculateAdvertisingJobRequestBody(Credential Authentication, File File, byte[] Recipients) {
            this.Authentication = Authentication;
            this.File = File;
            this.Recipients = Recipients;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CalculateAdvertisingJobInputRequestBody {
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=0)]
        public Credential Authentication;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=1)]
        public int Pages;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=2)]
        public bool Color;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=3)]
        public bool Duplex;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=4)]
        public int Enveloping;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=5)]
        public int RecipientsNational;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=6)]
        public int RecipientsInternational;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=7)]
        public bool HeavyPaper;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=8)]
        public int NotePaperWeight;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=9)]
        public bool OwnPaper;
        
        public CalculateAdvertisingJobInputRequestBody() {
        }
        
        public CalculateAdvertisingJobInputRequestBody(
                    Credential Authentication, 
                    int Pages, 
                    bool Color, 
                    bool Duplex, 
                    int Enveloping, 
                    int RecipientsNational, 
                    int RecipientsInternational, 
                    bool HeavyPaper, 
                    int NotePaperWeight, 
                    bool OwnPaper) {
            this.Authentication = Authentication;
            this.Pages = Pages;
            this.Color = Color;
            this.Duplex = Duplex;
            this.Enveloping = Enveloping;
            this.RecipientsNational = RecipientsNational;
            this.RecipientsInternational = RecipientsInternational;
            this.HeavyPaper = HeavyPaper;
            this.NotePaperWeight = NotePaperWeight;
            this.OwnPaper = OwnPaper;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CalculatePriceRequestBody {
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=0)]
        public Credential Authentication;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=1)]
        public Options Options;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=2)]
        public File File;
        
        public CalculatePriceRequestBody() {
        }
        
        public CalculatePriceRequestBody(Credential Authentication, Options Options, File File) {
            this.Authentication = Authentication;
            this.Options = Options;
            this.File = File;
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CalculatePriceShortRequestBody {
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=0)]
        public Credential Authentication;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=1)]
        public byte[] PageWithRecipient;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=2)]
        public int Pages;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=3)]
        public bool Color;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=4)]
        public bool Duplex;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=5)]
        public int Enveloping;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=6)]
        public int Transport;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=7)]
        public int Attachments;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=8)]
        public bool TackAttachments;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=9)]
        public string SmsRecipient;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=10)]
        public string FaxRecipient;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=11)]
        public string SmsMessage;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=12)]
        public int PaymentForm;
        
        public CalculatePriceShortRequestBody() {
        }
        
        public CalculatePriceShortRequestBody(
                    Credential Authentication, 
                    byte[] PageWithRecipient, 
                    int Pages, 
                    bool Color, 
                    bool Duplex, 
                    int Enveloping, 
                    int Transport, 
                    int Attachments, 
                    bool TackAttachments, 
                    string SmsRecipient, 
                    string FaxRecipient, 
                    string SmsMessage, 
                    int PaymentForm) {
            this.Authentication = Authentication;
            this.PageWithRecipient = PageWithRecipient;
            this.Pages = Pages;
            this.Color = Color;
            this.Duplex = Duplex;
            this.Enveloping = Enveloping;
            this.Transport = Transport;
            this.Attachments = Attachments;
            this.TackAttachments = TackAttachments;
            this.SmsRecipient = SmsRecipient;
            this.FaxRecipient = FaxRecipient;
            this.SmsMessage = SmsMessage;
            this.PaymentForm = PaymentForm;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CalculatePriceInputRequestBody {
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=0)]
        public Credential Authentication;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=1)]
        public int Pages;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=2)]
        public bool Color;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=3)]
        public bool Duplex;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=4)]
        public int Enveloping;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=5)]
        public int Postage;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=6)]
        public int Transport;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=7)]
        public string SmsRecipient;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=8)]
        public string FaxRecipient;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=9)]
        public string SmsMessage;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=10)]
        public int PaymentForm;
        
        public CalculatePriceInputRequestBody() {
        }
        
        public CalculatePriceInputRequestBody(
                    Credential Authentication, 
                    int Pages, 
                    bool Color, 
                    bool Duplex, 
                    int Enveloping, 
                    int Postage, 
                    int Transport, 
                    string SmsRecipient, 
                    string FaxRecipient, 
                    string SmsMessage, 
                    int PaymentForm) {
            this.Authentication = Authentication;
            this.Pages = Pages;
            this.Color = Color;
            this.Duplex = Duplex;
            this.Enveloping = Enveloping;
            this.Postage = Postage;
            this.Transport = Transport;
            this.SmsRecipient = SmsRecipient;
            this.FaxRecipient = FaxRecipient;
            this.SmsMessage = SmsMessage;
            this.PaymentForm = PaymentForm;
        }
    }
}
