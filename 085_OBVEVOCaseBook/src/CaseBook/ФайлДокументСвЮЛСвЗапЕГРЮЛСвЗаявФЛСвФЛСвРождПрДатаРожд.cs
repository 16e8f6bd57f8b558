namespace OBVEVO.CaseBook.CaseBook
{
    using System.Runtime.Serialization;

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name = "ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛСвРождПрДатаРожд", Namespace = "http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public enum ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛСвРождПрДатаРожд : int
    {
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Item1 = 0,
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Item2 = 1,
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Item3 = 2,
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name = "ФайлДокументСвЮЛСвУстКапНаимВидКап", Namespace = "")]
    public enum ФайлДокументСвЮЛСвУстКапНаимВидКап : int
    {
        [System.Runtime.Serialization.EnumMemberAttribute()]
        УСТАВНЫЙКАПИТАЛ = 0,
        [System.Runtime.Serialization.EnumMemberAttribute()]
        СКЛАДОЧНЫЙКАПИТАЛ = 1,
        [System.Runtime.Serialization.EnumMemberAttribute()]
        УСТАВНЫЙФОНД = 2,
        [System.Runtime.Serialization.EnumMemberAttribute()]
        ПАЕВЫЕВЗНОСЫ = 3,
        [System.Runtime.Serialization.EnumMemberAttribute()]
        ПАЕВОЙФОНД = 4,
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name = "ФайлДокументСвЮЛСвУстКапНаимВидКап", Namespace = "http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public enum ФайлДокументСвЮЛСвУстКапНаимВидКап1 : int
    {
        [System.Runtime.Serialization.EnumMemberAttribute()]
        УСТАВНЫЙКАПИТАЛ = 0,
        [System.Runtime.Serialization.EnumMemberAttribute()]
        СКЛАДОЧНЫЙКАПИТАЛ = 1,
        [System.Runtime.Serialization.EnumMemberAttribute()]
        УСТАВНЫЙФОНД = 2,
        [System.Runtime.Serialization.EnumMemberAttribute()]
        ПАЕВЫЕВЗНОСЫ = 3,
        [System.Runtime.Serialization.EnumMemberAttribute()]
        ПАЕВОЙФОНД = 4,
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name = "ФайлДокументСвЮЛСвУчредитУчрРФСубМОВидНаимУчрКодУчрРФСубМО", Namespace = "http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public enum ФайлДокументСвЮЛСвУчредитУчрРФСубМОВидНаимУчрКодУчрРФСубМО1 : int
    {
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Item1 = 0,
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Item2 = 1,
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Item3 = 2,
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name = "ФайлДокументСвЮЛСведДолжнФЛСвНедДанДолжнФЛПризнНедДанДолжнФЛ", Namespace = "http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public enum ФайлДокументСвЮЛСведДолжнФЛСвНедДанДолжнФЛПризнНедДанДолжнФЛ : int
    {
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Item1 = 0,
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Item2 = 1,
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Item3 = 2,
    }
}
