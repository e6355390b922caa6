namespace braraVio.CRM.ConfidenceCenter.ConfidenceCenterSoapService
{
    using System.Diagnostics;
    using System.Xml.Serialization;
    using System.ComponentModel;
    using System.ServiceModel;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CreateSmsRequestBody
    {
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=0)]
        public Credential Authentication;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=1)]
        public Options Options;
        
        public CreateSmsRequestBody()
        {
        }
        
        public CreateSmsRequestBody(Credential Authentication, Options Options)
        {
            this.Authentication = Authentication;
            this.Options = Options;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CreateJobRequestBody
    {
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=0)]
        public Credential Authentication;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=1)]
        public Options Options;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=2)]
        public File File;
        
        public CreateJobRequestBody()
        {
        }
        
        public CreateJobRequestBody(Credential Authentication, Options Options, File File)
        {
            this.Authentication = Authentication;
            this.Options = Options;
            this.File = File;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CreateAdvertisingJobRequestBody
    {
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=0)]
        public Credential Authentication;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=1)]
        public Options Options;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=2)]
        public File File;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=3)]
        public byte[] Recipients;
        
        public CreateAdvertisingJobRequestBody()
        {
        }
        
        public CreateAdvertisingJobRequestBody(Credential Authentication, Options Options, File File, byte[] Recipients)
        {
            this.Authentication = Authentication;
            this.Options = Options;
            this.File = File;
            this.Recipients = Recipients;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CreateBatchJobRequestBody
    {
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=0)]
        public Credential Authentication;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=1)]
        public Options Options;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=2)]
        public File[] Files;
        
        public CreateBatchJobRequestBody()
        {
        }
        
        public CreateBatchJobRequestBody(Credential Authentication, Options Options, File[] Files)
        {
            this.Authentication = Authentication;
            this.Options = Options;
            this.Files = Files;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetJobStatusRequestBody
    {
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=0)]
        public Credential Authentication;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=1)]
        public string JobId;
        
        public GetJobStatusRequestBody()
        {
        }
        
        public GetJobStatusRequestBody(Credential Authentication, string JobId)
        {
            this.Authentication = Authentication;
            this.JobId = JobId;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetJobIdFromClientTransactionIdRequestBody
    {
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=0)]
        public Credential Authentication;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=1)]
        public string ClientTransactionId;
        
        public GetJobIdFromClientTransactionIdRequestBody()
        {
        }
        
        public GetJobIdFromClientTransactionIdRequestBody(Credential Authentication, string ClientTransactionId)
        {
            this.Authentication = Authentication;
            this.ClientTransactionId = ClientTransactionId;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class PreviewDocumentFirstPageRequestBody
    {
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=0)]
        public Credential Authentication;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=1)]
        public File PdfFile;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=2)]
        public int Enveloping;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=3)]
        public bool grayOut;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=4)]
        public bool highlight;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=5)]
        public int width;
        
        public PreviewDocumentFirstPageRequestBody()
        {
        }
        
        public PreviewDocumentFirstPageRequestBody(Credential Authentication, File PdfFile, int Enveloping, bool grayOut, bool highlight, int width)
        {
            this.Authentication = Authentication;
            this.PdfFile = PdfFile;
            this.Enveloping = Enveloping;
            this.grayOut = grayOut;
            this.highlight = highlight;
            this.width = width;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class PreviewDocumentRecipientRequestBody
    {
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=0)]
        public Credential Authentication;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=1)]
        public File PdfFile;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=2)]
        public int Enveloping;
        
        public PreviewDocumentRecipientRequestBody()
        {
        }
        
        public PreviewDocumentRecipientRequestBody(Credential Authentication, File PdfFile, int Enveloping)
        {
            this.Authentication = Authentication;
            this.PdfFile = PdfFile;
            this.Enveloping = Enveloping;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetDocumentRecipientRequestBody
    {
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=0)]
        public Credential Authentication;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=1)]
        public File PdfFile;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=2)]
        public int Enveloping;
        
        public GetDocumentRecipientRequestBody()
        {
        }
        
        public GetDocumentRecipientRequestBody(Credential Authentication, File PdfFile, int Enveloping)
        {
            this.Authentication = Authentication;
            this.PdfFile = PdfFile;
            this.Enveloping = Enveloping;
        }
    }
}
