namespace OBVEVO.CaseBook.CaseBook {


[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
[System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛСвФИОИНН", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
[System.SerializableAttribute()]
public class ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛСвФИОИНН1 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
    
    [System.NonSerializedAttribute()]
    private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private ГРНДатаТип1 ГРНДатаИсprField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private string ИННФЛField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private string ИмяField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private string ОтчествоField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private string ФамилияField;
    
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
    public string ИННФЛ {
        get {
            return this.ИННФЛField;
        }
        set {
            if ((object.ReferenceEquals(this.ИННФЛField, value) != true)) {
                this.ИННФЛField = value;
                this.RaisePropertyChanged("ИННФЛ");
            }
        }
    }
    
    [System.Runtime.Serialization.DataMemberAttribute()]
    public string Имя {
        get {
            return this.ИмяField;
        }
        set {
            if ((object.ReferenceEquals(this.ИмяField, value) != true)) {
                this.ИмяField = value;
                this.RaisePropertyChanged("Имя");
            }
        }
    }
    
    [System.Runtime.Serialization.DataMemberAttribute()]
    public string Отчество {
        get {
            return this.ОтчествоField;
        }
        set {
            if ((object.ReferenceEquals(this.ОтчествоField, value) != true)) {
                this.ОтчествоField = value;
                this.RaisePropertyChanged("Отчество");
            }
        }
    }
    
    [System.Runtime.Serialization.DataMemberAttribute()]
    public string Фамилия {
        get {
            return this.ФамилияField;
        }
        set {
            if ((object.ReferenceEquals(this.ФамилияField, value) != true)) {
                this.ФамилияField = value;
                this.RaisePropertyChanged("Фамилия");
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
