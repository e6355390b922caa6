using System.Collections.Generic;
using System.CodeDom.Compiler;
using System.Runtime.Serialization;
using System.Diagnostics;
using System;

namespace braraVio.CRM.ConfidenceCenter.ConfidenceCenterSoapService
{
    [GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
    [Serializable]
    [DebuggerStepThrough]
    [CollectionDataContract(Name = "ArrayOfJobAttachment", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", ItemName = "Attachment")]
    internal class ArrayOfJobAttachment : List<JobAttachment>
    {
    }
}
