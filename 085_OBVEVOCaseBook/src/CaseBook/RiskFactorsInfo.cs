namespace OBVEVO.CaseBook.CaseBook {
        [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
        [System.SerializableAttribute()]
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        [System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo", Namespace="")]
        public partial class RiskFactorsInfo : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
            
            [System.NonSerializedAttribute()]
            private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.BankruptChiefsFactor BankruptChiefsField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.CloseToMinimumCapitalFactor CloseToMinimumCapitalField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.DisqualifiedChiefsFactor DisqualifiedChiefsField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.DisqualifiedExecutiveFactor DisqualifiedExecutiveField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.MassChiefsFactor MassChiefsField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.MassFoundersFactor MassFoundersField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.MassRegistrationAddressFactor MassRegistrationAddressField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.MinimumCapitalFactor MinimumCapitalField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.NoActualTaxReportFactor NoActualTaxReportField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.NoContactFactor NoContactField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.RegistrationDateFactor RegistrationDateField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.TaxDebtFactor TaxDebtField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.UnfairSuppliersFactor UnfairSupplierField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.BankruptOrganizationFactor BankruptOrganizationField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.BankruptAffiliatedOrganizationsFactor BankruptAffiliatedOrganizationsField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.FnsBankruptFoundersFactor FnsBankruptFoundersField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.CbBankruptFoundersFactor CbBankruptFoundersField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.FnsDisqualifiedFoundersFactor FnsDisqualifiedFoundersField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.CbDisqualifiedFoundersFactor CbDisqualifiedFoundersField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.CbBankruptFounderOrganizationsFactor CbBankruptFounderOrganizationsField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.FnsBankruptFounderOrganizationsFactor FnsBankruptFounderOrganizationsField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.SignificantDebtByExecutoryProcessFactor OrganizationHaveSignificantDebtByExecutoryProcessField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.OldActiveExecutoryProcessFactor OrganizationHaveOldActiveExecutoryProcessField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.ActsInArbCasesMainlyAsDefendantFactor OrganizationActsInArbCasesMainlyAsDefendantField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.SummOfClaimsFactor IncomingSummOfClaimsGteOutgoingSummOfClaimsField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.ClaimLoadFactor SignificantlyIncreaseOfClaimLoadField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.StatusInfo StatusField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.MassPhonesFactor MassPhonesField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.IntentionBankruptingFactor IntentionBankruptingField;
            
            [System.Runtime.Serialization.OptionalFieldAttribute()]
            private RiskFactorsInfo.DoubtfulEgrulInformationFactor DoubtfulEgrulInformationField;
            
            [System.ComponentModel.BrowsableAttribute(false)]
            public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
                get {
                    return this.extensionDataField;
                }
                set {
                    this.extensionDataField = value;
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute()]
            public RiskFactorsInfo.BankruptChiefsFactor BankruptChiefs {
                get {
                    return this.BankruptChiefsField;
                }
                set {
                    if ((object.ReferenceEquals(this.BankruptChiefsField, value) != true)) {
                        this.BankruptChiefsField = value;
                        this.RaisePropertyChanged("BankruptChiefs");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute()]
            public RiskFactorsInfo.CloseToMinimumCapitalFactor CloseToMinimumCapital {
                get {
                    return this.CloseToMinimumCapitalField;
                }
                set {
                    if ((object.ReferenceEquals(this.CloseToMinimumCapitalField, value) != true)) {
                        this.CloseToMinimumCapitalField = value;
                        this.RaisePropertyChanged("CloseToMinimumCapital");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute()]
            public RiskFactorsInfo.DisqualifiedChiefsFactor DisqualifiedChiefs {
                get {
                    return this.DisqualifiedChiefsField;
                }
                set {
                    if ((object.ReferenceEquals(this.DisqualifiedChiefsField, value) != true)) {
                        this.DisqualifiedChiefsField = value;
                        this.RaisePropertyChanged("DisqualifiedChiefs");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute()]
            public RiskFactorsInfo.DisqualifiedExecutiveFactor DisqualifiedExecutive {
                get {
                    return this.DisqualifiedExecutiveField;
                }
                set {
                    if ((object.ReferenceEquals(this.DisqualifiedExecutiveField, value) != true)) {
                        this.DisqualifiedExecutiveField = value;
                        this.RaisePropertyChanged("DisqualifiedExecutive");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute()]
            public RiskFactorsInfo.MassChiefsFactor MassChiefs {
                get {
                    return this.MassChiefsField;
                }
                set {
                    if ((object.ReferenceEquals(this.MassChiefsField, value) != true)) {
                        this.MassChiefsField = value;
                        this.RaisePropertyChanged("MassChiefs");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute()]
            public RiskFactorsInfo.MassFoundersFactor MassFounders {
                get {
                    return this.MassFoundersField;
                }
                set {
                    if ((object.ReferenceEquals(this.MassFoundersField, value) != true)) {
                        this.MassFoundersField = value;
                        this.RaisePropertyChanged("MassFounders");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute()]
            public RiskFactorsInfo.MassRegistrationAddressFactor MassRegistrationAddress {
                get {
                    return this.MassRegistrationAddressField;
                }
                set {
                    if ((object.ReferenceEquals(this.MassRegistrationAddressField, value) != true)) {
                        this.MassRegistrationAddressField = value;
                        this.RaisePropertyChanged("MassRegistrationAddress");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute()]
            public RiskFactorsInfo.MinimumCapitalFactor MinimumCapital {
                get {
                    return this.MinimumCapitalField;
                }
                set {
                    if ((object.ReferenceEquals(this.MinimumCapitalField, value) != true)) {
                        this.MinimumCapitalField = value;
                        this.RaisePropertyChanged("MinimumCapital");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute()]
            public RiskFactorsInfo.NoActualTaxReportFactor NoActualTaxReport {
                get {
                    return this.NoActualTaxReportField;
                }
                set {
                    if ((object.ReferenceEquals(this.NoActualTaxReportField, value) != true)) {
                        this.NoActualTaxReportField = value;
                        this.RaisePropertyChanged("NoActualTaxReport");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute()]
            public RiskFactorsInfo.NoContactFactor NoContact {
                get {
                    return this.NoContactField;
                }
                set {
                    if ((object.ReferenceEquals(this.NoContactField, value) != true)) {
                        this.NoContactField = value;
                        this.RaisePropertyChanged("NoContact");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute()]
            public RiskFactorsInfo.RegistrationDateFactor RegistrationDate {
                get {
                    return this.RegistrationDateField;
                }
                set {
                    if ((object.ReferenceEquals(this.RegistrationDateField, value) != true)) {
                        this.RegistrationDateField = value;
                        this.RaisePropertyChanged("RegistrationDate");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute()]
            public RiskFactorsInfo.TaxDebtFactor TaxDebt {
                get {
                    return this.TaxDebtField;
                }
                set {
                    if ((object.ReferenceEquals(this.TaxDebtField, value) != true)) {
                        this.TaxDebtField = value;
                        this.RaisePropertyChanged("TaxDebt");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute()]
            public RiskFactorsInfo.UnfairSuppliersFactor UnfairSupplier {
                get {
                    return this.UnfairSupplierField;
                }
                set {
                    if ((object.ReferenceEquals(this.UnfairSupplierField, value) != true)) {
                        this.UnfairSupplierField = value;
                        this.RaisePropertyChanged("UnfairSupplier");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute(Order=13)]
            public RiskFactorsInfo.BankruptOrganizationFactor BankruptOrganization {
                get {
                    return this.BankruptOrganizationField;
                }
                set {
                    if ((object.ReferenceEquals(this.BankruptOrganizationField, value) != true)) {
                        this.BankruptOrganizationField = value;
                        this.RaisePropertyChanged("BankruptOrganization");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute(Order=14)]
            public RiskFactorsInfo.BankruptAffiliatedOrganizationsFactor BankruptAffiliatedOrganizations {
                get {
                    return this.BankruptAffiliatedOrganizationsField;
                }
                set {
                    if ((object.ReferenceEquals(this.BankruptAffiliatedOrganizationsField, value) != true)) {
                        this.BankruptAffiliatedOrganizationsField = value;
                        this.RaisePropertyChanged("BankruptAffiliatedOrganizations");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute(Order=15)]
            public RiskFactorsInfo.FnsBankruptFoundersFactor FnsBankruptFounders {
                get {
                    return this.FnsBankruptFoundersField;
                }
                set {
                    if ((object.ReferenceEquals(this.FnsBankruptFoundersField, value) != true)) {
                        this.FnsBankruptFoundersField = value;
                        this.RaisePropertyChanged("FnsBankruptFounders");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute(Order=16)]
            public RiskFactorsInfo.CbBankruptFoundersFactor CbBankruptFounders {
                get {
                    return this.CbBankruptFoundersField;
                }
                set {
                    if ((object.ReferenceEquals(this.CbBankruptFoundersField, value) != true)) {
                        this.CbBankruptFoundersField = value;
                        this.RaisePropertyChanged("CbBankruptFounders");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute(Order=17)]
            public RiskFactorsInfo.FnsDisqualifiedFoundersFactor FnsDisqualifiedFounders {
                get {
                    return this.FnsDisqualifiedFoundersField;
                }
                set {
                    if ((object.ReferenceEquals(this.FnsDisqualifiedFoundersField, value) != true)) {
                        this.FnsDisqualifiedFoundersField = value;
                        this.RaisePropertyChanged("FnsDisqualifiedFounders");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute(Order=18)]
            public RiskFactorsInfo.CbDisqualifiedFoundersFactor CbDisqualifiedFounders {
                get {
                    return this.CbDisqualifiedFoundersField;
                }
                set {
                    if ((object.ReferenceEquals(this.CbDisqualifiedFoundersField, value) != true)) {
                        this.CbDisqualifiedFoundersField = value;
                        this.RaisePropertyChanged("CbDisqualifiedFounders");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute(Order=19)]
            public RiskFactorsInfo.CbBankruptFounderOrganizationsFactor CbBankruptFounderOrganizations {
                get {
                    return this.CbBankruptFounderOrganizationsField;
                }
                set {
                    if ((object.ReferenceEquals(this.CbBankruptFounderOrganizationsField, value) != true)) {
                        this.CbBankruptFounderOrganizationsField = value;
                        this.RaisePropertyChanged("CbBankruptFounderOrganizations");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute(Order=20)]
            public RiskFactorsInfo.FnsBankruptFounderOrganizationsFactor FnsBankruptFounderOrganizations {
                get {
                    return this.FnsBankruptFounderOrganizationsField;
                }
                set {
                    if ((object.ReferenceEquals(this.FnsBankruptFounderOrganizationsField, value) != true)) {
                        this.FnsBankruptFounderOrganizationsField = value;
                        this.RaisePropertyChanged("FnsBankruptFounderOrganizations");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute(Order=21)]
            public RiskFactorsInfo.SignificantDebtByExecutoryProcessFactor OrganizationHaveSignificantDebtByExecutoryProcess {
                get {
                    return this.OrganizationHaveSignificantDebtByExecutoryProcessField;
                }
                set {
                    if ((object.ReferenceEquals(this.OrganizationHaveSignificantDebtByExecutoryProcessField, value) != true)) {
                        this.OrganizationHaveSignificantDebtByExecutoryProcessField = value;
                        this.RaisePropertyChanged("OrganizationHaveSignificantDebtByExecutoryProcess");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute(Order=22)]
            public RiskFactorsInfo.OldActiveExecutoryProcessFactor OrganizationHaveOldActiveExecutoryProcess {
                get {
                    return this.OrganizationHaveOldActiveExecutoryProcessField;
                }
                set {
                    if ((object.ReferenceEquals(this.OrganizationHaveOldActiveExecutoryProcessField, value) != true)) {
                        this.OrganizationHaveOldActiveExecutoryProcessField = value;
                        this.RaisePropertyChanged("OrganizationHaveOldActiveExecutoryProcess");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute(Order=23)]
            public RiskFactorsInfo.ActsInArbCasesMainlyAsDefendantFactor OrganizationActsInArbCasesMainlyAsDefendant {
                get {
                    return this.OrganizationActsInArbCasesMainlyAsDefendantField;
                }
                set {
                    if ((object.ReferenceEquals(this.OrganizationActsInArbCasesMainlyAsDefendantField, value) != true)) {
                        this.OrganizationActsInArbCasesMainlyAsDefendantField = value;
                        this.RaisePropertyChanged("OrganizationActsInArbCasesMainlyAsDefendant");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute(Order=24)]
            public RiskFactorsInfo.SummOfClaimsFactor IncomingSummOfClaimsGteOutgoingSummOfClaims {
                get {
                    return this.IncomingSummOfClaimsGteOutgoingSummOfClaimsField;
                }
                set {
                    if ((object.ReferenceEquals(this.IncomingSummOfClaimsGteOutgoingSummOfClaimsField, value) != true)) {
                        this.IncomingSummOfClaimsGteOutgoingSummOfClaimsField = value;
                        this.RaisePropertyChanged("IncomingSummOfClaimsGteOutgoingSummOfClaims");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute(Order=25)]
            public RiskFactorsInfo.ClaimLoadFactor SignificantlyIncreaseOfClaimLoad {
                get {
                    return this.SignificantlyIncreaseOfClaimLoadField;
                }
                set {
                    if ((object.ReferenceEquals(this.SignificantlyIncreaseOfClaimLoadField, value) != true)) {
                        this.SignificantlyIncreaseOfClaimLoadField = value;
                        this.RaisePropertyChanged("SignificantlyIncreaseOfClaimLoad");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute(Order=26)]
            public RiskFactorsInfo.StatusInfo Status {
                get {
                    return this.StatusField;
                }
                set {
                    if ((object.ReferenceEquals(this.StatusField, value) != true)) {
                        this.StatusField = value;
                        this.RaisePropertyChanged("Status");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute(Order=27)]
            public RiskFactorsInfo.MassPhonesFactor MassPhones {
                get {
                    return this.MassPhonesField;
                }
                set {
                    if ((object.ReferenceEquals(this.MassPhonesField, value) != true)) {
                        this.MassPhonesField = value;
                        this.RaisePropertyChanged("MassPhones");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute(Order=28)]
            public RiskFactorsInfo.IntentionBankruptingFactor IntentionBankrupting {
                get {
                    return this.IntentionBankruptingField;
                }
                set {
                    if ((object.ReferenceEquals(this.IntentionBankruptingField, value) != true)) {
                        this.IntentionBankruptingField = value;
                        this.RaisePropertyChanged("IntentionBankrupting");
                    }
                }
            }
            
            [System.Runtime.Serialization.DataMemberAttribute(Order=29)]
            public RiskFactorsInfo.DoubtfulEgrulInformationFactor DoubtfulEgrulInformation {
                get {
                    return this.DoubtfulEgrulInformationField;
                }
                set {
                    if ((object.ReferenceEquals(this.DoubtfulEgrulInformationField, value) != true)) {
                        this.DoubtfulEgrulInformationField = value;
                        this.RaisePropertyChanged("DoubtfulEgrulInformation");
                    }
                }
            }
            
            public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
            
            protected void RaisePropertyChanged(string propertyName) {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
                if ((propertyChanged != null)) {
                    propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
                }
            }
            
            [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
            [System.SerializableAttribute()]
            [System.Diagnostics.DebuggerStepThroughAttribute()]
            [System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.BankruptChiefsFactor", Namespace="")]
            public class BankruptChiefsFactor : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
                
                [System.NonSerializedAttribute()]
                private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
                
                [System.Runtime.Serialization.OptionalFieldAttribute()]
                private RiskFactorsInfo.BankruptChiefsFactor.BankruptChiefInfo[] ChiefsField;
                
                [System.Runtime.Serialization.OptionalFieldAttribute()]
                private int CountField;
                
                public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
                    get {
                        return this.extensionDataField;
                    }
                    set {
                        this.extensionDataField = value;
                    }
                }
                
                [System.Runtime.Serialization.DataMemberAttribute()]
                public RiskFactorsInfo.BankruptChiefsFactor.BankruptChiefInfo[] Chiefs {
                    get {
                        return this.ChiefsField;
                    }
                    set {
                        if ((object.ReferenceEquals(this.ChiefsField, value) != true)) {
                            this.ChiefsField = value;
                            this.RaisePropertyChanged("Chiefs");
                        }
                    }
                }
                
                [System.Runtime.Serialization.DataMemberAttribute()]
                public int Count {
                    get {
                        return this.CountField;
                    }
                    set {
                        if ((this.CountField.Equals(value) != true)) {
                            this.CountField = value;
                            this.RaisePropertyChanged("Count");
                        }
                    }
                }
                
                public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
                
                protected void RaisePropertyChanged(string propertyName) {
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
                    if ((propertyChanged != null)) {
                        propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
                    }
                }
                
                [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
                [System.SerializableAttribute()]
                [System.Diagnostics.DebuggerStepThroughAttribute()]
                [System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.BankruptChiefsFactor.BankruptChiefInfo", Namespace="")]
                public class BankruptChiefInfo : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
                    
                    [System.NonSerializedAttribute()]
                    private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
                    
                    [System.Runtime.Serialization.OptionalFieldAttribute()]
                    private int BankruptStateIdField;
                    
                    [System.Runtime.Serialization.OptionalFieldAttribute()]
                    private string BankruptStateNameField;
                    
                    [System.Runtime.Serialization.OptionalFieldAttribute()]
                    private System.Guid CaseIdField;
                    
                    [System.Runtime.Serialization.OptionalFieldAttribute()]
                    private string CaseNumberField;
                    
                    [System.Runtime.Serialization.OptionalFieldAttribute()]
                    private string InnField;
                    
                    [System.Runtime.Serialization.OptionalFieldAttribute()]
                    private string NameField;
                    
                    public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
                        get {
                            return this.extensionDataField;
                        }
                        set {
                            this.extensionDataField = value;
                        }
                    }
                    
                    [System.Runtime.Serialization.DataMemberAttribute()]
                    public int BankruptStateId {
                        get {
                            return this.BankruptStateIdField;
                        }
                        set {
                            if ((this.BankruptStateIdField.Equals(value) != true)) {
                                this.BankruptStateIdField = value;
                                this.RaisePropertyChanged("BankruptStateId");
                            }
                        }
                    }
                    
                    [System.Runtime.Serialization.DataMemberAttribute()]
                    public string BankruptStateName {
                        get {
                            return this.BankruptStateNameField;
                        }
                        set {
                            if ((object.ReferenceEquals(this.BankruptStateNameField, value) != true)) {
                                this.BankruptStateNameField = value;
                                this.RaisePropertyChanged("BankruptStateName");
                            }
                        }
                    }
                    
                    [System.Runtime.Serialization.DataMemberAttribute()]
                    public System.Guid CaseId {
                        get {
                            return this.CaseIdField;
                        }
                        set {
                            if ((this.CaseIdField.Equals(value) != true)) {
                                this.CaseIdField = value;
                                this.RaisePropertyChanged("CaseId");
                            }
                        }
                    }
                    
                    [System.Runtime.Serialization.DataMemberAttribute()]
                    public string CaseNumber {
                        get {
                            return this.CaseNumberField;
                        }
                        set {
                            if ((object.ReferenceEquals(this.CaseNumberField, value) != true)) {
                                this.CaseNumberField = value;
                                this.RaisePropertyChanged("CaseNumber");
                            }
                        }
                    }
                    
                    [System.Runtime.Serialization.DataMemberAttribute()]
                    public string Inn {
                        get {
                            return this.InnField;
                        }
                        set {
                            if ((object.ReferenceEquals(this.InnField, value) != true)) {
                                this.InnField = value;
                                this.RaisePropertyChanged("Inn");
                            }
                        }
                    }
                    
                    [System.Runtime.Serialization.DataMemberAttribute()]
                    public string Name {
                        get {
                            return this.NameField;
                        }
                        set {
                            if ((object.ReferenceEquals(this.NameField, value) != true)) {
                                this.NameField = value;
                                this.RaisePropertyChanged("Name");
                            }
                        }
                    }
                    
                    public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
                    
                    protected void RaisePropertyChanged(string propertyName) {
                        System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
                        if ((propertyChanged != null)) {
                            propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
                        }
                    }
                }
            }
            
            [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
            [System.SerializableAttribute()]
            [System.Diagnostics.DebuggerStepThroughAttribute()]
            [System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.CloseToMinimumCapitalFactor", Namespace="")]
            public class CloseToMinimumCapitalFactor : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
                
                [System.NonSerializedAttribute()]
                private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
                
                [System.Runtime.Serialization.OptionalFieldAttribute()]
                private System.Nullable<double> CapitalField;
                
                [System.Runtime.Serialization.OptionalFieldAttribute()]
                private bool IsCapitalCloseToMinimumField;
                
                public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
                    get {
                        return this.extensionDataField;
                    }
                    set {
                        this.extensionDataField = value;
                    }
                }
                
                [System.Runtime.Serialization.DataMemberAttribute()]
                public System.Nullable<double> Capital {
                    get {
                        return this.CapitalField;
                    }
                    set {
                        if ((this.CapitalField.Equals(value) != true)) {
                            this.CapitalField = value;
                            this.RaisePropertyChanged("Capital");
                        }
                    }
                }
                
                [System.Runtime.Serialization.DataMemberAttribute()]
                public bool IsCapitalCloseToMinimum {
                    get {
                        return this.IsCapitalCloseToMinimumField;
                    }
                    set {
                        if ((this.IsCapitalCloseToMinimumField.Equals(value) != true)) {
                            this.IsCapitalCloseToMinimumField = value;
                            this.RaisePropertyChanged("IsCapitalCloseToMinimum");
                        }
                    }
                }
                
                public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
                
                protected void RaisePropertyChanged(string propertyName) {
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
                    if ((propertyChanged != null)) {
                        propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
                    }
                }
            }
            
            [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
            [System.SerializableAttribute()]
            [System.Diagnostics.DebuggerStepThroughAttribute()]
            [System.Runtime.Serialization.DataContractAttribute(Name="RiskFactorsInfo.DisqualifiedChiefsFactor", Namespace="")]
            public partial class DisqualifiedChiefsFactor : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
                
                [System.NonSerializedAttribute()]
                private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
                
                [System.Runtime.Serialization.OptionalFieldAttribute()]
                private RiskFactorsInfo.DisqualifiedChiefsFactor.DisqualifiedChiefInfo[] ChiefsField;
                
                [System.Runtime.Serialization.OptionalFieldAttribute()]
                private int CountField;
                
                public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
                    get {
                        return this.extensionDataField;
                    }
                    set {
                        this.extensionDataField = value;
                    }
                }
                
                [System.Runtime.Serialization.DataMemberAttribute()]
                public RiskFactorsInfo.DisqualifiedChiefsFactor.DisqualifiedChiefInfo[] Chiefs {
                    get {
                        return this.ChiefsField;
                    }
                    set {
                        if ((object.ReferenceEquals(this.ChiefsField, value) != true)) {
                            this.ChiefsField = value;
                            this.RaisePropertyChanged("Chiefs");
                        }
                    }
                }
                
                [System.Runtime.Serialization.DataMemberAttribute()]
                public int Count {
                    get {
                        return this.CountField;
                    }
                    set {
                        if ((this.CountField.Equals(value) != true)) {
                            this.CountField = value;
                            this.RaisePropertyChanged("Count");
                        }
                    }
                }
                
                public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
                
                protected void RaisePropertyChanged(string propertyName) {
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
                    if ((propertyChanged != null)) {
                        propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
                    }
                }
            }
        }
}
