namespace OBVEVO.CaseBook.CaseBook
{
    using System.Runtime.Serialization;

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name = "ФайлДокументСвИПСвГраждВидГражд", Namespace = "http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrip")]
    public enum ФайлДокументСвИПСвГраждВидГражд : int
    {
        [System.Runtime.Serialization.EnumMemberAttribute()]
        ГражданствоРФ = 0,
        [System.Runtime.Serialization.EnumMemberAttribute()]
        ГражданствоИностранное = 1,
        [System.Runtime.Serialization.EnumMemberAttribute()]
        ЛицоБезГражданства = 2,
    }



    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name = "ФайлДокументСвИПСвРождПрДатаРожд", Namespace = "http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrip")]
    public enum ФайлДокументСвИПСвРождПрДатаРожд : int
    {
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Item1 = 0,
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Item2 = 1,
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Item3 = 2,
    }
}
