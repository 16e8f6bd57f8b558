namespace OBVEVO.CaseBook.CaseBook {


[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
[System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛУдЛичнФЛ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
[System.SerializableAttribute()]
public class ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛУдЛичнФЛ : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
    
    [System.NonSerializedAttribute()]
    private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private string ВыдДокField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private ГРНДатаТип1 ГРНДатаИсprField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private System.Nullable<System.DateTime> ДатаДокField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private string КодВидДокField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private string КодВыдДокField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private string НаимДокField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private string СерНомДокField;
    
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
    public string ВыдДок {
        get {
            return this.ВыдДокField;
        }
        set {
            if ((object.ReferenceEquals(this.ВыдДокField, value) != true)) {
                this.ВыдДокField = value;
                this.RaisePropertyChanged("ВыдДок");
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
    public System.Nullable<System.DateTime> ДатаДок {
        get {
            return this.ДатаДокField;
        }
        set {
            if ((this.ДатаДокField.Equals(value) != true)) {
                this.ДатаДокField = value;
                this.RaisePropertyChanged("ДатаДок");
            }
        }
    }
    
    [System.Runtime.Serialization.DataMemberAttribute()]
    public string КодВидДок {
        get {
            return this.КодВидДокField;
        }
        set {
            if ((object.ReferenceEquals(this.КодВидДокField, value) != true)) {
                this.КодВидДокField = value;
                this.RaisePropertyChanged("КодВидДок");
            }
        }
    }
    
    [System.Runtime.Serialization.DataMemberAttribute()]
    public string КодВыдДок {
        get {
            return this.КодВыдДокField;
        }
        set {
            if ((object.ReferenceEquals(this.КодВыдДокField, value) != true)) {
                this.КодВыдДокField = value;
                this.RaisePropertyChanged("КодВыдДок");
            }
        }
    }
    
    [System.Runtime.Serialization.DataMemberAttribute()]
    public string НаимДок {
        get {
            return this.НаимДокField;
        }
        set {
            if ((object.ReferenceEquals(this.НаимДокField, value) != true)) {
                this.НаимДокField = value;
                this.RaisePropertyChanged("НаимДок");
            }
        }
    }
    
    [System.Runtime.Serialization.DataMemberAttribute()]
    public string СерНомДок {
        get {
            return this.СерНомДокField;
        }
        set {
            if ((object.ReferenceEquals(this.СерНомДокField, value) != true)) {
                this.СерНомДокField = value;
                this.RaisePropertyChanged("СерНомДок");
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
