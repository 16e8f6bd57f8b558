using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.Serialization;

namespace OBVEVO.CaseBook.CaseBook
{
    [GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
    [DebuggerStepThrough]
    [Serializable]
    [DataContract(Name="SuccessorBase", Namespace="http://schemas.datacontract.org/2004/07/FnsUtils.Gate2FNSService.Model")]
    [KnownType(typeof(OBVEVO.CaseBook.CaseBook.Successor))]
    [KnownType(typeof(OBVEVO.CaseBook.CaseBook.Predecessor))]
    public class SuccessorBase : IExtensibleDataObject, INotifyPropertyChanged
    {
        [NonSerialized]
        private ExtensionDataObject extensionDataField;

        [OptionalField]
        private DateTime EGRULDateField;

        [OptionalField]
        private string FullNameField;

        [OptionalField]
        private string GRNField;

        [OptionalField]
        private string INNField;

        [OptionalField]
        private string OGRNField;

        [OptionalField]
        private string SuccessorTypeCodeField;

        [OptionalField]
        private string SuccessorTypeNameField;

        [BrowsableAttribute(false)]
        public ExtensionDataObject ExtensionData
        {
            get
            {
                return this.extensionDataField;
            }
            set
            {
                this.extensionDataField = value;
            }
        }
        
        [DataMemberAttribute]
        public DateTime EGRULDate
        {
            get
            {
                return this.EGRULDateField;
            }
            set
            {
                if ((this.EGRULDateField.Equals(value) != true))
                {
                    this.EGRULDateField = value;
                    this.RaisePropertyChanged("EGRULDate");
                }
            }
        }
        
        [DataMemberAttribute]
        public string FullName
        {
            get
            {
                return this.FullNameField;
            }
            set
            {
                if ((object.ReferenceEquals(this.FullNameField, value) != true))
                {
                    this.FullNameField = value;
                    this.RaisePropertyChanged("FullName");
                }
            }
        }
        
        [DataMemberAttribute]
        public string GRN
        {
            get
            {
                return this.GRNField;
            }
            set
            {
                if ((object.ReferenceEquals(this.GRNField, value) != true))
                {
                    this.GRNField = value;
                    this.RaisePropertyChanged("GRN");
                }
            }
        }
        
        [DataMemberAttribute]
        public string INN
        {
            get
            {
                return this.INNField;
            }
            set
            {
                if ((object.ReferenceEquals(this.INNField, value) != true))
                {
                    this.INNField = value;
                    this.RaisePropertyChanged("INN");
                }
            }
        }
        
        [DataMemberAttribute]
        public string OGRN
        {
            get
            {
                return this.OGRNField;
            }
            set
            {
                if ((object.ReferenceEquals(this.OGRNField, value) != true))
                {
                    this.OGRNField = value;
                    this.RaisePropertyChanged("OGRN");
                }
            }
        }
        
        [DataMemberAttribute]
        public string SuccessorTypeCode
        {
            get
            {
                return this.SuccessorTypeCodeField;
            }
            set
            {
                if ((object.ReferenceEquals(this.SuccessorTypeCodeField, value) != true))
                {
                    this.SuccessorTypeCodeField = value;
                    this.RaisePropertyChanged("SuccessorTypeCode");
                }
            }
        }
        
        [DataMemberAttribute]
        public string SuccessorTypeName
        {
            get
            {
                return this.SuccessorTypeNameField;
            }
            set
            {
                if ((object.ReferenceEquals(this.SuccessorTypeNameField, value) != true))
                {
                    this.SuccessorTypeNameField = value;
                    this.RaisePropertyChanged("SuccessorTypeName");
                }
            }
        }
        
        public event PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName)
        {
            PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null))
            {
                propertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
