using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.Serialization;
using System.ServiceModel;

namespace OBVEVO.CaseBook.CaseBook {
    [GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [SerializableAttribute()]
    [DebuggerStepThroughAttribute()]
    [DataContractAttribute(Name="FullULInfoV2", Namespace="")]
    public class FullULInfoV2 : object, IExtensibleDataObject, INotifyPropertyChanged {
        [NonSerialized()]
        private ExtensionDataObject extensionDataField;
        [OptionalFieldAttribute()]
        private System.DateTime ActualizationDateField;
        [OptionalFieldAttribute()]
        private string AddressField;
        [OptionalFieldAttribute()]
        private string AddressCityCodeField;
        [OptionalFieldAttribute()]
        private FNSAddress AddressDetailsField;
        [OptionalFieldAttribute()]
        private System.DateTime AddressEGRIPDateField;
        [OptionalFieldAttribute()]
        private string AddressGRNField;
        [OptionalFieldAttribute()]
        private System.DateTime CapitalEGRULDateField;
        [OptionalFieldAttribute()]
        private string CapitalGRNField;
        [OptionalFieldAttribute()]
        private decimal CapitalReductionAmountField;
        [OptionalFieldAttribute()]
        private System.DateTime CapitalReductionDecisionDateField;
        [OptionalFieldAttribute()]
        private System.DateTime CapitalReductionEGRULDateField;
        [OptionalFieldAttribute()]
        private string CapitalReductionGRNField;
        [OptionalFieldAttribute()]
        private string CapitalReductionTypeNameField;
        [OptionalFieldAttribute()]
        private decimal CapitalSizeField;
        [OptionalFieldAttribute()]
        private string CapitalTypeField;
        [OptionalFieldAttribute()]
        private Certificate[] CertificatesField;
        [OptionalFieldAttribute()]
        private DeadNote[] DeadNotesField;
        [OptionalFieldAttribute()]
        private DiscontinuanceUL DiscontinuanceField;
        [OptionalFieldAttribute()]
        private string ExceptionMessageField;
        [OptionalFieldAttribute()]
        private System.DateTime FSSEGRIPDateField;
        [OptionalFieldAttribute()]
        private System.DateTime FSSEndRegistrationDateField;
        [OptionalFieldAttribute()]
        private string FSSGRNField;
        [OptionalFieldAttribute()]
        private string FSSRegNumField;
        [OptionalFieldAttribute()]
        private string FSSRegOrganCodeField;
        [OptionalFieldAttribute()]
        private string FSSRegOrganNameField;
        [OptionalFieldAttribute()]
        private System.DateTime FSSRegistrationDateField;
        [OptionalFieldAttribute()]
        private Filial[] FilialsField;
        [OptionalFieldAttribute()]
        private string FirmNameField;
        [OptionalFieldAttribute()]
        private System.DateTime FoundationDateField;
        [OptionalFieldAttribute()]
        private string FoundationOGRNField;
        [OptionalFieldAttribute()]
        private string FoundationRegNumField;
        [OptionalFieldAttribute()]
        private string FoundationRegOrganField;
        [OptionalFieldAttribute()]
        private string FoundationTypeField;
        [OptionalFieldAttribute()]
        private Founders FoundersField;
        [OptionalFieldAttribute()]
        private string FullNameField;
        [OptionalFieldAttribute()]
        private string INNField;
        [OptionalFieldAttribute()]
        private bool IsAddressDataAvailableField;
        [OptionalFieldAttribute()]
        private bool IsCapitalDataAvailableField;
        [OptionalFieldAttribute()]
        private bool IsCapitalReductionDataAvailableField;
        [OptionalFieldAttribute()]
        private bool IsFSSDataAvailableField;
        [OptionalFieldAttribute()]
        private bool IsFoundationDataAvailableField;
        [OptionalFieldAttribute()]
        private bool IsNameDataAvailableField;
        [OptionalFieldAttribute()]
        private bool IsOOOPartDataAvailableField;
        [OptionalFieldAttribute()]
        private bool IsPFDataAvailableField;
        [OptionalFieldAttribute()]
        private bool IsReestrDataAvailableField;
        [OptionalFieldAttribute()]
        private bool IsStatusDataAvailableField;
        [OptionalFieldAttribute()]
        private bool IsULRecordDataAvailableField;
        [OptionalFieldAttribute()]
        private System.DateTime LastRefreshDateField;
        [OptionalFieldAttribute()]
        private Licence[] LicencesField;
        [OptionalFieldAttribute()]
        private Note[] NotesField;
        [OptionalFieldAttribute()]
        private string OGRNField;
        [OptionalFieldAttribute()]
        private OKVD[] OKVDField;
        [OptionalFieldAttribute()]
        private CapitalPart OOOCapitalPartField;
        [OptionalFieldAttribute()]
        private System.DateTime OOOCapitalPartEGRULDateField;
        [OptionalFieldAttribute()]
        private string OOOCapitalPartGRNField;
        [OptionalFieldAttribute()]
        private string OPFField;
        [OptionalFieldAttribute()]
        private System.DateTime PFRecordEGRIPDateField;
        [OptionalFieldAttribute()]
        private System.DateTime PFRecordEndDateField;
        [OptionalFieldAttribute()]
        private string PFRecordGRNField;
        [OptionalFieldAttribute()]
        private string PFRecordRegNumberField;
        [OptionalFieldAttribute()]
        private string PFRecordRegOrganCodeField;
        [OptionalFieldAttribute()]
        private string PFRecordRegOrganNameField;
        [OptionalFieldAttribute()]
        private System.DateTime PFRecordStartDateField;
        [OptionalFieldAttribute()]
        private System.DateTime ReestrEGRULDateField;
        [OptionalFieldAttribute()]
        private string ReestrFullNameField;
        [OptionalFieldAttribute()]
        private string ReestrGRNField;
        [OptionalFieldAttribute()]
        private string ReestrINNField;
        [OptionalFieldAttribute()]
        private string ReestrOGRNField;
        [OptionalFieldAttribute()]
        private string RegOrganField;
        [OptionalFieldAttribute()]
        private Representation RepresentationField;
        [OptionalFieldAttribute()]
        private string ShortNameField;
        [OptionalFieldAttribute()]
        private string StatusField;
        [OptionalFieldAttribute()]
        private System.DateTime StatusEGRULDateField;
        [OptionalFieldAttribute()]
        private string StatusGRNField;
        [OptionalFieldAttribute()]
        private string StatusRegOrganCodeField;
        [OptionalFieldAttribute()]
        private string StatusRegOrganNameField;
        [OptionalFieldAttribute()]
        private Successiion SuccessionField;
        [OptionalFieldAttribute()]
        private System.DateTime ULRecordEGRIPDateField;
        [OptionalFieldAttribute()]
        private string ULRecordGRNField;
        [OptionalFieldAttribute()]
        private string ULRecordINNField;
        [OptionalFieldAttribute()]
        private string ULRecordKPPField;
        [OptionalFieldAttribute()]
        private string ULRecordRegOrganCodeField;
        [OptionalFieldAttribute()]
        private string ULRecordRegOrganNameField;
        [OptionalFieldAttribute()]
        private System.DateTime ULRecordStartDateField;
        [OptionalFieldAttribute()]
        private System.DateTime UlRecordEndDateField;
        [OptionalFieldAttribute()]
        private int VersionField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
        public FNSAddress AddressDetails {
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
        public Certificate[] Certificates {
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
        
        [DataMemberAttribute()]
        public DeadNote[] DeadNotes {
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
        
        [DataMemberAttribute()]
        public DiscontinuanceUL Discontinuance {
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
        public Filial[] Filials {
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
        public Founders Founders {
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
        public Licence[] Licences {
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
        
        [DataMemberAttribute()]
        public Note[] Notes {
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
        public OKVD[] OKVD {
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
        
        [DataMemberAttribute()]
        public CapitalPart OOOCapitalPart {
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
        public Representation Representation {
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
        
        [DataMemberAttribute()]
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

        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
        public Successiion Succession {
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        [DataMemberAttribute()]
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
        
        public event PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
