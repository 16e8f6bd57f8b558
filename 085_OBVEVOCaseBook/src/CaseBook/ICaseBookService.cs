#pragma warning disable

using System;
using System.Threading;
using System.Runtime.Serialization;

namespace OBVEVO.CaseBook.CaseBook
{
    [System.Serializable]
    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="PagedResultOfDocumentInfoV2NcCATIYq", Namespace="http://schemas.datacontract.org/2004/07/Parcsis.Common.Data")]
    public class PagedResultOfDocumentInfoV2NcCATIYq : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.DocumentInfoV2[] itemsField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int pageField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int pageSizeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int pagesCountField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long totalCountField;
        
        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedField;

        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.DocumentInfoV2[] Items {
            get {
                return this.itemsField;
            }
            set {
                if ((object.ReferenceEquals(this.itemsField, value) != true)) {
                    this.itemsField = value;
                    this.RaisePropertyChanged("Items");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public int Page {
            get {
                return this.pageField;
            }
            set {
                if ((this.pageField.Equals(value) != true)) {
                    this.pageField = value;
                    this.RaisePropertyChanged("Page");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public int PageSize {
            get {
                return this.pageSizeField;
            }
            set {
                if ((this.pageSizeField.Equals(value) != true)) {
                    this.pageSizeField = value;
                    this.RaisePropertyChanged("PageSize");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public int PagesCount {
            get {
                return this.pagesCountField;
            }
            set {
                if ((this.pagesCountField.Equals(value) != true)) {
                    this.pagesCountField = value;
                    this.RaisePropertyChanged("PagesCount");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public long TotalCount {
            get {
                return this.totalCountField;
            }
            set {
                if ((this.totalCountField.Equals(value) != true)) {
                    this.totalCountField = value;
                    this.RaisePropertyChanged("TotalCount");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged;
                propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, propertyChanged2 + value, propertyChanged);
                } while ((object)propertyChanged != (object)propertyChanged2);
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged;
                propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, propertyChanged2 - value, propertyChanged);
                } while ((object)propertyChanged != (object)propertyChanged2);
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.Serializable]
    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="DocumentInfoV2", Namespace="")]
    public class DocumentInfoV2 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> appealStateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private double claimSumField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string courtTagField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string fileNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> hearingDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> hearingDateUtcField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string hearingPlaceField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> incomingDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Guid instanceIdField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string instanceNumberField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> publishDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.Guid> reasonDocumentIdField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<double> recoverySumField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string typeField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool isFinalDocumentField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int instanceLevelField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> suspendUntilField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string courtField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime dateField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string descriptionField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Guid idField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string[] contentTypesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string[] declarersField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string[] judgesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string[] separateDisputeNumbersField;
        
        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedField;

        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> AppealState {
            get {
                return this.appealStateField;
            }
            set {
                if ((this.appealStateField.Equals(value) != true)) {
                    this.appealStateField = value;
                    this.RaisePropertyChanged("AppealState");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public double ClaimSum {
            get {
                return this.claimSumField;
            }
            set {
                if ((this.claimSumField.Equals(value) != true)) {
                    this.claimSumField = value;
                    this.RaisePropertyChanged("ClaimSum");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string CourtTag {
            get {
                return this.courtTagField;
            }
            set {
                if ((object.ReferenceEquals(this.courtTagField, value) != true)) {
                    this.courtTagField = value;
                    this.RaisePropertyChanged("CourtTag");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string FileName {
            get {
                return this.fileNameField;
            }
            set {
                if ((object.ReferenceEquals(this.fileNameField, value) != true)) {
                    this.fileNameField = value;
                    this.RaisePropertyChanged("FileName");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> HearingDate {
            get {
                return this.hearingDateField;
            }
            set {
                if ((this.hearingDateField.Equals(value) != true)) {
                    this.hearingDateField = value;
                    this.RaisePropertyChanged("HearingDate");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> HearingDateUtc {
            get {
                return this.hearingDateUtcField;
            }
            set {
                if ((this.hearingDateUtcField.Equals(value) != true)) {
                    this.hearingDateUtcField = value;
                    this.RaisePropertyChanged("HearingDateUtc");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string HearingPlace {
            get {
                return this.hearingPlaceField;
            }
            set {
                if ((object.ReferenceEquals(this.hearingPlaceField, value) != true)) {
                    this.hearingPlaceField = value;
                    this.RaisePropertyChanged("HearingPlace");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> IncomingDate {
            get {
                return this.incomingDateField;
            }
            set {
                if ((this.incomingDateField.Equals(value) != true)) {
                    this.incomingDateField = value;
                    this.RaisePropertyChanged("IncomingDate");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public System.Guid InstanceId {
            get {
                return this.instanceIdField;
            }
            set {
                if ((this.instanceIdField.Equals(value) != true)) {
                    this.instanceIdField = value;
                    this.RaisePropertyChanged("InstanceId");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string InstanceNumber {
            get {
                return this.instanceNumberField;
            }
            set {
                if ((object.ReferenceEquals(this.instanceNumberField, value) != true)) {
                    this.instanceNumberField = value;
                    this.RaisePropertyChanged("InstanceNumber");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> PublishDate {
            get {
                return this.publishDateField;
            }
            set {
                if ((this.publishDateField.Equals(value) != true)) {
                    this.publishDateField = value;
                    this.RaisePropertyChanged("PublishDate");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.Guid> ReasonDocumentId {
            get {
                return this.reasonDocumentIdField;
            }
            set {
                if ((this.reasonDocumentIdField.Equals(value) != true)) {
                    this.reasonDocumentIdField = value;
                    this.RaisePropertyChanged("ReasonDocumentId");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<double> RecoverySum {
            get {
                return this.recoverySumField;
            }
            set {
                if ((this.recoverySumField.Equals(value) != true)) {
                    this.recoverySumField = value;
                    this.RaisePropertyChanged("RecoverySum");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string Type {
            get {
                return this.typeField;
            }
            set {
                if ((object.ReferenceEquals(this.typeField, value) != true)) {
                    this.typeField = value;
                    this.RaisePropertyChanged("Type");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(Order=14)]
        public bool IsFinalDocument {
            get {
                return this.isFinalDocumentField;
            }
            set {
                if ((this.isFinalDocumentField.Equals(value) != true)) {
                    this.isFinalDocumentField = value;
                    this.RaisePropertyChanged("IsFinalDocument");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(Order=15)]
        public int InstanceLevel {
            get {
                return this.instanceLevelField;
            }
            set {
                if ((this.instanceLevelField.Equals(value) != true)) {
                    this.instanceLevelField = value;
                    this.RaisePropertyChanged("InstanceLevel");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(Order=16)]
        public System.Nullable<System.DateTime> SuspendUntil {
            get {
                return this.suspendUntilField;
            }
            set {
                if ((this.suspendUntilField.Equals(value) != true)) {
                    this.suspendUntilField = value;
                    this.RaisePropertyChanged("SuspendUntil");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(Order=17)]
        public string Court {
            get {
                return this.courtField;
            }
            set {
                if ((object.ReferenceEquals(this.courtField, value) != true)) {
                    this.courtField = value;
                    this.RaisePropertyChanged("Court");
                }
            }
        }

        [global::System.Runtime.Serialization.DataMemberAttribute(Order=18)]
        public System.DateTime Date {
            get {
                return this.dateField;
            }
            set {
                if ((this.dateField.Equals(value) != true)) {
                    this.dateField = value;
                    this.RaisePropertyChanged("Date");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(Order=19)]
        public string Description {
            get {
                return this.descriptionField;
            }
            set {
                if ((object.ReferenceEquals(this.descriptionField, value) != true)) {
                    this.descriptionField = value;
                    this.RaisePropertyChanged("Description");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(Order=20)]
        public System.Guid Id {
            get {
                return this.idField;
            }
            set {
                if ((this.idField.Equals(value) != true)) {
                    this.idField = value;
                    this.RaisePropertyChanged("Id");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(Order=21)]
        public string[] ContentTypes {
            get {
                return this.contentTypesField;
            }
            set {
                if ((object.ReferenceEquals(this.contentTypesField, value) != true)) {
                    this.contentTypesField = value;
                    this.RaisePropertyChanged("ContentTypes");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(Order=22)]
        public string[] Declarers {
            get {
                return this.declarersField;
            }
            set {
                if ((object.ReferenceEquals(this.declarersField, value) != true)) {
                    this.declarersField = value;
                    this.RaisePropertyChanged("Declarers");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(Order=23)]
        public string[] Judges {
            get {
                return this.judgesField;
            }
            set {
                if ((object.ReferenceEquals(this.judgesField, value) != true)) {
                    this.judgesField = value;
                    this.RaisePropertyChanged("Judges");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(Order=24)]
        public string[] SeparateDisputeNumbers {
            get {
                return this.separateDisputeNumbersField;
            }
            set {
                if ((object.ReferenceEquals(this.separateDisputeNumbersField, value) != true)) {
                    this.separateDisputeNumbersField = value;
                    this.RaisePropertyChanged("SeparateDisputeNumbers");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged;
                propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, propertyChanged2 + value, propertyChanged);
                } while ((object)propertyChanged != (object)propertyChanged2);
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged;
                propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, propertyChanged2 - value, propertyChanged);
                } while ((object)propertyChanged != (object)propertyChanged2);
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.Serializable()]
    [System.Diagnostics.DebuggerStepThrough()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="CaseCardRequest", Namespace="")]
    public class CaseCardRequest : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.Guid> caseIdField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string caseNumberField;
        
        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedField;

        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.Guid> CaseId {
            get {
                return this.caseIdField;
            }
            set {
                if ((this.caseIdField.Equals(value) != true)) {
                    this.caseIdField = value;
                    this.RaisePropertyChanged("CaseId");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string CaseNumber {
            get {
                return this.caseNumberField;
            }
            set {
                if ((object.ReferenceEquals(this.caseNumberField, value) != true)) {
                    this.caseNumberField = value;
                    this.RaisePropertyChanged("CaseNumber");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged;
                propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, propertyChanged2 + value, propertyChanged);
                } while ((object)propertyChanged != (object)propertyChanged2);
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged;
                propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, propertyChanged2 - value, propertyChanged);
                } while ((object)propertyChanged != (object)propertyChanged2);
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.Serializable()]
    [System.Diagnostics.DebuggerStepThrough()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="CaseCard", Namespace="")]
    public class CaseCard : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.CaseCardBankruptInfo bankruptInfoField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string caseCategoryField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string caseStageField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string caseTypeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.CaseType caseTypeCodeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string caseTypeMCodeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private double claimSumField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int finishStateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Guid idField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.CaseCardInstance[] instancesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool isSimpleJusticeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string numberField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private double recoverySumField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime registrationDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> resultCodeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.CaseCardSide[] sidesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.CaseResultProbabilitiesInfo caseResultProbabilitiesInfoField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OBVEVO.CaseBook.CaseBook.CaseDurationProbabilitiesInfo caseDurationProbabilitiesInfoField;
        
        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedField;

        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.CaseCardBankruptInfo BankruptInfo {
            get {
                return this.bankruptInfoField;
            }
            set {
                if ((object.ReferenceEquals(this.bankruptInfoField, value) != true)) {
                    this.bankruptInfoField = value;
                    this.RaisePropertyChanged("BankruptInfo");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string CaseCategory {
            get {
                return this.caseCategoryField;
            }
            set {
                if ((object.ReferenceEquals(this.caseCategoryField, value) != true)) {
                    this.caseCategoryField = value;
                    this.RaisePropertyChanged("CaseCategory");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string CaseStage {
            get {
                return this.caseStageField;
            }
            set {
                if ((object.ReferenceEquals(this.caseStageField, value) != true)) {
                    this.caseStageField = value;
                    this.RaisePropertyChanged("CaseStage");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string CaseType {
            get {
                return this.caseTypeField;
            }
            set {
                if ((object.ReferenceEquals(this.caseTypeField, value) != true)) {
                    this.caseTypeField = value;
                    this.RaisePropertyChanged("CaseType");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.CaseType CaseTypeCode {
            get {
                return this.caseTypeCodeField;
            }
            set {
                if ((this.caseTypeCodeField.Equals(value) != true)) {
                    this.caseTypeCodeField = value;
                    this.RaisePropertyChanged("CaseTypeCode");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string CaseTypeMCode {
            get {
                return this.caseTypeMCodeField;
            }
            set {
                if ((object.ReferenceEquals(this.caseTypeMCodeField, value) != true)) {
                    this.caseTypeMCodeField = value;
                    this.RaisePropertyChanged("CaseTypeMCode");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public double ClaimSum {
            get {
                return this.claimSumField;
            }
            set {
                if ((this.claimSumField.Equals(value) != true)) {
                    this.claimSumField = value;
                    this.RaisePropertyChanged("ClaimSum");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public int FinishState {
            get {
                return this.finishStateField;
            }
            set {
                if ((this.finishStateField.Equals(value) != true)) {
                    this.finishStateField = value;
                    this.RaisePropertyChanged("FinishState");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public System.Guid Id {
            get {
                return this.idField;
            }
            set {
                if ((this.idField.Equals(value) != true)) {
                    this.idField = value;
                    this.RaisePropertyChanged("Id");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.CaseCardInstance[] Instances {
            get {
                return this.instancesField;
            }
            set {
                if ((object.ReferenceEquals(this.instancesField, value) != true)) {
                    this.instancesField = value;
                    this.RaisePropertyChanged("Instances");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public bool IsSimpleJustice {
            get {
                return this.isSimpleJusticeField;
            }
            set {
                if ((this.isSimpleJusticeField.Equals(value) != true)) {
                    this.isSimpleJusticeField = value;
                    this.RaisePropertyChanged("IsSimpleJustice");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string Number {
            get {
                return this.numberField;
            }
            set {
                if ((object.ReferenceEquals(this.numberField, value) != true)) {
                    this.numberField = value;
                    this.RaisePropertyChanged("Number");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public double RecoverySum {
            get {
                return this.recoverySumField;
            }
            set {
                if ((this.recoverySumField.Equals(value) != true)) {
                    this.recoverySumField = value;
                    this.RaisePropertyChanged("RecoverySum");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime RegistrationDate {
            get {
                return this.registrationDateField;
            }
            set {
                if ((this.registrationDateField.Equals(value) != true)) {
                    this.registrationDateField = value;
                    this.RaisePropertyChanged("RegistrationDate");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> ResultCode {
            get {
                return this.resultCodeField;
            }
            set {
                if ((this.resultCodeField.Equals(value) != true)) {
                    this.resultCodeField = value;
                    this.RaisePropertyChanged("ResultCode");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public OBVEVO.CaseBook.CaseBook.CaseCardSide[] Sides {
            get {
                return this.sidesField;
            }
            set {
                if ((object.ReferenceEquals(this.sidesField, value) != true)) {
                    this.sidesField = value;
                    this.RaisePropertyChanged("Sides");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(Order=16)]
        public OBVEVO.CaseBook.CaseBook.CaseResultProbabilitiesInfo CaseResultProbabilitiesInfo {
            get {
                return this.caseResultProbabilitiesInfoField;
            }
            set {
                if ((object.ReferenceEquals(this.caseResultProbabilitiesInfoField, value) != true)) {
                    this.caseResultProbabilitiesInfoField = value;
                    this.RaisePropertyChanged("CaseResultProbabilitiesInfo");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(Order=17)]
        public OBVEVO.CaseBook.CaseBook.CaseDurationProbabilitiesInfo CaseDurationProbabilitiesInfo {
            get {
                return this.caseDurationProbabilitiesInfoField;
            }
            set {
                if ((object.ReferenceEquals(this.caseDurationProbabilitiesInfoField, value) != true)) {
                    this.caseDurationProbabilitiesInfoField = value;
                    this.RaisePropertyChanged("CaseDurationProbabilitiesInfo");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged;
                propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, propertyChanged2 + value, propertyChanged);
                } while ((object)propertyChanged != (object)propertyChanged2);
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged;
                propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, propertyChanged2 - value, propertyChanged);
                } while ((object)propertyChanged != (object)propertyChanged2);
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.Serializable()]
    [System.Diagnostics.DebuggerStepThrough()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="CaseCardBankruptInfo", Namespace="")]
    public class CaseCardBankruptInfo : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string bankruptStageField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.Guid> documentIdField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> registryCloseDateField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> timeframeField;

        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedField;

        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string BankruptStage {
            get {
                return this.bankruptStageField;
            }
            set {
                if ((object.ReferenceEquals(this.bankruptStageField, value) != true)) {
                    this.bankruptStageField = value;
                    this.RaisePropertyChanged("BankruptStage");
                }
            }
        }

        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.Guid> DocumentId {
            get {
                return this.documentIdField;
            }
            set {
                if ((this.documentIdField.Equals(value) != true)) {
                    this.documentIdField = value;
                    this.RaisePropertyChanged("DocumentId");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> RegistryCloseDate {
            get {
                return this.registryCloseDateField;
            }
            set {
                if ((this.registryCloseDateField.Equals(value) != true)) {
                    this.registryCloseDateField = value;
                    this.RaisePropertyChanged("RegistryCloseDate");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> Timeframe {
            get {
                return this.timeframeField;
            }
            set {
                if ((this.timeframeField.Equals(value) != true)) {
                    this.timeframeField = value;
                    this.RaisePropertyChanged("Timeframe");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged;
                propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, propertyChanged2 + value, propertyChanged);
                } while ((object)propertyChanged != (object)propertyChanged2);
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged;
                propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, propertyChanged2 - value, propertyChanged);
                } while ((object)propertyChanged != (object)propertyChanged2);
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}

#pragma warning restore 1591
