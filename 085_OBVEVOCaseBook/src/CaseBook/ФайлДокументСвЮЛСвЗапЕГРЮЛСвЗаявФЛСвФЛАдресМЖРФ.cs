namespace OBVEVO.CaseBook.CaseBook {


[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
[System.Runtime.Serialization.DataContractAttribute(Name="ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛАдресМЖРФ", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
[System.SerializableAttribute()]
public class ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛСвФЛАдресМЖРФ : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
    
    [System.NonSerializedAttribute()]
    private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private ГРНДатаТип1 ГРНДатаИсprField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private ГородТип1 ГородField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private string ДомField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private string ИндексField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private string КварtField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private string КодАдрКладрField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private string КодРегионField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private string КорпусField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private НаселПунктТип1 НаселПунктField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private РайонТип1 РайонField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private РегионТип1 РегионField;
    
    [System.Runtime.Serialization.OptionalFieldAttribute()]
    private УлицаТип1 УлицаField;
    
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
    public ГородТип1 Город {
        get {
            return this.ГородField;
        }
        set {
            if ((object.ReferenceEquals(this.ГородField, value) != true)) {
                this.ГородField = value;
                this.RaisePropertyChanged("Город");
            }
        }
    }
    
    [System.Runtime.Serialization.DataMemberAttribute()]
    public string Дом {
        get {
            return this.ДомField;
        }
        set {
            if ((object.ReferenceEquals(this.ДомField, value) != true)) {
                this.ДомField = value;
                this.RaisePropertyChanged("Дом");
            }
        }
    }
    
    [System.Runtime.Serialization.DataMemberAttribute()]
    public string Индекс {
        get {
            return this.ИндексField;
        }
        set {
            if ((object.ReferenceEquals(this.ИндексField, value) != true)) {
                this.ИндексField = value;
                this.RaisePropertyChanged("Индекс");
            }
        }
    }
    
    [System.Runtime.Serialization.DataMemberAttribute()]
    public string Кварт {
        get {
            return this.КварtField;
        }
        set {
            if ((object.ReferenceEquals(this.КварtField, value) != true)) {
                this.КварtField = value;
                this.RaisePropertyChanged("Кварт");
            }
        }
    }
    
    [System.Runtime.Serialization.DataMemberAttribute()]
    public string КодАдрКладр {
        get {
            return this.КодАдрКладрField;
        }
        set {
            if ((object.ReferenceEquals(this.КодАдрКладрField, value) != true)) {
                this.КодАдрКладрField = value;
                this.RaisePropertyChanged("КодАдрКладр");
            }
        }
    }
    
    [System.Runtime.Serialization.DataMemberAttribute()]
    public string КодРегион {
        get {
            return this.КодРегионField;
        }
        set {
            if ((object.ReferenceEquals(this.КодРегионField, value) != true)) {
                this.КодРегионField = value;
                this.RaisePropertyChanged("КодРегион");
            }
        }
    }
    
    [System.Runtime.Serialization.DataMemberAttribute()]
    public string Корпус {
        get {
            return this.КорпусField;
        }
        set {
            if ((object.ReferenceEquals(this.КорпусField, value) != true)) {
                this.КорпусField = value;
                this.RaisePropertyChanged("Корпус");
            }
        }
    }
    
    [System.Runtime.Serialization.DataMemberAttribute()]
    public НаселПунктТип1 НаселПункт {
        get {
            return this.НаселПунктField;
        }
        set {
            if ((object.ReferenceEquals(this.НаселПунктField, value) != true)) {
                this.НаселПунктField = value;
                this.RaisePropertyChanged("НаселПункт");
            }
        }
    }
    
    [System.Runtime.Serialization.DataMemberAttribute()]
    public РайонТип1 Район {
        get {
            return this.РайонField;
        }
        set {
            if ((object.ReferenceEquals(this.РайонField, value) != true)) {
                this.РайонField = value;
                this.RaisePropertyChanged("Район");
            }
        }
    }
    
    [System.Runtime.Serialization.DataMemberAttribute()]
    public РегионТип1 Регион {
        get {
            return this.РегионField;
        }
        set {
            if ((object.ReferenceEquals(this.РегионField, value) != true)) {
                this.РегионField = value;
                this.RaisePropertyChanged("Регион");
            }
        }
    }
    
    [System.Runtime.Serialization.DataMemberAttribute()]
    public УлицаТип1 Улица {
        get {
            return this.УлицаField;
        }
        set {
            if ((object.ReferenceEquals(this.УлицаField, value) != true)) {
                this.УлицаField = value;
                this.RaisePropertyChanged("Улица");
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
