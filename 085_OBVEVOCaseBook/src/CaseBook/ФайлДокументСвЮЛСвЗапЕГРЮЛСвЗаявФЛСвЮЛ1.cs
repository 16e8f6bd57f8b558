namespace OBVEVO.CaseBook.CaseBook {


[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
[System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвЮЛ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
[System.SerializableAttribute()]
public class ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвЮЛ1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
    
    [System.NonSerializedAttribute()]
    private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private string ИННField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private string НаимЮЛПолнField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private string ОГРНField;
    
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
    public string ИНН {
        get {
            return this.ИННField;
        }
        set {
            if ((object.ReferenceEquals(this.ИННField, value) != true)) {
                this.ИННField = value;
                this.RaisePropertyChanged("ИНН");
            }
        }
    }
    
    [System.Runtime.Serialization.DataMemberAttribute()]
    public string НаимЮЛПолн {
        get {
            return this.НаимЮЛПолнField;
        }
        set {
            if ((object.ReferenceEquals(this.НаимЮЛПолнField, value) != true)) {
                this.НаимЮЛПолнField = value;
                this.RaisePropertyChanged("НаимЮЛПолн");
            }
        }
    }
    
    [System.Runtime.Serialization.DataMemberAttribute()]
    public string ОГРН {
        get {
            return this.ОГРНField;
        }
        set {
            if ((object.ReferenceEquals(this.ОГРНField, value) != true)) {
                this.ОГРНField = value;
                this.RaisePropertyChanged("ОГРН");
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
