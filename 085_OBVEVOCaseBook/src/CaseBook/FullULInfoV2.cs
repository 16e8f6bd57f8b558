namespace OBVEVO.CaseBook.CaseBook {
    [System.Runtime.Serialization.DataContract(Name="FullULInfoV2", Namespace="")]
    [System.Serializable()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    public class FullULInfoV2 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime ActualizationDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string AddressField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string AddressCityCodeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.FNSAddress AddressDetailsField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime AddressEGRIPDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string AddressGRNField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime CapitalEGRULDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string CapitalGRNField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private decimal CapitalReductionAmountField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime CapitalReductionDecisionDateField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime CapitalReductionEGRULDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string CapitalReductionGRNField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string CapitalReductionTypeNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private decimal CapitalSizeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string CapitalTypeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.Certificate[] CertificatesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.DeadNote[] DeadNotesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.DiscontinuanceUL DiscontinuanceField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ExceptionMessageField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime FSSEGRIPDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime FSSEndRegistrationDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string FSSGRNField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string FSSRegNumField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string FSSRegOrganCodeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string FSSRegOrganNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime FSSRegistrationDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.Filial[] FilialsField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string FirmNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime FoundationDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string FoundationOGRNField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string FoundationRegNumField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string FoundationRegOrganField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string FoundationTypeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.Founders FoundersField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string FullNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string INNField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IsAddressDataAvailableField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IsCapitalDataAvailableField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IsCapitalReductionDataAvailableField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IsFSSDataAvailableField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IsFoundationDataAvailableField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IsNameDataAvailableField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IsOOOPartDataAvailableField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IsPFDataAvailableField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IsReestrDataAvailableField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IsStatusDataAvailableField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IsULRecordDataAvailableField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime LastRefreshDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.Licence[] LicencesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.Note[] NotesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string OGRNField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.OKVD[] OKVDField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.CapitalPart OOOCapitalPartField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime OOOCapitalPartEGRULDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string OOOCapitalPartGRNField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string OPFField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime PFRecordEGRIPDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime PFRecordEndDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string PFRecordGRNField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string PFRecordRegNumberField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string PFRecordRegOrganCodeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string PFRecordRegOrganNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime PFRecordStartDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime ReestrEGRULDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ReestrFullNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ReestrGRNField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ReestrINNField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ReestrOGRNField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string RegOrganField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.Representation RepresentationField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ShortNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string StatusField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime StatusEGRULDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string StatusGRNField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string StatusRegOrganCodeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string StatusRegOrganNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.Successiion SuccessionField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime ULRecordEGRIPDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ULRecordGRNField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ULRecordINNField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ULRecordKPPField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ULRecordRegOrganCodeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ULRecordRegOrganNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime ULRecordStartDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime UlRecordEndDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int VersionField;

        [System.ComponentModel.BrowsableAttribute(false)]
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime ActualizationDate {
            get {
                return this.ActualizationDateField;
            }
            set {
                if ((this.ActualizationDateField.Equals(value) != true)) {
                    this.ActualizationDateField = value;
                    this.RaisePropertyChanged("ActualizationDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Address {
            get {
                return this.AddressField;
            }
            set {
                if ((object.ReferenceEquals(this.AddressField, value) != true)) {
                    this.AddressField = value;
                    this.RaisePropertyChanged("Address");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string AddressCityCode {
            get {
                return this.AddressCityCodeField;
            }
            set {
                if ((object.ReferenceEquals(this.AddressCityCodeField, value) != true)) {
                    this.AddressCityCodeField = value;
                    this.RaisePropertyChanged("AddressCityCode");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.FNSAddress AddressDetails {
            get {
                return this.AddressDetailsField;
            }
            set {
                if ((object.ReferenceEquals(this.AddressDetailsField, value) != true)) {
                    this.AddressDetailsField = value;
                    this.RaisePropertyChanged("AddressDetails");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime AddressEGRIPDate {
            get {
                return this.AddressEGRIPDateField;
            }
            set {
                if ((this.AddressEGRIPDateField.Equals(value) != true)) {
                    this.AddressEGRIPDateField = value;
                    this.RaisePropertyChanged("AddressEGRIPDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string AddressGRN {
            get {
                return this.AddressGRNField;
            }
            set {
                if ((object.ReferenceEquals(this.AddressGRNField, value) != true)) {
                    this.AddressGRNField = value;
                    this.RaisePropertyChanged("AddressGRN");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime CapitalEGRULDate {
            get {
                return this.CapitalEGRULDateField;
            }
            set {
                if ((this.CapitalEGRULDateField.Equals(value) != true)) {
                    this.CapitalEGRULDateField = value;
                    this.RaisePropertyChanged("CapitalEGRULDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string CapitalGRN {
            get {
                return this.CapitalGRNField;
            }
            set {
                if ((object.ReferenceEquals(this.CapitalGRNField, value) != true)) {
                    this.CapitalGRNField = value;
                    this.RaisePropertyChanged("CapitalGRN");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public decimal CapitalReductionAmount {
            get {
                return this.CapitalReductionAmountField;
            }
            set {
                if ((this.CapitalReductionAmountField.Equals(value) != true)) {
                    this.CapitalReductionAmountField = value;
                    this.RaisePropertyChanged("CapitalReductionAmount");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime CapitalReductionDecisionDate {
            get {
                return this.CapitalReductionDecisionDateField;
            }
            set {
                if ((this.CapitalReductionDecisionDateField.Equals(value) != true)) {
                    this.CapitalReductionDecisionDateField = value;
                    this.RaisePropertyChanged("CapitalReductionDecisionDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime CapitalReductionEGRULDate {
            get {
                return this.CapitalReductionEGRULDateField;
            }
            set {
                if ((this.CapitalReductionEGRULDateField.Equals(value) != true)) {
                    this.CapitalReductionEGRULDateField = value;
                    this.RaisePropertyChanged("CapitalReductionEGRULDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string CapitalReductionGRN {
            get {
                return this.CapitalReductionGRNField;
            }
            set {
                if ((object.ReferenceEquals(this.CapitalReductionGRNField, value) != true)) {
                    this.CapitalReductionGRNField = value;
                    this.RaisePropertyChanged("CapitalReductionGRN");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string CapitalReductionTypeName {
            get {
                return this.CapitalReductionTypeNameField;
            }
            set {
                if ((object.ReferenceEquals(this.CapitalReductionTypeNameField, value) != true)) {
                    this.CapitalReductionTypeNameField = value;
                    this.RaisePropertyChanged("CapitalReductionTypeName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public decimal CapitalSize {
            get {
                return this.CapitalSizeField;
            }
            set {
                if ((this.CapitalSizeField.Equals(value) != true)) {
                    this.CapitalSizeField = value;
                    this.RaisePropertyChanged("CapitalSize");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string CapitalType {
            get {
                return this.CapitalTypeField;
            }
            set {
                if ((object.ReferenceEquals(this.CapitalTypeField, value) != true)) {
                    this.CapitalTypeField = value;
                    this.RaisePropertyChanged("CapitalType");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.Certificate[] Certificates {
            get {
                return this.CertificatesField;
            }
            set {
                if ((object.ReferenceEquals(this.CertificatesField, value) != true)) {
                    this.CertificatesField = value;
                    this.RaisePropertyChanged("Certificates");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.DeadNote[] DeadNotes {
            get {
                return this.DeadNotesField;
            }
            set {
                if ((object.ReferenceEquals(this.DeadNotesField, value) != true)) {
                    this.DeadNotesField = value;
                    this.RaisePropertyChanged("DeadNotes");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.DiscontinuanceUL Discontinuance {
            get {
                return this.DiscontinuanceField;
            }
            set {
                if ((object.ReferenceEquals(this.DiscontinuanceField, value) != true)) {
                    this.DiscontinuanceField = value;
                    this.RaisePropertyChanged("Discontinuance");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ExceptionMessage {
            get {
                return this.ExceptionMessageField;
            }
            set {
                if ((object.ReferenceEquals(this.ExceptionMessageField, value) != true)) {
                    this.ExceptionMessageField = value;
                    this.RaisePropertyChanged("ExceptionMessage");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime FSSEGRIPDate {
            get {
                return this.FSSEGRIPDateField;
            }
            set {
                if ((this.FSSEGRIPDateField.Equals(value) != true)) {
                    this.FSSEGRIPDateField = value;
                    this.RaisePropertyChanged("FSSEGRIPDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime FSSEndRegistrationDate {
            get {
                return this.FSSEndRegistrationDateField;
            }
            set {
                if ((this.FSSEndRegistrationDateField.Equals(value) != true)) {
                    this.FSSEndRegistrationDateField = value;
                    this.RaisePropertyChanged("FSSEndRegistrationDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string FSSGRN {
            get {
                return this.FSSGRNField;
            }
            set {
                if ((object.ReferenceEquals(this.FSSGRNField, value) != true)) {
                    this.FSSGRNField = value;
                    this.RaisePropertyChanged("FSSGRN");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string FSSRegNum {
            get {
                return this.FSSRegNumField;
            }
            set {
                if ((object.ReferenceEquals(this.FSSRegNumField, value) != true)) {
                    this.FSSRegNumField = value;
                    this.RaisePropertyChanged("FSSRegNum");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string FSSRegOrganCode {
            get {
                return this.FSSRegOrganCodeField;
            }
            set {
                if ((object.ReferenceEquals(this.FSSRegOrganCodeField, value) != true)) {
                    this.FSSRegOrganCodeField = value;
                    this.RaisePropertyChanged("FSSRegOrganCode");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string FSSRegOrganName {
            get {
                return this.FSSRegOrganNameField;
            }
            set {
                if ((object.ReferenceEquals(this.FSSRegOrganNameField, value) != true)) {
                    this.FSSRegOrganNameField = value;
                    this.RaisePropertyChanged("FSSRegOrganName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime FSSRegistrationDate {
            get {
                return this.FSSRegistrationDateField;
            }
            set {
                if ((this.FSSRegistrationDateField.Equals(value) != true)) {
                    this.FSSRegistrationDateField = value;
                    this.RaisePropertyChanged("FSSRegistrationDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.Filial[] Filials {
            get {
                return this.FilialsField;
            }
            set {
                if ((object.ReferenceEquals(this.FilialsField, value) != true)) {
                    this.FilialsField = value;
                    this.RaisePropertyChanged("Filials");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string FirmName {
            get {
                return this.FirmNameField;
            }
            set {
                if ((object.ReferenceEquals(this.FirmNameField, value) != true)) {
                    this.FirmNameField = value;
                    this.RaisePropertyChanged("FirmName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime FoundationDate {
            get {
                return this.FoundationDateField;
            }
            set {
                if ((this.FoundationDateField.Equals(value) != true)) {
                    this.FoundationDateField = value;
                    this.RaisePropertyChanged("FoundationDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string FoundationOGRN {
            get {
                return this.FoundationOGRNField;
            }
            set {
                if ((object.ReferenceEquals(this.FoundationOGRNField, value) != true)) {
                    this.FoundationOGRNField = value;
                    this.RaisePropertyChanged("FoundationOGRN");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string FoundationRegNum {
            get {
                return this.FoundationRegNumField;
            }
            set {
                if ((object.ReferenceEquals(this.FoundationRegNumField, value) != true)) {
                    this.FoundationRegNumField = value;
                    this.RaisePropertyChanged("FoundationRegNum");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string FoundationRegOrgan {
            get {
                return this.FoundationRegOrganField;
            }
            set {
                if ((object.ReferenceEquals(this.FoundationRegOrganField, value) != true)) {
                    this.FoundationRegOrganField = value;
                    this.RaisePropertyChanged("FoundationRegOrgan");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string FoundationType {
            get {
                return this.FoundationTypeField;
            }
            set {
                if ((object.ReferenceEquals(this.FoundationTypeField, value) != true)) {
                    this.FoundationTypeField = value;
                    this.RaisePropertyChanged("FoundationType");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.Founders Founders {
            get {
                return this.FoundersField;
            }
            set {
                if ((object.ReferenceEquals(this.FoundersField, value) != true)) {
                    this.FoundersField = value;
                    this.RaisePropertyChanged("Founders");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string FullName {
            get {
                return this.FullNameField;
            }
            set {
                if ((object.ReferenceEquals(this.FullNameField, value) != true)) {
                    this.FullNameField = value;
                    this.RaisePropertyChanged("FullName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string INN {
            get {
                return this.INNField;
            }
            set {
                if ((object.ReferenceEquals(this.INNField, value) != true)) {
                    this.INNField = value;
                    this.RaisePropertyChanged("INN");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IsAddressDataAvailable {
            get {
                return this.IsAddressDataAvailableField;
            }
            set {
                if ((this.IsAddressDataAvailableField.Equals(value) != true)) {
                    this.IsAddressDataAvailableField = value;
                    this.RaisePropertyChanged("IsAddressDataAvailable");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IsCapitalDataAvailable {
            get {
                return this.IsCapitalDataAvailableField;
            }
            set {
                if ((this.IsCapitalDataAvailableField.Equals(value) != true)) {
                    this.IsCapitalDataAvailableField = value;
                    this.RaisePropertyChanged("IsCapitalDataAvailable");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IsCapitalReductionDataAvailable {
            get {
                return this.IsCapitalReductionDataAvailableField;
            }
            set {
                if ((this.IsCapitalReductionDataAvailableField.Equals(value) != true)) {
                    this.IsCapitalReductionDataAvailableField = value;
                    this.RaisePropertyChanged("IsCapitalReductionDataAvailable");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IsFSSDataAvailable {
            get {
                return this.IsFSSDataAvailableField;
            }
            set {
                if ((this.IsFSSDataAvailableField.Equals(value) != true)) {
                    this.IsFSSDataAvailableField = value;
                    this.RaisePropertyChanged("IsFSSDataAvailable");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IsFoundationDataAvailable {
            get {
                return this.IsFoundationDataAvailableField;
            }
            set {
                if ((this.IsFoundationDataAvailableField.Equals(value) != true)) {
                    this.IsFoundationDataAvailableField = value;
                    this.RaisePropertyChanged("IsFoundationDataAvailable");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IsNameDataAvailable {
            get {
                return this.IsNameDataAvailableField;
            }
            set {
                if ((this.IsNameDataAvailableField.Equals(value) != true)) {
                    this.IsNameDataAvailableField = value;
                    this.RaisePropertyChanged("IsNameDataAvailable");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IsOOOPartDataAvailable {
            get {
                return this.IsOOOPartDataAvailableField;
            }
            set {
                if ((this.IsOOOPartDataAvailableField.Equals(value) != true)) {
                    this.IsOOOPartDataAvailableField = value;
                    this.RaisePropertyChanged("IsOOOPartDataAvailable");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IsPFDataAvailable {
            get {
                return this.IsPFDataAvailableField;
            }
            set {
                if ((this.IsPFDataAvailableField.Equals(value) != true)) {
                    this.IsPFDataAvailableField = value;
                    this.RaisePropertyChanged("IsPFDataAvailable");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IsReestrDataAvailable {
            get {
                return this.IsReestrDataAvailableField;
            }
            set {
                if ((this.IsReestrDataAvailableField.Equals(value) != true)) {
                    this.IsReestrDataAvailableField = value;
                    this.RaisePropertyChanged("IsReestrDataAvailable");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IsStatusDataAvailable {
            get {
                return this.IsStatusDataAvailableField;
            }
            set {
                if ((this.IsStatusDataAvailableField.Equals(value) != true)) {
                    this.IsStatusDataAvailableField = value;
                    this.RaisePropertyChanged("IsStatusDataAvailable");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IsULRecordDataAvailable {
            get {
                return this.IsULRecordDataAvailableField;
            }
            set {
                if ((this.IsULRecordDataAvailableField.Equals(value) != true)) {
                    this.IsULRecordDataAvailableField = value;
                    this.RaisePropertyChanged("IsULRecordDataAvailable");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime LastRefreshDate {
            get {
                return this.LastRefreshDateField;
            }
            set {
                if ((this.LastRefreshDateField.Equals(value) != true)) {
                    this.LastRefreshDateField = value;
                    this.RaisePropertyChanged("LastRefreshDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.Licence[] Licences {
            get {
                return this.LicencesField;
            }
            set {
                if ((object.ReferenceEquals(this.LicencesField, value) != true)) {
                    this.LicencesField = value;
                    this.RaisePropertyChanged("Licences");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.Note[] Notes {
            get {
                return this.NotesField;
            }
            set {
                if ((object.ReferenceEquals(this.NotesField, value) != true)) {
                    this.NotesField = value;
                    this.RaisePropertyChanged("Notes");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string OGRN {
            get {
                return this.OGRNField;
            }
            set {
                if ((object.ReferenceEquals(this.OGRNField, value) != true)) {
                    this.OGRNField = value;
                    this.RaisePropertyChanged("OGRN");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.OKVD[] OKVD {
            get {
                return this.OKVDField;
            }
            set {
                if ((object.ReferenceEquals(this.OKVDField, value) != true)) {
                    this.OKVDField = value;
                    this.RaisePropertyChanged("OKVD");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.CapitalPart OOOCapitalPart {
            get {
                return this.OOOCapitalPartField;
            }
            set {
                if ((object.ReferenceEquals(this.OOOCapitalPartField, value) != true)) {
                    this.OOOCapitalPartField = value;
                    this.RaisePropertyChanged("OOOCapitalPart");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime OOOCapitalPartEGRULDate {
            get {
                return this.OOOCapitalPartEGRULDateField;
            }
            set {
                if ((this.OOOCapitalPartEGRULDateField.Equals(value) != true)) {
                    this.OOOCapitalPartEGRULDateField = value;
                    this.RaisePropertyChanged("OOOCapitalPartEGRULDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string OOOCapitalPartGRN {
            get {
                return this.OOOCapitalPartGRNField;
            }
            set {
                if ((object.ReferenceEquals(this.OOOCapitalPartGRNField, value) != true)) {
                    this.OOOCapitalPartGRNField = value;
                    this.RaisePropertyChanged("OOOCapitalPartGRN");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string OPF {
            get {
                return this.OPFField;
            }
            set {
                if ((object.ReferenceEquals(this.OPFField, value) != true)) {
                    this.OPFField = value;
                    this.RaisePropertyChanged("OPF");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime PFRecordEGRIPDate {
            get {
                return this.PFRecordEGRIPDateField;
            }
            set {
                if ((this.PFRecordEGRIPDateField.Equals(value) != true)) {
                    this.PFRecordEGRIPDateField = value;
                    this.RaisePropertyChanged("PFRecordEGRIPDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime PFRecordEndDate {
            get {
                return this.PFRecordEndDateField;
            }
            set {
                if ((this.PFRecordEndDateField.Equals(value) != true)) {
                    this.PFRecordEndDateField = value;
                    this.RaisePropertyChanged("PFRecordEndDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string PFRecordGRN {
            get {
                return this.PFRecordGRNField;
            }
            set {
                if ((object.ReferenceEquals(this.PFRecordGRNField, value) != true)) {
                    this.PFRecordGRNField = value;
                    this.RaisePropertyChanged("PFRecordGRN");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string PFRecordRegNumber {
            get {
                return this.PFRecordRegNumberField;
            }
            set {
                if ((object.ReferenceEquals(this.PFRecordRegNumberField, value) != true)) {
                    this.PFRecordRegNumberField = value;
                    this.RaisePropertyChanged("PFRecordRegNumber");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string PFRecordRegOrganCode {
            get {
                return this.PFRecordRegOrganCodeField;
            }
            set {
                if ((object.ReferenceEquals(this.PFRecordRegOrganCodeField, value) != true)) {
                    this.PFRecordRegOrganCodeField = value;
                    this.RaisePropertyChanged("PFRecordRegOrganCode");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string PFRecordRegOrganName {
            get {
                return this.PFRecordRegOrganNameField;
            }
            set {
                if ((object.ReferenceEquals(this.PFRecordRegOrganNameField, value) != true)) {
                    this.PFRecordRegOrganNameField = value;
                    this.RaisePropertyChanged("PFRecordRegOrganName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime PFRecordStartDate {
            get {
                return this.PFRecordStartDateField;
            }
            set {
                if ((this.PFRecordStartDateField.Equals(value) != true)) {
                    this.PFRecordStartDateField = value;
                    this.RaisePropertyChanged("PFRecordStartDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime ReestrEGRULDate {
            get {
                return this.ReestrEGRULDateField;
            }
            set {
                if ((this.ReestrEGRULDateField.Equals(value) != true)) {
                    this.ReestrEGRULDateField = value;
                    this.RaisePropertyChanged("ReestrEGRULDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ReestrFullName {
            get {
                return this.ReestrFullNameField;
            }
            set {
                if ((object.ReferenceEquals(this.ReestrFullNameField, value) != true)) {
                    this.ReestrFullNameField = value;
                    this.RaisePropertyChanged("ReestrFullName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ReestrGRN {
            get {
                return this.ReestrGRNField;
            }
            set {
                if ((object.ReferenceEquals(this.ReestrGRNField, value) != true)) {
                    this.ReestrGRNField = value;
                    this.RaisePropertyChanged("ReestrGRN");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ReestrINN {
            get {
                return this.ReestrINNField;
            }
            set {
                if ((object.ReferenceEquals(this.ReestrINNField, value) != true)) {
                    this.ReestrINNField = value;
                    this.RaisePropertyChanged("ReestrINN");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ReestrOGRN {
            get {
                return this.ReestrOGRNField;
            }
            set {
                if ((object.ReferenceEquals(this.ReestrOGRNField, value) != true)) {
                    this.ReestrOGRNField = value;
                    this.RaisePropertyChanged("ReestrOGRN");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string RegOrgan {
            get {
                return this.RegOrganField;
            }
            set {
                if ((object.ReferenceEquals(this.RegOrganField, value) != true)) {
                    this.RegOrganField = value;
                    this.RaisePropertyChanged("RegOrgan");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.Representation Representation {
            get {
                return this.RepresentationField;
            }
            set {
                if ((object.ReferenceEquals(this.RepresentationField, value) != true)) {
                    this.RepresentationField = value;
                    this.RaisePropertyChanged("Representation");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ShortName {
            get {
                return this.ShortNameField;
            }
            set {
                if ((object.ReferenceEquals(this.ShortNameField, value) != true)) {
                    this.ShortNameField = value;
                    this.RaisePropertyChanged("ShortName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Status {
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime StatusEGRULDate {
            get {
                return this.StatusEGRULDateField;
            }
            set {
                if ((this.StatusEGRULDateField.Equals(value) != true)) {
                    this.StatusEGRULDateField = value;
                    this.RaisePropertyChanged("StatusEGRULDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string StatusGRN {
            get {
                return this.StatusGRNField;
            }
            set {
                if ((object.ReferenceEquals(this.StatusGRNField, value) != true)) {
                    this.StatusGRNField = value;
                    this.RaisePropertyChanged("StatusGRN");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string StatusRegOrganCode {
            get {
                return this.StatusRegOrganCodeField;
            }
            set {
                if ((object.ReferenceEquals(this.StatusRegOrganCodeField, value) != true)) {
                    this.StatusRegOrganCodeField = value;
                    this.RaisePropertyChanged("StatusRegOrganCode");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string StatusRegOrganName {
            get {
                return this.StatusRegOrganNameField;
            }
            set {
                if ((object.ReferenceEquals(this.StatusRegOrganNameField, value) != true)) {
                    this.StatusRegOrganNameField = value;
                    this.RaisePropertyChanged("StatusRegOrganName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.Successiion Succession {
            get {
                return this.SuccessionField;
            }
            set {
                if ((object.ReferenceEquals(this.SuccessionField, value) != true)) {
                    this.SuccessionField = value;
                    this.RaisePropertyChanged("Succession");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime ULRecordEGRIPDate {
            get {
                return this.ULRecordEGRIPDateField;
            }
            set {
                if ((this.ULRecordEGRIPDateField.Equals(value) != true)) {
                    this.ULRecordEGRIPDateField = value;
                    this.RaisePropertyChanged("ULRecordEGRIPDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ULRecordGRN {
            get {
                return this.ULRecordGRNField;
            }
            set {
                if ((object.ReferenceEquals(this.ULRecordGRNField, value) != true)) {
                    this.ULRecordGRNField = value;
                    this.RaisePropertyChanged("ULRecordGRN");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ULRecordINN {
            get {
                return this.ULRecordINNField;
            }
            set {
                if ((object.ReferenceEquals(this.ULRecordINNField, value) != true)) {
                    this.ULRecordINNField = value;
                    this.RaisePropertyChanged("ULRecordINN");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ULRecordKPP {
            get {
                return this.ULRecordKPPField;
            }
            set {
                if ((object.ReferenceEquals(this.ULRecordKPPField, value) != true)) {
                    this.ULRecordKPPField = value;
                    this.RaisePropertyChanged("ULRecordKPP");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ULRecordRegOrganCode {
            get {
                return this.ULRecordRegOrganCodeField;
            }
            set {
                if ((object.ReferenceEquals(this.ULRecordRegOrganCodeField, value) != true)) {
                    this.ULRecordRegOrganCodeField = value;
                    this.RaisePropertyChanged("ULRecordRegOrganCode");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ULRecordRegOrganName {
            get {
                return this.ULRecordRegOrganNameField;
            }
            set {
                if ((object.ReferenceEquals(this.ULRecordRegOrganNameField, value) != true)) {
                    this.ULRecordRegOrganNameField = value;
                    this.RaisePropertyChanged("ULRecordRegOrganName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime ULRecordStartDate {
            get {
                return this.ULRecordStartDateField;
            }
            set {
                if ((this.ULRecordStartDateField.Equals(value) != true)) {
                    this.ULRecordStartDateField = value;
                    this.RaisePropertyChanged("ULRecordStartDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime UlRecordEndDate {
            get {
                return this.UlRecordEndDateField;
            }
            set {
                if ((this.UlRecordEndDateField.Equals(value) != true)) {
                    this.UlRecordEndDateField = value;
                    this.RaisePropertyChanged("UlRecordEndDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int Version {
            get {
                return this.VersionField;
            }
            set {
                if ((this.VersionField.Equals(value) != true)) {
                    this.VersionField = value;
                    this.RaisePropertyChanged("Version");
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
