using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.Serialization;

namespace OBVEVO.CaseBook.CaseBook
{
    /// <summary>
    /// Информация о покупателе по заключенному договору
    /// </summary>
[DebuggerStepThrough()]
[GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
[Serializable()]
[DataContract(Name= "ConcludedSaleContractInfoPurchaserInfo", Namespace="")]
public class ConcludedSaleContractInfoPurchaserInfo  : object, IExtensibleDataObject, INotifyPropertyChanged {
    
    [NonSerialized()]
    private ExtensionDataObject extensionDataField;

    [OptionalField()]
    private string innField;

    [OptionalField()]
    private string nameField;

    [OptionalField()]
    private string ogrnField;

    [Browsable(false)]
    public ExtensionDataObject ExtensionData {
	    get {
		    return this.extensionDataField;
	    }
	    set {
		    this.extensionDataField = value;
	    }
    }
    
    [DataMember()]
    public string Inn {
	    get {
		    return this.innField;
	    }
	    set {
            if ((object.ReferenceEquals(this.innField, value) != true)) {
			    this.innField = value;
			    this.RaisePropertyChanged("Inn");
		    }
	    }
    }

    [DataMember()]
    public string Name {
	    get {
		    return this.nameField;
	    }
	    set {
            if ((object.ReferenceEquals(this.nameField, value) != true)) {
			    this.nameField = value;
			    this.RaisePropertyChanged("Name");
		    }
	    }
    }

    [DataMember()]
    public string Ogrn {
	    get {
		    return this.ogrnField;
	    }
	    set {
            if ((object.ReferenceEquals(this.ogrnField, value) != true)) {
			    this.ogrnField = value;
			    this.RaisePropertyChanged("Ogrn");
		    }
	    }
    }
    
    [field: DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public event PropertyChangedEventHandler PropertyChanged;
    
    protected void RaisePropertyChanged(string propertyName) {
		    PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
		    if ((propertyChanged != null)) {
			    propertyChanged(this, new PropertyChangedEventArgs(propertyName));
		    }
	    }
}

/// <summary>
/// Данные о заключении договора купли-продажи
/// </summary>
[DebuggerStepThrough()]
[GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
[Serializable()]
[DataContract(Name= "ConcludedSaleContractInfo", Namespace="")]
public class ConcludedSaleContractInfo : SaleContractInfo {
    
    [OptionalField()]
    private string conclusionDateField;

    [OptionalField()]
    private string conclusionInfoField;

    [OptionalField()]
    private string numberField;

    [OptionalField()]
    private string propertyPurchasePriceField;

    [OptionalField()]
    private ConcludedSaleContractInfoPurchaserInfo purchaserInfoField;

    /// <summary>
    /// Дата заключения договора
    /// пример данных: 2017-07-07
    /// </summary>
    [DataMember()]
    public string ConclusionDate {
	    get {
		    return this.conclusionDateField;
	    }
	    set {
            if ((object.ReferenceEquals(this.conclusionDateField, value) != true)) {
			    this.conclusionDateField = value;
			    this.RaisePropertyChanged("ConclusionDate");
		    }
	    }
    }

    [DataMember()]
    public string ConclusionInfo {
	    get {
		    return this.conclusionInfoField;
	    }
	    set {
            if ((object.ReferenceEquals(this.conclusionInfoField, value) != true)) {
			    this.conclusionInfoField = value;
			    this.RaisePropertyChanged("ConclusionInfo");
		    }
	    }
    }

    [DataMember()]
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

    [DataMember()]
    public string PropertyPurchasePrice {
	    get {
		    return this.propertyPurchasePriceField;
	    }
	    set {
            if ((object.ReferenceEquals(this.propertyPurchasePriceField, value) != true)) {
                this.propertyPurchasePriceField = value;
			    this.RaisePropertyChanged("PropertyPurchasePrice");
		    }
	    }
    }

    [DataMember()]
    public ConcludedSaleContractInfoPurchaserInfo PurchaserInfo {
	    get {
		    return this.purchaserInfoField;
	    }
	    set {
            if ((object.ReferenceEquals(this.purchaserInfoField, value) != true)) {
			    this.purchaserInfoField = value;
			    this.RaisePropertyChanged("PurchaserInfo");
		    }
	    }
    }
}

/// <summary>
/// Сведения о заключении ДКП.
/// </summary>
[DebuggerStepThrough()]
[GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
[Serializable()]
[DataContract(Name= "SaleContractInfo", Namespace="")]
[KnownType(typeof(ConcludedSaleContractInfo))]
[KnownType(typeof(RefusedSaleContractInfo))]
public class SaleContractInfo  : object, IExtensibleDataObject, INotifyPropertyChanged {
    
    [NonSerialized()]
    private ExtensionDataObject extensionDataField;

    [OptionalField()]
    private string descriptionField;

    [OptionalField()]
    private SaleContractInfoFailureWinnerInfo failureWinnerInfoField;

    [OptionalField()]
    private string lotNumberField;

    [OptionalField()]
    private string tradeMessageIdField;

    [Browsable(false)]
    public ExtensionDataObject ExtensionData {
	    get {
		    return extensionDataField;
	    }
	    set {
		    extensionDataField = value;
	    }
    }
    
    [DataMember()]
    public string Description {
	    get {
		    return descriptionField;
	    }
	    set {
            if ((object.ReferenceEquals(descriptionField, value) != true)) {
			    this.descriptionField = value;
			    this.RaisePropertyChanged("Description");
		    }
	    }
    }

    [DataMember()]
    public SaleContractInfoFailureWinnerInfo FailureWinnerInfo {
	    get {
		    return this.failureWinnerInfoField;
	    }
	    set {
            if ((object.ReferenceEquals(this.failureWinnerInfoField, value) != true)) {
			    this.failureWinnerInfoField = value;
			    this.RaisePropertyChanged("FailureWinnerInfo");
		    }
	    }
    }

    [DataMember()]
    public string LotNumber {
	    get {
		    return this.lotNumberField;
	    }
	    set {
            if ((object.ReferenceEquals(this.lotNumberField, value) != true)) {
			    this.lotNumberField = value;
			    this.RaisePropertyChanged("LotNumber");
		    }
	    }
    }

    [DataMember()]
    public string TradeMessageId {
	    get {
		    return this.tradeMessageIdField;
	    }
	    set {
            if ((object.ReferenceEquals(this.tradeMessageIdField, value) != true)) {
                this.tradeMessageIdField = value;
			    this.RaisePropertyChanged("TradeMessageId");
		    }
	    }
    }
    
    [field: DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public event PropertyChangedEventHandler PropertyChanged;
    
    protected void RaisePropertyChanged(string propertyName) {
		    var propertyChanged = this.PropertyChanged;
		    if ((propertyChanged != null)) {
			    propertyChanged(this, new PropertyChangedEventArgs(propertyName));
		    }
	    }
}

/// <summary>
/// Данные о победителе, с которым не заключен ДКП
/// </summary>
[DebuggerStepThrough()]
[GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
[Serializable()]
[DataContract(Name= "SaleContractInfoFailureWinnerInfo", Namespace="")]
public class SaleContractInfoFailureWinnerInfo  : object, IExtensibleDataObject, INotifyPropertyChanged {
    
    [NonSerialized()]
    private ExtensionDataObject extensionDataField;

    [OptionalField()]
    private string innField;

    [OptionalField()]
    private string nameField;

    [OptionalField()]
    private string ogrnField;

    [Browsable(false)]
    public ExtensionDataObject ExtensionData {
	    get {
		    return this.extensionDataField;
	    }
	    set {
		    this.extensionDataField = value;
	    }
    }
    
    [DataMember()]
    public string Inn {
	    get {
		    return this.innField;
	    }
	    set {
            if ((object.ReferenceEquals(this.innField, value) != true)) {
			    this.innField = value;
			    this.RaisePropertyChanged("Inn");
		    }
	    }
    }

    [DataMember()]
    public string Name {
	    get {
		    return this.nameField;
	    }
	    set {
            if ((object.ReferenceEquals(this.nameField, value) != true)) {
			    this.nameField = value;
			    this.RaisePropertyChanged("Name");
		    }
	    }
    }

    [DataMember()]
    public string Ogrn {
	    get {
		    return this.ogrnField;
	    }
	    set {
            if ((object.ReferenceEquals(this.ogrnField, value) != true)) {
			    this.ogrnField = value;
			    this.RaisePropertyChanged("Ogrn");
		    }
	    }
    }
    
    [field: DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public event PropertyChangedEventHandler PropertyChanged;
    
    protected void RaisePropertyChanged(string propertyName) {
		    var propertyChanged = this.PropertyChanged;
		    if ((propertyChanged != null)) {
                propertyChanged(this, new PropertyChangedEventArgs(propertyName));
		    }
	    }
}

[DebuggerStepThrough()]
[GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
[Serializable()]
[DataContract(Name= "RefusedSaleContractInfo", Namespace="")]
public class RefusedSaleContractInfo  : SaleContractInfo {
}

/// <summary>
/// Информация о сообщении Результаты торгов
/// </summary>
[DebuggerStepThrough()]
[GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
[Serializable()]
[DataContract(Name= "DealInfo", Namespace="")]
public class DealInfo  : object, IExtensibleDataObject, INotifyPropertyChanged {
    
    [NonSerialized()]
    private ExtensionDataObject extensionDataField;

    [OptionalField()]
    private System.DateTime dealInvalidMessageDateField;

    [OptionalField()]
    private int dealInvalidMessageIdField;

    [OptionalField()]
    private string dealInvalidMessageNumberField;

    [OptionalField()]
    private bool dealNotValidField;

    [OptionalField()]
    private DealParticipant[] dealParticipantsField;

    [Browsable(false)]
    public ExtensionDataObject ExtensionData {
	    get {
		    return this.extensionDataField;
	    }
	    set {
		    this.extensionDataField = value;
	    }
    }
    
    [DataMember()]
    public System.DateTime DealInvalidMessageDate {
	    get {
		    return this.dealInvalidMessageDateField;
	    }
	    set {
			if ((this.dealInvalidMessageDateField.Equals(value) != true)) {
			    this.dealInvalidMessageDateField = value;
			    this.RaisePropertyChanged("DealInvalidMessageDate");
		    }
	    }
    }

    [DataMember()]
    public int DealInvalidMessageId {
	    get {
		    return this.dealInvalidMessageIdField;
	    }
	    set {
			if ((this.dealInvalidMessageIdField.Equals(value) != true)) {
			    this.dealInvalidMessageIdField = value;
			    this.RaisePropertyChanged("DealInvalidMessageId");
		    }
	    }
    }

    [DataMember()]
    public string DealInvalidMessageNumber {
	    get {
		    return this.dealInvalidMessageNumberField;
	    }
	    set {
            if ((object.ReferenceEquals(this.dealInvalidMessageNumberField, value) != true)) {
			    this.dealInvalidMessageNumberField = value;
			    this.RaisePropertyChanged("DealInvalidMessageNumber");
		    }
	    }
    }

    [DataMember()]
    public bool DealNotValid {
	    get {
		    return this.dealNotValidField;
	    }
	    set {
			if ((this.dealNotValidField.Equals(value) != true)) {
			    this.dealNotValidField = value;
			    this.RaisePropertyChanged("DealNotValid");
		    }
	    }
    }

    [DataMember()]
    public DealParticipant[] DealParticipants {
	    get {
		    return this.dealParticipantsField;
	    }
	    set {
            if ((object.ReferenceEquals(this.dealParticipantsField, value) != true)) {
			    this.dealParticipantsField = value;
			    this.RaisePropertyChanged("DealParticipants");
		    }
	    }
    }
    
    [field: DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public event PropertyChangedEventHandler PropertyChanged;
    
    protected void RaisePropertyChanged(string propertyName) {
		    PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
		    if ((propertyChanged != null)) {
			    propertyChanged(this, new PropertyChangedEventArgs(propertyName));
		    }
	    }
}

/// <summary>
/// Информация о покупателе: физическом лице
/// </summary>
[DebuggerStepThrough()]
[GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
[Serializable()]
[DataContract(Name= "ArrayOfTradeResultLotTradeResultLotBuyerParticipantPerson", Namespace="")]
public class ArrayOfTradeResultLotTradeResultLotBuyerParticipantPerson  : ParticipantBase {
    
    [OptionalField()]
    private string firstNameField;

    [OptionalField()]
    private string lastNameField;

    [OptionalField()]
    private string middleNameField;

    [OptionalField()]
    private string ogrnIpField;

    [DataMember()]
    public string FirstName {
	    get {
		    return this.firstNameField;
	    }
	    set {
            if ((object.ReferenceEquals(this.firstNameField, value) != true)) {
			    this.firstNameField = value;
			    this.RaisePropertyChanged("FirstName");
		    }
	    }
    }

    [DataMember()]
    public string LastName {
	    get {
		    return this.lastNameField;
	    }
	    set {
            if ((object.ReferenceEquals(this.lastNameField, value) != true)) {
			    this.lastNameField = value;
			    this.RaisePropertyChanged("LastName");
		    }
	    }
    }

    [DataMember()]
    public string MiddleName {
	    get {
		    return this.middleNameField;
	    }
	    set {
            if ((object.ReferenceEquals(this.middleNameField, value) != true)) {
			    this.middleNameField = value;
			    this.RaisePropertyChanged("MiddleName");
		    }
	    }
    }

    [DataMember()]
    public string OgrnIp {
	    get {
		    return this.ogrnIpField;
	    }
	    set {
            if ((object.ReferenceEquals(this.ogrnIpField, value) != true)) {
			    this.ogrnIpField = value;
			    this.RaisePropertyChanged("OgrnIp");
		    }
	    }
    }
}

/// <summary>
/// Информация об участнике сделки: физическом лице
/// </summary>
[DebuggerStepThrough()]
[GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
[Serializable()]
[DataContract(Name= "ArrayOfTradeResultLotTradeResultLotWinnerParticipantPerson", Namespace="")]
public class ArrayOfTradeResultLotTradeResultLotWinnerParticipantPerson  : ParticipantBase {
    
    [OptionalField()]
    private string firstNameField;

    [OptionalField()]
    private string lastNameField;

    [OptionalField()]
    private string middleNameField;

    [OptionalField()]
    private string ogrnIpField;

    [DataMember()]
    public string FirstName {
	    get {
		    return this.firstNameField;
	    }
	    set {
            if ((object.ReferenceEquals(this.firstNameField, value) != true)) {
			    this.firstNameField = value;
			    this.RaisePropertyChanged("FirstName");
		    }
	    }
    }

    [DataMember()]
    public string LastName {
	    get {
		    return this.lastNameField;
	    }
	    set {
            if ((object.ReferenceEquals(this.lastNameField, value) != true)) {
			    this.lastNameField = value;
			    this.RaisePropertyChanged("LastName");
		    }
	    }
    }

    [DataMember()]
    public string MiddleName {
	    get {
		    return this.middleNameField;
	    }
	    set {
            if ((object.ReferenceEquals(this.middleNameField, value) != true)) {
			    this.middleNameField = value;
			    this.RaisePropertyChanged("MiddleName");
		    }
	    }
    }

    [DataMember()]
    public string OgrnIp {
	    get {
		    return this.ogrnIpField;
	    }
	    set {
            if ((object.ReferenceEquals(this.ogrnIpField, value) != true)) {
			    this.ogrnIpField = value;
			    this.RaisePropertyChanged("OgrnIp");
		    }
	    }
    }
}

/// <summary>
/// Информация об участнике сделки: юридическое лицо
/// </summary>
[DebuggerStepThrough()]
[GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
[Serializable()]
[DataContract(Name= "ArrayOfTradeResultLotTradeResultLotWinnerParticipantCompany", Namespace="")]
public class ArrayOfTradeResultLotTradeResultLotWinnerParticipantCompany  : ParticipantBase {
    
    [OptionalField()]
    private string nameField;

    [OptionalField()]
    private string ogrnField;

    [DataMember()]
    public string Name {
	    get {
		    return this.nameField;
	    }
	    set {
            if ((object.ReferenceEquals(this.nameField, value) != true)) {
			    this.nameField = value;
			    this.RaisePropertyChanged("Name");
		    }
	    }
    }

    [DataMember()]
    public string Ogrn {
	    get {
		    return this.ogrnField;
	    }
	    set {
			if ((object.ReferenceEquals(this.ogrnField, value) != true)) {
			    this.ogrnField = value;
			    this.RaisePropertyChanged("Ogrn");
		    }
	    }
    }
}

/// <summary>
/// Информация о составлении Акта о признании сделок недействительными
/// </summary>
[DebuggerStepThrough()]
[GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
[Serializable()]
[DataContract(Name= "ActInfo", Namespace="")]
public class ActInfo  : object, IExtensibleDataObject, INotifyPropertyChanged {
    
    [NonSerialized()]
    private ExtensionDataObject extensionDataField;

    [OptionalField()]
    private System.DateTime actDealInvalidMessageDateField;

    [OptionalField()]
    private int actDealInvalidMessageIdField;

    [OptionalField()]
    private string actDealInvalidMessageNumberField;

    [OptionalField()]
    private DealInfo[] dealsField;

    [Browsable(false)]
    public ExtensionDataObject ExtensionData {
	    get {
		    return extensionDataField;
	    }
	    set {
		    extensionDataField = value;
	    }
    }
    
    [DataMember()]
    public System.DateTime ActDealInvalidMessageDate {
	    get {
		    return this.actDealInvalidMessageDateField;
	    }
	    set {
			if ((this.actDealInvalidMessageDateField.Equals(value) != true)) {
			    this.actDealInvalidMessageDateField = value;
			    this.RaisePropertyChanged("ActDealInvalidMessageDate");
		    }
	    }
    }

    [DataMember()]
    public int ActDealInvalidMessageId {
	    get {
		    return this.actDealInvalidMessageIdField;
	    }
	    set {
			if ((this.actDealInvalidMessageIdField.Equals(value) != true)) {
			    this.actDealInvalidMessageIdField = value;
			    this.RaisePropertyChanged("ActDealInvalidMessageId");
		    }
	    }
    }

    [DataMember()]
    public string ActDealInvalidMessageNumber {
	    get {
		    return this.actDealInvalidMessageNumberField;
	    }
	    set {
            if ((object.ReferenceEquals(this.actDealInvalidMessageNumberField, value) != true)) {
			    this.actDealInvalidMessageNumberField = value;
			    this.RaisePropertyChanged("ActDealInvalidMessageNumber");
		    }
	    }
    }

    [DataMember()]
    public DealInfo[] Deals {
	    get {
		    return this.dealsField;
	    }
	    set {
            if ((object.ReferenceEquals(this.dealsField, value) != true)) {
			    this.dealsField = value;
			    this.RaisePropertyChanged("Deals");
		    }
	    }
    }
    
    [field: DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public event PropertyChangedEventHandler PropertyChanged;
    
    protected void RaisePropertyChanged(string propertyName) {
		    PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
		    if ((propertyChanged != null)) {
			    propertyChanged(this, new PropertyChangedEventArgs(propertyName));
		    }
	    }
}

}
