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
    [CollectionDataContract(Name = "ArrayOfString2", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", ItemName = "CopyEmailAddress")]
    internal class ArrayOfString2 : List<string>
    {
    }
}
