namespace OBVEVO.CaseBook.CaseBook {


[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
[System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛАдрМЖИн", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
[System.SerializableAttribute()]
public class ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛАдрМЖИн : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
    
    [System.NonSerializedAttribute()]
    private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private string АдрИнField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private ГРНДатаТип1 ГРНДатаИсprField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private string НаимСтранField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private string ОКСМField;
    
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
    public string АдрИн {
        get {
            return this.АдрИнField;
        }
        set {
            if ((object.ReferenceEquals(this.АдрИнField, value) != true)) {
                this.АдрИнField = value;
                this.RaisePropertyChanged("АдрИн");
            }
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
    public string НаимСтран {
        get {
            return this.НаимСтранField;
        }
        set {
            if ((object.ReferenceEquals(this.НаимСтранField, value) != true)) {
                this.НаимСтранField = value;
                this.RaisePropertyChanged("НаимСтран");
            }
        }
    }
    
    [System.Runtime.Serialization.DataMemberAttribute()]
    public string ОКСМ {
        get {
            return this.ОКСМField;
        }
        set {
            if ((object.ReferenceEquals(this.ОКСМField, value) != true)) {
                this.ОКСМField = value;
                this.RaisePropertyChanged("ОКСМ");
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
