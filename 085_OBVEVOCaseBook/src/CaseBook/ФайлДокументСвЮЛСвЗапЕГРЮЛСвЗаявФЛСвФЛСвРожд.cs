namespace OBVEVO.CaseBook.CaseBook {


[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
[System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛСвРожд", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
[System.SerializableAttribute()]
public class ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛСвРожд : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
    
    [System.NonSerializedAttribute()]
    private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private ГРНДатаТип1 ГРНДатаИсprField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private System.Nullable<System.DateTime> ДатаРождField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private string МестоРождField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛСвРождПрДатаРожд ПрДатаРождField;
    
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
    public ГРНДатаТип1 ГРНДатаИспр {
        get {
            return this.ГРНДатаИсprField;
        }
        set {
            if ((object.ReferenceEquals(this.ГРНДатаИсprField, value) != true)) {
                this.ГРНДатаИсprField = value;
                this.RaisePropertyChanged("ГРНДатаИспр");
            }
        }
    }
    
    [System.Runtime.Serialization.DataMemberAttribute()]
    public System.Nullable<System.DateTime> ДатаРожд {
        get {
            return this.ДатаРождField;
        }
        set {
            if ((this.ДатаРождField.Equals(value) != true)) {
                this.ДатаРождField = value;
                this.RaisePropertyChanged("ДатаРожд");
            }
        }
    }
    
    [System.Runtime.Serialization.DataMemberAttribute()]
    public string МестоРожд {
        get {
            return this.МестоРождField;
        }
        set {
            if ((object.ReferenceEquals(this.МестоРождField, value) != true)) {
                this.МестоРождField = value;
                this.RaisePropertyChanged("МестоРожд");
            }
        }
    }
    
    [System.Runtime.Serialization.DataMemberAttribute()]
    public ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛСвРождПрДатаРожд ПрДатаРожд {
        get {
            return this.ПрДатаРождField;
        }
        set {
            if ((this.ПрДатаРождField.Equals(value) != true)) {
                this.ПрДатаРождField = value;
                this.RaisePropertyChanged("ПрДатаРожд");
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
