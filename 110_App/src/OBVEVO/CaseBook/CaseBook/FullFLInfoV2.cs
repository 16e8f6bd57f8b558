namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="FullFLInfoV2", Namespace="")]
    [System.SerializableAttribute()]
    public partial class FullFLInfoV2 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string AddressCityCodeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime AddressEGRIPDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string AddressGRNField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string AddressWithoutPersonalDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime BirthDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string BirthPlaceField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.Certificate[] CertificatesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime CitizenshipEGRIPDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string CitizenshipGRNIPField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string CitizenshipOKCMField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string CitizenshipTypeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.DeadNote[] DeadNotesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ExceptionMessageField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.FIO FIOLatField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.FIO FIORusField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime FLEGRULDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime FSSEGRIPDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime FSSEndRegistrationDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string FSSGRNIPField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string FSSRegNumField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string FSSRegOrganCodeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string FSSRegOrganNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime FSSRegistrationDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string FullNameFLField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string INNField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime IPRecordEGRIPDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime IPRecordEndDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string IPRecordGRNIPField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string IPRecordRegOrganCodeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string IPRecordRegOrganNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime IPRecordStartDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime IPRegDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime IPRegEGRIPDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string IPRegNumberField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string IPRegOGRNIPField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string IPRegRegOrganField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime InFLEGRIPDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string InFLGRNIPField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.MainDocument InFLMainDocumentField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime InFLMainDocumentPeriodField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IsAddressDataAvailableField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IsCitizenshipDataAvailableField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IsFLDataAvailableField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IsFSSDataAvailableField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IsIPRecordDataAvailableField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IsIPRegDataAvailableField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IsInFLSDataAvailableField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IsKFHSDataAvailableField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IsKFHSuccessorDataAvailableField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IsMainDocumentDataAvailableField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IsPFDataAvailableField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IsStatusDataAvailableField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime KFHEGRIPDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string KFHFullNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string KFHGRNIPField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string KFHINNField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string KFHOGRNField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime KFHSuccessorEGRIPDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string KFHSuccessorGRNIPField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string KFHSuccessorINNField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string KFHSuccessorNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string KFHSuccessorOGRNField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime LastRefreshDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.Licence[] LicencesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.MainDocument MainDocumentField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime MainDocumentEGRIPDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string MainDocumentGRNField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.Note[] NotesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string OGRNField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.OKVD[] OKVDField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime PFRecordEGRIPDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime PFRecordEndDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string PFRecordGRNIPField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string PFRecordRegNumberField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string PFRecordRegOrganCodeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string PFRecordRegOrganNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime PFRecordStartDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string RegOrganField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string StatusField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime StatusEGRIPDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string StatusGRNField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string StatusRegOrganCodeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string StatusRegOrganNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int VersionField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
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
        public string AddressWithoutPersonalData {
            get {
                return this.AddressWithoutPersonalDataField;
            }
            set {
                if ((object.ReferenceEquals(this.AddressWithoutPersonalDataField, value) != true)) {
                    this.AddressWithoutPersonalDataField = value;
                    this.RaisePropertyChanged("AddressWithoutPersonalData");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime BirthDate {
            get {
                return this.BirthDateField;
            }
            set {
                if ((this.BirthDateField.Equals(value) != true)) {
                    this.BirthDateField = value;
                    this.RaisePropertyChanged("BirthDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string BirthPlace {
            get {
                return this.BirthPlaceField;
            }
            set {
                if ((object.ReferenceEquals(this.BirthPlaceField, value) != true)) {
                    this.BirthPlaceField = value;
                    this.RaisePropertyChanged("BirthPlace");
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
        public System.DateTime CitizenshipEGRIPDate {
            get {
                return this.CitizenshipEGRIPDateField;
            }
            set {
                if ((this.CitizenshipEGRIPDateField.Equals(value) != true)) {
                    this.CitizenshipEGRIPDateField = value;
                    this.RaisePropertyChanged("CitizenshipEGRIPDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string CitizenshipGRNIP {
            get {
                return this.CitizenshipGRNIPField;
            }
            set {
                if ((object.ReferenceEquals(this.CitizenshipGRNIPField, value) != true)) {
                    this.CitizenshipGRNIPField = value;
                    this.RaisePropertyChanged("CitizenshipGRNIP");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string CitizenshipOKCM {
            get {
                return this.CitizenshipOKCMField;
            }
            set {
                if ((object.ReferenceEquals(this.CitizenshipOKCMField, value) != true)) {
                    this.CitizenshipOKCMField = value;
                    this.RaisePropertyChanged("CitizenshipOKCM");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string CitizenshipType {
            get {
                return this.CitizenshipTypeField;
            }
            set {
                if ((object.ReferenceEquals(this.CitizenshipTypeField, value) != true)) {
                    this.CitizenshipTypeField = value;
                    this.RaisePropertyChanged("CitizenshipType");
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
        public OBVEVO.CaseBook.CaseBook.FIO FIOLat {
            get {
                return this.FIOLatField;
            }
            set {
                if ((object.ReferenceEquals(this.FIOLatField, value) != true)) {
                    this.FIOLatField = value;
                    this.RaisePropertyChanged("FIOLat");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.FIO FIORus {
            get {
                return this.FIORusField;
            }
            set {
                if ((object.ReferenceEquals(this.FIORusField, value) != true)) {
                    this.FIORusField = value;
                    this.RaisePropertyChanged("FIORus");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime FLEGRULDate {
            get {
                return this.FLEGRULDateField;
            }
            set {
                if ((this.FLEGRULDateField.Equals(value) != true)) {
                    this.FLEGRULDateField = value;
                    this.RaisePropertyChanged("FLEGRULDate");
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
        public string FSSGRNIP {
            get {
                return this.FSSGRNIPField;
            }
            set {
                if ((object.ReferenceEquals(this.FSSGRNIPField, value) != true)) {
                    this.FSSGRNIPField = value;
                    this.RaisePropertyChanged("FSSGRNIP");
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
        public string FullNameFL {
            get {
                return this.FullNameFLField;
            }
            set {
                if ((object.ReferenceEquals(this.FullNameFLField, value) != true)) {
                    this.FullNameFLField = value;
                    this.RaisePropertyChanged("FullNameFL");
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
        public System.DateTime IPRecordEGRIPDate {
            get {
                return this.IPRecordEGRIPDateField;
            }
            set {
                if ((this.IPRecordEGRIPDateField.Equals(value) != true)) {
                    this.IPRecordEGRIPDateField = value;
                    this.RaisePropertyChanged("IPRecordEGRIPDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime IPRecordEndDate {
            get {
                return this.IPRecordEndDateField;
            }
            set {
                if ((this.IPRecordEndDateField.Equals(value) != true)) {
                    this.IPRecordEndDateField = value;
                    this.RaisePropertyChanged("IPRecordEndDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string IPRecordGRNIP {
            get {
                return this.IPRecordGRNIPField;
            }
            set {
                if ((object.ReferenceEquals(this.IPRecordGRNIPField, value) != true)) {
                    this.IPRecordGRNIPField = value;
                    this.RaisePropertyChanged("IPRecordGRNIP");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string IPRecordRegOrganCode {
            get {
                return this.IPRecordRegOrganCodeField;
            }
            set {
                if ((object.ReferenceEquals(this.IPRecordRegOrganCodeField, value) != true)) {
                    this.IPRecordRegOrganCodeField = value;
                    this.RaisePropertyChanged("IPRecordRegOrganCode");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string IPRecordRegOrganName {
            get {
                return this.IPRecordRegOrganNameField;
            }
            set {
                if ((object.ReferenceEquals(this.IPRecordRegOrganNameField, value) != true)) {
                    this.IPRecordRegOrganNameField = value;
                    this.RaisePropertyChanged("IPRecordRegOrganName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime IPRecordStartDate {
            get {
                return this.IPRecordStartDateField;
            }
            set {
                if ((this.IPRecordStartDateField.Equals(value) != true)) {
                    this.IPRecordStartDateField = value;
                    this.RaisePropertyChanged("IPRecordStartDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime IPRegDate {
            get {
                return this.IPRegDateField;
            }
            set {
                if ((this.IPRegDateField.Equals(value) != true)) {
                    this.IPRegDateField = value;
                    this.RaisePropertyChanged("IPRegDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime IPRegEGRIPDate {
            get {
                return this.IPRegEGRIPDateField;
            }
            set {
                if ((this.IPRegEGRIPDateField.Equals(value) != true)) {
                    this.IPRegEGRIPDateField = value;
                    this.RaisePropertyChanged("IPRegEGRIPDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string IPRegNumber {
            get {
                return this.IPRegNumberField;
            }
            set {
                if ((object.ReferenceEquals(this.IPRegNumberField, value) != true)) {
                    this.IPRegNumberField = value;
                    this.RaisePropertyChanged("IPRegNumber");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string IPRegOGRNIP {
            get {
                return this.IPRegOGRNIPField;
            }
            set {
                if ((object.ReferenceEquals(this.IPRegOGRNIPField, value) != true)) {
                    this.IPRegOGRNIPField = value;
                    this.RaisePropertyChanged("IPRegOGRNIP");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string IPRegRegOrgan {
            get {
                return this.IPRegRegOrganField;
            }
            set {
                if ((object.ReferenceEquals(this.IPRegRegOrganField, value) != true)) {
                    this.IPRegRegOrganField = value;
                    this.RaisePropertyChanged("IPRegRegOrgan");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime InFLEGRIPDate {
            get {
                return this.InFLEGRIPDateField;
            }
            set {
                if ((this.InFLEGRIPDateField.Equals(value) != true)) {
                    this.InFLEGRIPDateField = value;
                    this.RaisePropertyChanged("InFLEGRIPDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string InFLGRNIP {
            get {
                return this.InFLGRNIPField;
            }
            set {
                if ((object.ReferenceEquals(this.InFLGRNIPField, value) != true)) {
                    this.InFLGRNIPField = value;
                    this.RaisePropertyChanged("InFLGRNIP");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.MainDocument InFLMainDocument {
            get {
                return this.InFLMainDocumentField;
            }
            set {
                if ((object.ReferenceEquals(this.InFLMainDocumentField, value) != true)) {
                    this.InFLMainDocumentField = value;
                    this.RaisePropertyChanged("InFLMainDocument");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime InFLMainDocumentPeriod {
            get {
                return this.InFLMainDocumentPeriodField;
            }
            set {
                if ((this.InFLMainDocumentPeriodField.Equals(value) != true)) {
                    this.InFLMainDocumentPeriodField = value;
                    this.RaisePropertyChanged("InFLMainDocumentPeriod");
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
        public bool IsCitizenshipDataAvailable {
            get {
                return this.IsCitizenshipDataAvailableField;
            }
            set {
                if ((this.IsCitizenshipDataAvailableField.Equals(value) != true)) {
                    this.IsCitizenshipDataAvailableField = value;
                    this.RaisePropertyChanged("IsCitizenshipDataAvailable");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IsFLDataAvailable {
            get {
                return this.IsFLDataAvailableField;
            }
            set {
                if ((this.IsFLDataAvailableField.Equals(value) != true)) {
                    this.IsFLDataAvailableField = value;
                    this.RaisePropertyChanged("IsFLDataAvailable");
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
        public bool IsIPRecordDataAvailable {
            get {
                return this.IsIPRecordDataAvailableField;
            }
            set {
                if ((this.IsIPRecordDataAvailableField.Equals(value) != true)) {
                    this.IsIPRecordDataAvailableField = value;
                    this.RaisePropertyChanged("IsIPRecordDataAvailable");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IsIPRegDataAvailable {
            get {
                return this.IsIPRegDataAvailableField;
            }
            set {
                if ((this.IsIPRegDataAvailableField.Equals(value) != true)) {
                    this.IsIPRegDataAvailableField = value;
                    this.RaisePropertyChanged("IsIPRegDataAvailable");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IsInFLSDataAvailable {
            get {
                return this.IsInFLSDataAvailableField;
            }
            set {
                if ((this.IsInFLSDataAvailableField.Equals(value) != true)) {
                    this.IsInFLSDataAvailableField = value;
                    this.RaisePropertyChanged("IsInFLSDataAvailable");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IsKFHSDataAvailable {
            get {
                return this.IsKFHSDataAvailableField;
            }
            set {
                if ((this.IsKFHSDataAvailableField.Equals(value) != true)) {
                    this.IsKFHSDataAvailableField = value;
                    this.RaisePropertyChanged("IsKFHSDataAvailable");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IsKFHSuccessorDataAvailable {
            get {
                return this.IsKFHSuccessorDataAvailableField;
            }
            set {
                if ((this.IsKFHSuccessorDataAvailableField.Equals(value) != true)) {
                    this.IsKFHSuccessorDataAvailableField = value;
                    this.RaisePropertyChanged("IsKFHSuccessorDataAvailable");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IsMainDocumentDataAvailable {
            get {
                return this.IsMainDocumentDataAvailableField;
            }
            set {
                if ((this.IsMainDocumentDataAvailableField.Equals(value) != true)) {
                    this.IsMainDocumentDataAvailableField = value;
                    this.RaisePropertyChanged("IsMainDocumentDataAvailable");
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
        public System.DateTime KFHEGRIPDate {
            get {
                return this.KFHEGRIPDateField;
            }
            set {
                if ((this.KFHEGRIPDateField.Equals(value) != true)) {
                    this.KFHEGRIPDateField = value;
                    this.RaisePropertyChanged("KFHEGRIPDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string KFHFullName {
            get {
                return this.KFHFullNameField;
            }
            set {
                if ((object.ReferenceEquals(this.KFHFullNameField, value) != true)) {
                    this.KFHFullNameField = value;
                    this.RaisePropertyChanged("KFHFullName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string KFHGRNIP {
            get {
                return this.KFHGRNIPField;
            }
            set {
                if ((object.ReferenceEquals(this.KFHGRNIPField, value) != true)) {
                    this.KFHGRNIPField = value;
                    this.RaisePropertyChanged("KFHGRNIP");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string KFHINN {
            get {
                return this.KFHINNField;
            }
            set {
                if ((object.ReferenceEquals(this.KFHINNField, value) != true)) {
                    this.KFHINNField = value;
                    this.RaisePropertyChanged("KFHINN");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string KFHOGRN {
            get {
                return this.KFHOGRNField;
            }
            set {
                if ((object.ReferenceEquals(this.KFHOGRNField, value) != true)) {
                    this.KFHOGRNField = value;
                    this.RaisePropertyChanged("KFHOGRN");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime KFHSuccessorEGRIPDate {
            get {
                return this.KFHSuccessorEGRIPDateField;
            }
            set {
                if ((this.KFHSuccessorEGRIPDateField.Equals(value) != true)) {
                    this.KFHSuccessorEGRIPDateField = value;
                    this.RaisePropertyChanged("KFHSuccessorEGRIPDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string KFHSuccessorGRNIP {
            get {
                return this.KFHSuccessorGRNIPField;
            }
            set {
                if ((object.ReferenceEquals(this.KFHSuccessorGRNIPField, value) != true)) {
                    this.KFHSuccessorGRNIPField = value;
                    this.RaisePropertyChanged("KFHSuccessorGRNIP");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string KFHSuccessorINN {
            get {
                return this.KFHSuccessorINNField;
            }
            set {
                if ((object.ReferenceEquals(this.KFHSuccessorINNField, value) != true)) {
                    this.KFHSuccessorINNField = value;
                    this.RaisePropertyChanged("KFHSuccessorINN");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string KFHSuccessorName {
            get {
                return this.KFHSuccessorNameField;
            }
            set {
                if ((object.ReferenceEquals(this.KFHSuccessorNameField, value) != true)) {
                    this.KFHSuccessorNameField = value;
                    this.RaisePropertyChanged("KFHSuccessorName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string KFHSuccessorOGRN {
            get {
                return this.KFHSuccessorOGRNField;
            }
            set {
                if ((object.ReferenceEquals(this.KFHSuccessorOGRNField, value) != true)) {
                    this.KFHSuccessorOGRNField = value;
                    this.RaisePropertyChanged("KFHSuccessorOGRN");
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
        public OBVEVO.CaseBook.CaseBook.MainDocument MainDocument {
            get {
                return this.MainDocumentField;
            }
            set {
                if ((object.ReferenceEquals(this.MainDocumentField, value) != true)) {
                    this.MainDocumentField = value;
                    this.RaisePropertyChanged("MainDocument");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime MainDocumentEGRIPDate {
            get {
                return this.MainDocumentEGRIPDateField;
            }
            set {
                if ((this.MainDocumentEGRIPDateField.Equals(value) != true)) {
                    this.MainDocumentEGRIPDateField = value;
                    this.RaisePropertyChanged("MainDocumentEGRIPDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string MainDocumentGRN {
            get {
                return this.MainDocumentGRNField;
            }
            set {
                if ((object.ReferenceEquals(this.MainDocumentGRNField, value) != true)) {
                    this.MainDocumentGRNField = value;
                    this.RaisePropertyChanged("MainDocumentGRN");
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
        public string PFRecordGRNIP {
            get {
                return this.PFRecordGRNIPField;
            }
            set {
                if ((object.ReferenceEquals(this.PFRecordGRNIPField, value) != true)) {
                    this.PFRecordGRNIPField = value;
                    this.RaisePropertyChanged("PFRecordGRNIP");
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
        public System.DateTime StatusEGRIPDate {
            get {
                return this.StatusEGRIPDateField;
            }
            set {
                if ((this.StatusEGRIPDateField.Equals(value) != true)) {
                    this.StatusEGRIPDateField = value;
                    this.RaisePropertyChanged("StatusEGRIPDate");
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
