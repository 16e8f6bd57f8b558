namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="Predecessor", Namespace="http://schemas.datacontract.org/2004/07/FnsUtils.Gate2FNSService.Model")]
    [System.SerializableAttribute()]
    public partial class Predecessor : OBVEVO.CaseBook.CaseBook.SuccessorBase {
    }
}
