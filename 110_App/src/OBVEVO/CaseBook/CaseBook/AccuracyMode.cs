namespace OBVEVO.CaseBook.CaseBook
{
#pragma warning disable 1591
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="AccuracyMode", Namespace="http://schemas.datacontract.org/2004/07/Casebook.Search.Common.Arbitr.Enums")]
    public enum AccuracyMode : int {
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        OldMode = -1,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Approved = 0,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Possibly = 1,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        All = 2,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="AffiliationType", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Models")]
    public enum AffiliationType : int {
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Founder = 0,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        PossiblyFounder = 1,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Chief = 2,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        PossiblyChief = 3,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        IndividualBusinessMan = 4,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="CaseSideType", Namespace="http://schemas.datacontract.org/2004/07/PravoRu.DataLake.Arbitr.Common.Models")]
    public enum CaseSideType : int {
        [System.Runtime.Serialization.EnumMemberAttribute()]
        None = -1,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Plaintiffs = 0,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Defendants = 1,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Third = 2,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Others = 3,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="CaseType", Namespace="http://schemas.datacontract.org/2004/07/PravoRu.DataLake.Arbitr.Common.Models")]
    public enum CaseType : int {
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Unknown = -1,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Administrative = 0,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Civil = 1,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Bankrupt = 2,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Fact = 3,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Foreign = 4,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        CommercialArbitrage = 5,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        BankruptCitizen = 6,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ClaimStatus", Namespace="")]
    public enum ClaimStatus : int {
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Unknown = -1,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        InProgress = 0,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Accepted = 1,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Rejected = 2,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Suspended = 3,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Excluded = 4,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="DeliberateBankruptcySigns", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Models.BankruptMess" +
        "ages")]
    public enum DeliberateBankruptcySigns : int {
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Found = 0,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        NotFound = 1,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        NotSearched = 2,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="FakeBankruptcySigns", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Models.BankruptMess" +
        "ages")]
    public enum FakeBankruptcySigns : int {
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Found = 0,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        NotFound = 1,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        NotSearched = 2,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="FuzzyModeEnum", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Models")]
    public enum FuzzyModeEnum : int {
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Strict = 0,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Fuzzy = 1,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        FuzzyIfNoStrictResults = 2,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ItemChoiceType", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public enum ItemChoiceType1 : int {
        [System.Runtime.Serialization.EnumMemberAttribute()]
        ДробДесят = 0,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        ДробПрост = 1,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Процент = 2,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="MessageDataMessageInfoSaleContractResultSaleContractResultType", Namespace="")]
    public enum MessageDataMessageInfoSaleContractResultSaleContractResultType : int {
        [System.Runtime.Serialization.EnumMemberAttribute()]
        ContractWithWinner = 0,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        WinnerFailure = 1,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        WinnerFailureAndContractWithAnotherPerson = 2,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        ContractWithSingleWinner = 3,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        ContractWithPrivilegedWinner = 4,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="OrganizationCard.StatusInfo.StatusCode", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Models")]
    public enum OrganizationCardStatusInfoStatusCode : int {
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Active = 0,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Closed = 1,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        ClosingInProgress = 2,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="OrganizationStatus", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Models")]
    public enum OrganizationStatus : int {
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Any = -1,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Active = 0,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        NotActive = 1,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.StatusInfo.StatusCode", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Models")]
    public enum RiskFactorsInfoStatusInfoStatusCode : int {
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Active = 0,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Closed = 1,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        ClosingInProgress = 2,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ShortBankruptInfo.SearchResultRelevance", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Models")]
    public enum ShortBankruptInfoSearchResultRelevance : int {
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Approved = 0,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        High = 1,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Medium = 2,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Low = 3,
    }
#pragma warning restore 1591
}
