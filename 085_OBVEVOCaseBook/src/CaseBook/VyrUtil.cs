namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;
    using System.ComponentModel;
    using System;
    
    /// <summary>
    /// The Address information.
    /// </summary>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="FNSAddress", Namespace="http://schemas.datacontract.org/2004/07/FnsUtils.Gate2FNSService.Model")]
    [System.SerializableAttribute()]
    public partial class FNSAddress : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string areaNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string areaTypeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string cityNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string cityTypeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string corpusField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string flatField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string houseField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string kLADRCodeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string localityNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string localityTypeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string postIndexField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string regionCodeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string regionNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string regionTypeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string streetNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string streetTypeField;
        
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
        public string AreaName {
            get {
                return this.areaNameField;
            }
            set {
                if ((object.ReferenceEquals(this.areaNameField, value) != true)) {
                    this.areaNameField = value;
                    this.RaisePropertyChanged("AreaName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string AreaType {
            get {
                return this.areaTypeField;
            }
            set {
                if ((object.ReferenceEquals(this.areaTypeField, value) != true)) {
                    this.areaTypeField = value;
                    this.RaisePropertyChanged("AreaType");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string CityName {
            get {
                return this.cityNameField;
            }
            set {
                if ((object.ReferenceEquals(this.cityNameField, value) != true)) {
                    this.cityNameField = value;
                    this.RaisePropertyChanged("CityName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string CityType {
            get {
                return this.cityTypeField;
            }
            set {
                if ((object.ReferenceEquals(this.cityTypeField, value) != true)) {
                    this.cityTypeField = value;
                    this.RaisePropertyChanged("CityType");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Corpus {
            get {
                return this.corpusField;
            }
            set {
                if ((object.ReferenceEquals(this.corpusField, value) != true)) {
                    this.corpusField = value;
                    this.RaisePropertyChanged("Corpus");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Flat {
            get {
                return this.flatField;
            }
            set {
                if ((object.ReferenceEquals(this.flatField, value) != true)) {
                    this.flatField = value;
                    this.RaisePropertyChanged("Flat");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string House {
            get {
                return this.houseField;
            }
            set {
                if ((object.ReferenceEquals(this.houseField, value) != true)) {
                    this.houseField = value;
                    this.RaisePropertyChanged("House");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string KLADRCode {
            get {
                return this.kLADRCodeField;
            }
            set {
                if ((object.ReferenceEquals(this.kLADRCodeField, value) != true)) {
                    this.kLADRCodeField = value;
                    this.RaisePropertyChanged("KLADRCode");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string LocalityName {
            get {
                return this.localityNameField;
            }
            set {
                if ((object.ReferenceEquals(this.localityNameField, value) != true)) {
                    this.localityNameField = value;
                    this.RaisePropertyChanged("LocalityName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string LocalityType {
            get {
                return this.localityTypeField;
            }
            set {
                if ((object.ReferenceEquals(this.localityTypeField, value) != true)) {
                    this.localityTypeField = value;
                    this.RaisePropertyChanged("LocalityType");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string PostIndex {
            get {
                return this.postIndexField;
            }
            set {
                if ((object.ReferenceEquals(this.postIndexField, value) != true)) {
                    this.postIndexField = value;
                    this.RaisePropertyChanged("PostIndex");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string RegionCode {
            get {
                return this.regionCodeField;
            }
            set {
                if ((object.ReferenceEquals(this.regionCodeField, value) != true)) {
                    this.regionCodeField = value;
                    this.RaisePropertyChanged("RegionCode");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string RegionName {
            get {
                return this.regionNameField;
            }
            set {
                if ((object.ReferenceEquals(this.regionNameField, value) != true)) {
                    this.regionNameField = value;
                    this.RaisePropertyChanged("RegionName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string RegionType {
            get {
                return this.regionTypeField;
            }
            set {
                if ((object.ReferenceEquals(this.regionTypeField, value) != true)) {
                    this.regionTypeField = value;
                    this.RaisePropertyChanged("RegionType");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string StreetName {
            get {
                return this.streetNameField;
            }
            set {
                if ((object.ReferenceEquals(this.streetNameField, value) != true)) {
                    this.streetNameField = value;
                    this.RaisePropertyChanged("StreetName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string StreetType {
            get {
                return this.streetTypeField;
            }
            set {
                if ((object.ReferenceEquals(this.streetTypeField, value) != true)) {
                    this.streetTypeField = value;
                    this.RaisePropertyChanged("StreetType");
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
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="DiscontinuanceUL", Namespace="http://schemas.datacontract.org/2004/07/FnsUtils.Gate2FNSService.Model")]
    [System.SerializableAttribute()]
    public partial class DiscontinuanceUL : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime discontinuanceULDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string discontinuanceULRegOrganCodeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string discontinuanceULRegOrganNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string discontinuanceULTypeCodeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string discontinuanceULTypeNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime eGRULDateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string gRNField;
        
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
        public System.DateTime DiscontinuanceULDate {
            get {
                return this.discontinuanceULDateField;
            }
            set {
                if ((this.discontinuanceULDateField.Equals(value) != true)) {
                    this.discontinuanceULDateField = value;
                    this.RaisePropertyChanged("DiscontinuanceULDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string DiscontinuanceULRegOrganCode {
            get {
                return this.discontinuanceULRegOrganCodeField;
            }
            set {
                if ((object.ReferenceEquals(this.discontinuanceULRegOrganCodeField, value) != true)) {
                    this.discontinuanceULRegOrganCodeField = value;
                    this.RaisePropertyChanged("DiscontinuanceULRegOrganCode");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string DiscontinuanceULRegOrganName {
            get {
                return this.discontinuanceULRegOrganNameField;
            }
            set {
                if ((object.ReferenceEquals(this.discontinuanceULRegOrganNameField, value) != true)) {
                    this.discontinuanceULRegOrganNameField = value;
                    this.RaisePropertyChanged("DiscontinuanceULRegOrganName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string DiscontinuanceULTypeCode {
            get {
                return this.discontinuanceULTypeCodeField;
            }
            set {
                if ((object.ReferenceEquals(this.discontinuanceULTypeCodeField, value) != true)) {
                    this.discontinuanceULTypeCodeField = value;
                    this.RaisePropertyChanged("DiscontinuanceULTypeCode");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string DiscontinuanceULTypeName {
            get {
                return this.discontinuanceULTypeNameField;
            }
            set {
                if ((object.ReferenceEquals(this.discontinuanceULTypeNameField, value) != true)) {
                    this.discontinuanceULTypeNameField = value;
                    this.RaisePropertyChanged("DiscontinuanceULTypeName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime EGRULDate {
            get {
                return this.eGRULDateField;
            }
            set {
                if ((this.eGRULDateField.Equals(value) != true)) {
                    this.eGRULDateField = value;
                    this.RaisePropertyChanged("EGRULDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string GRN {
            get {
                return this.gRNField;
            }
            set {
                if ((object.ReferenceEquals(this.gRNField, value) != true)) {
                    this.gRNField = value;
                    this.RaisePropertyChanged("GRN");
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
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="Founders", Namespace="http://schemas.datacontract.org/2004/07/FnsUtils.Gate2FNSService.UlFounders")]
    [System.SerializableAttribute()]
    public partial class Founders : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private InULFounder[] inULFoundersField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private PIFFounder[] pIFFoundersField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private RegionFounder[] regionFoundersField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private RosFLFounder[] rosFLFoundersField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private RosULFounder[] rosULFoundersField;
        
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
        public InULFounder[] InULFounders {
            get {
                return this.inULFoundersField;
            }
            set {
                if ((object.ReferenceEquals(this.inULFoundersField, value) != true)) {
                    this.inULFoundersField = value;
                    this.RaisePropertyChanged("InULFounders");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public PIFFounder[] PIFFounders {
            get {
                return this.pIFFoundersField;
            }
            set {
                if ((object.ReferenceEquals(this.pIFFoundersField, value) != true)) {
                    this.pIFFoundersField = value;
                    this.RaisePropertyChanged("PIFFounders");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public RegionFounder[] RegionFounders {
            get {
                return this.regionFoundersField;
            }
            set {
                if ((object.ReferenceEquals(this.regionFoundersField, value) != true)) {
                    this.regionFoundersField = value;
                    this.RaisePropertyChanged("RegionFounders");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public RosFLFounder[] RosFLFounders {
            get {
                return this.rosFLFoundersField;
            }
            set {
                if ((object.ReferenceEquals(this.rosFLFoundersField, value) != true)) {
                    this.rosFLFoundersField = value;
                    this.RaisePropertyChanged("RosFLFounders");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public RosULFounder[] RosULFounders {
            get {
                return this.rosULFoundersField;
            }
            set {
                if ((object.ReferenceEquals(this.rosULFoundersField, value) != true)) {
                    this.rosULFoundersField = value;
                    this.RaisePropertyChanged("RosULFounders");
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
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="CapitalPart", Namespace="http://schemas.datacontract.org/2004/07/FnsUtils.Gate2FNSService.ULFounders")]
    [System.SerializableAttribute()]
    public partial class CapitalPart : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private decimal partField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private decimal percentField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private decimal worthField;
        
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
        public decimal Part {
            get {
                return this.partField;
            }
            set {
                if ((this.partField.Equals(value) != true)) {
                    this.partField = value;
                    this.RaisePropertyChanged("Part");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public decimal Percent {
            get {
                return this.percentField;
            }
            set {
                if ((this.percentField.Equals(value) != true)) {
                    this.percentField = value;
                    this.RaisePropertyChanged("Percent");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public decimal Worth {
            get {
                return this.worthField;
            }
            set {
                if ((this.worthField.Equals(value) != true)) {
                    this.worthField = value;
                    this.RaisePropertyChanged("Worth");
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
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="Representation", Namespace="http://schemas.datacontract.org/2004/07/FnsUtils.Gate2FNSService.Model")]
    [System.SerializableAttribute()]
    public partial class Representation : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private RepresentationIP representaionIPField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private RepresentationULIn representationInField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private RepresentationULRF representationRFField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private RepresentationFL[] representativesField;
        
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
        public RepresentationIP RepresentaionIP {
            get {
                return this.representaionIPField;
            }
            set {
                if ((object.ReferenceEquals(this.representaionIPField, value) != true)) {
                    this.representaionIPField = value;
                    this.RaisePropertyChanged("RepresentaionIP");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public RepresentationULIn RepresentationIn {
            get {
                return this.representationInField;
            }
            set {
                if ((object.ReferenceEquals(this.representationInField, value) != true)) {
                    this.representationInField = value;
                    this.RaisePropertyChanged("RepresentationIn");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public RepresentationULRF RepresentationRF {
            get {
                return this.representationRFField;
            }
            set {
                if ((object.ReferenceEquals(this.representationRFField, value) != true)) {
                    this.representationRFField = value;
                    this.RaisePropertyChanged("RepresentationRF");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public RepresentationFL[] Representatives {
            get {
                return this.representativesField;
            }
            set {
                if ((object.ReferenceEquals(this.representativesField, value) != true)) {
                    this.representativesField = value;
                    this.RaisePropertyChanged("Representatives");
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
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="Successiion", Namespace="http://schemas.datacontract.org/2004/07/FnsUtils.Gate2FNSService.Model")]
    [System.SerializableAttribute()]
    public partial class Successiion : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private KFHSuccessor[] kFHSuccessorsField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private Predecessor[] predecessorsField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private Successor[] successorsField;
        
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
        public KFHSuccessor[] KFHSuccessors {
            get {
                return this.kFHSuccessorsField;
            }
            set {
                if ((object.ReferenceEquals(this.kFHSuccessorsField, value) != true)) {
                    this.kFHSuccessorsField = value;
                    this.RaisePropertyChanged("KFHSuccessors");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public Predecessor[] Predecessors {
            get {
                return this.predecessorsField;
            }
            set {
                if ((object.ReferenceEquals(this.predecessorsField, value) != true)) {
                    this.predecessorsField = value;
                    this.RaisePropertyChanged("Predecessors");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public Successor[] Successors {
            get {
                return this.successorsField;
            }
            set {
                if ((object.ReferenceEquals(this.successorsField, value) != true)) {
                    this.successorsField = value;
                    this.RaisePropertyChanged("Successors");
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
