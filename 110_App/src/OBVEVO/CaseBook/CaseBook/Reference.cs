using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.Serialization;

namespace OBVEVO.CaseBook.CaseBook
{
    [Serializable]
    [DebuggerStepThrough]
    [GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
    [DataContract(Name = "SearchOrganizationRequest", Namespace = "")]
    public class SearchOrganizationRequest : IExtensibleDataObject, INotifyPropertyChanged
    {
        [NonSerialized]
        private ExtensionDataObject extensionDataField;

        [OptionalField]
        private string AddressField;

        [OptionalField]
        private string ChiefNameField;

        [OptionalField]
        private int CountField;

        [OptionalField]
        private string InnField;

        [OptionalField]
        private string NameField;

        [OptionalField]
        private bool NeedBranchesField;

        [OptionalField]
        private string OgrnField;

        [OptionalField]
        private int PageField;

        [OptionalField]
        private long RegionCodeField;

        [OptionalField]
        private OrganizationStatus StatusField;

        [OptionalField]
        private FuzzyModeEnum SearchModeField;

        [OptionalField]
        private string OkvedField;

        [OptionalField]
        private string Okved2Field;

        [Browsable(false)]
        public ExtensionDataObject ExtensionData
        {
            get { return this.extensionDataField; }
            set { this.extensionDataField = value; }
        }

        [DataMember]
        public string Address
        {
            get { return this.AddressField; }
            set
            {
                if (!ReferenceEquals(this.AddressField, value))
                {
                    this.AddressField = value;
                    this.RaisePropertyChanged("Address");
                }
            }
        }

        [DataMember]
        public string ChiefName
        {
            get { return this.ChiefNameField; }
            set
            {
                if (!ReferenceEquals(this.ChiefNameField, value))
                {
                    this.ChiefNameField = value;
                    this.RaisePropertyChanged("ChiefName");
                }
            }
        }

        [DataMember]
        public int Count
        {
            get { return this.CountField; }
            set
            {
                if (!this.CountField.Equals(value))
                {
                    this.CountField = value;
                    this.RaisePropertyChanged("Count");
                }
            }
        }

        [DataMember]
        public string Inn
        {
            get { return this.InnField; }
            set
            {
                if (!ReferenceEquals(this.InnField, value))
                {
                    this.InnField = value;
                    this.RaisePropertyChanged("Inn");
                }
            }
        }

        [DataMember]
        public string Name
        {
            get { return this.NameField; }
            set
            {
                if (!ReferenceEquals(this.NameField, value))
                {
                    this.NameField = value;
                    this.RaisePropertyChanged("Name");
                }
            }
        }

        [DataMember]
        public bool NeedBranches
        {
            get { return this.NeedBranchesField; }
            set
            {
                if (!this.NeedBranchesField.Equals(value))
                {
                    this.NeedBranchesField = value;
                    this.RaisePropertyChanged("NeedBranches");
                }
            }
        }

        [DataMember]
        public string Ogrn
        {
            get { return this.OgrnField; }
            set
            {
                if (!ReferenceEquals(this.OgrnField, value))
                {
                    this.OgrnField = value;
                    this.RaisePropertyChanged("Ogrn");
                }
            }
        }

        [DataMember]
        public int Page
        {
            get { return this.PageField; }
            set
            {
                if (!this.PageField.Equals(value))
                {
                    this.PageField = value;
                    this.RaisePropertyChanged("Page");
                }
            }
        }

        [DataMember]
        public long RegionCode
        {
            get { return this.RegionCodeField; }
            set
            {
                if (!this.RegionCodeField.Equals(value))
                {
                    this.RegionCodeField = value;
                    this.RaisePropertyChanged("RegionCode");
                }
            }
        }

        [DataMember]
        public OrganizationStatus Status
        {
            get { return this.StatusField; }
            set
            {
                if (!this.StatusField.Equals(value))
                {
                    this.StatusField = value;
                    this.RaisePropertyChanged("Status");
                }
            }
        }

        [DataMember(Order = 10)]
        public FuzzyModeEnum SearchMode
        {
            get { return this.SearchModeField; }
            set
            {
                if (!this.SearchModeField.Equals(value))
                {
                    this.SearchModeField = value;
                    this.RaisePropertyChanged("SearchMode");
                }
            }
        }

        [DataMember(Order = 11)]
        public string Okved
        {
            get { return this.OkvedField; }
            set
            {
                if (!ReferenceEquals(this.OkvedField, value))
                {
                    this.OkvedField = value;
                    this.RaisePropertyChanged("Okved");
                }
            }
        }

        [DataMember(Order = 12)]
        public string Okved2
        {
            get { return this.Okved2Field; }
            set
            {
                if (!ReferenceEquals(this.Okved2Field, value))
                {
                    this.Okved2Field = value;
                    this.RaisePropertyChanged("Okved2");
                }
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected void RaisePropertyChanged(string propertyName)
        {
            PropertyChangedEventHandler handler = this.PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [Serializable]
    [DebuggerStepThrough]
    [GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
    [DataContract(Name = "PagedResultOfShortOrganizationInfoNcCATIYq", Namespace = "http://schemas.datacontract.org/2004/07/Parcsis.Common.Data")]
    public class PagedResultOfShortOrganizationInfoNcCATIYq : IExtensibleDataObject, INotifyPropertyChanged
    {
        [NonSerialized]
        private ExtensionDataObject extensionDataField;

        [OptionalField]
        private ShortOrganizationInfo[] ItemsField;

        [OptionalField]
        private int PageField;

        [OptionalField]
        private int PageSizeField;

        [OptionalField]
        private int PagesCountField;

        [OptionalField]
        private long TotalCountField;

        [Browsable(false)]
        public ExtensionDataObject ExtensionData
        {
            get { return this.extensionDataField; }
            set { this.extensionDataField = value; }
        }

        [DataMember]
        public ShortOrganizationInfo[] Items
        {
            get { return this.ItemsField; }
            set
            {
                if (!ReferenceEquals(this.ItemsField, value))
                {
                    this.ItemsField = value;
                    this.RaisePropertyChanged("Items");
                }
            }
        }

        [DataMember]
        public int Page
        {
            get { return this.PageField; }
            set
            {
                if (!this.PageField.Equals(value))
                {
                    this.PageField = value;
                    this.RaisePropertyChanged("Page");
                }
            }
        }

        [DataMember]
        public int PageSize
        {
            get { return this.PageSizeField; }
            set
            {
                if (!this.PageSizeField.Equals(value))
                {
                    this.PageSizeField = value;
                    this.RaisePropertyChanged("PageSize");
                }
            }
        }

        [DataMember]
        public int PagesCount
        {
            get { return this.PagesCountField; }
            set
            {
                if (!this.PagesCountField.Equals(value))
                {
                    this.PagesCountField = value;
                    this.RaisePropertyChanged("PagesCount");
                }
            }
        }

        [DataMember]
        public long TotalCount
        {
            get { return this.TotalCountField; }
            set
            {
                if (!this.TotalCountField.Equals(value))
                {
                    this.TotalCountField = value;
                    this.RaisePropertyChanged("TotalCount");
                }
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected void RaisePropertyChanged(string propertyName)
        {
            PropertyChangedEventHandler handler = this.PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [Serializable]
    [DebuggerStepThrough]
    [GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
    [DataContract(Name = "ShortOrganizationInfo", Namespace = "")]
    [KnownType(typeof(AffiliationInfo))]
    [KnownType(typeof(AffiliationItem))]
    public class ShortOrganizationInfo : IExtensibleDataObject, INotifyPropertyChanged
    {
        [NonSerialized]
        private ExtensionDataObject extensionDataField;

        [OptionalField]
        private string AddressField;

        [OptionalField]
        private double CapitalField;

        [OptionalField]
        private string ChiefInnField;

        [OptionalField]
        private string ChiefNameField;

        [OptionalField]
        private string EmailField;

        [OptionalField]
        private string EnglishNameField;

        [OptionalField]
        private string InnField;

        [OptionalField]
        private bool IsBranchField;

        [OptionalField]
        private string KppField;

        [OptionalField]
        private string MainOkvedCodeField;

        [OptionalField]
        private string MainOkvedNameField;

        [OptionalField]
        private string NameField;

        [OptionalField]
        private string OgrnField;

        [OptionalField]
        private string OkpoField;

        [OptionalField]
        private string OpfField;

        [OptionalField]
        private string PhoneField;

        [OptionalField]
        private long RegionCodeField;

        [OptionalField]
        private string RegionNameField;

        [OptionalField]
        private DateTime RegistrationDateField;

        [OptionalField]
        private string ShortNameField;

        [OptionalField]
        private string StatusField;

        [OptionalField]
        private string MainOkvedVersionField;

        [Browsable(false)]
        public ExtensionDataObject ExtensionData
        {
            get { return this.extensionDataField; }
            set { this.extensionDataField = value; }
        }

        [DataMember]
        public string Address
        {
            get { return this.AddressField; }
            set
            {
                if (!ReferenceEquals(this.AddressField, value))
                {
                    this.AddressField = value;
                    this.RaisePropertyChanged("Address");
                }
            }
        }

        [DataMember]
        public double Capital
        {
            get { return this.CapitalField; }
            set
            {
                if (!this.CapitalField.Equals(value))
                {
                    this.CapitalField = value;
                    this.RaisePropertyChanged("Capital");
                }
            }
        }

        [DataMember]
        public string ChiefInn
        {
            get { return this.ChiefInnField; }
            set
            {
                if (!ReferenceEquals(this.ChiefInnField, value))
                {
                    this.ChiefInnField = value;
                    this.RaisePropertyChanged("ChiefInn");
                }
            }
        }

        [DataMember]
        public string ChiefName
        {
            get { return this.ChiefNameField; }
            set
            {
                if (!ReferenceEquals(this.ChiefNameField, value))
                {
                    this.ChiefNameField = value;
                    this.RaisePropertyChanged("ChiefName");
                }
            }
        }

        [DataMember]
        public string Email
        {
            get { return this.EmailField; }
            set
            {
                if (!ReferenceEquals(this.EmailField, value))
                {
                    this.EmailField = value;
                    this.RaisePropertyChanged("Email");
                }
            }
        }

        [DataMember]
        public string EnglishName
        {
            get { return this.EnglishNameField; }
            set
            {
                if (!ReferenceEquals(this.EnglishNameField, value))
                {
                    this.EnglishNameField = value;
                    this.RaisePropertyChanged("EnglishName");
                }
            }
        }

        [DataMember]
        public string Inn
        {
            get { return this.InnField; }
            set
            {
                if (!ReferenceEquals(this.InnField, value))
                {
                    this.InnField = value;
                    this.RaisePropertyChanged("Inn");
                }
            }
        }

        [DataMember]
        public bool IsBranch
        {
            get { return this.IsBranchField; }
            set
            {
                if (!this.IsBranchField.Equals(value))
                {
                    this.IsBranchField = value;
                    this.RaisePropertyChanged("IsBranch");
                }
            }
        }

        [DataMember]
        public string Kpp
        {
            get { return this.KppField; }
            set
            {
                if (!ReferenceEquals(this.KppField, value))
                {
                    this.KppField = value;
                    this.RaisePropertyChanged("Kpp");
                }
            }
        }

        [DataMember]
        public string MainOkvedCode
        {
            get { return this.MainOkvedCodeField; }
            set
            {
                if (!ReferenceEquals(this.MainOkvedCodeField, value))
                {
                    this.MainOkvedCodeField = value;
                    this.RaisePropertyChanged("MainOkvedCode");
                }
            }
        }

        [DataMember]
        public string MainOkvedName
        {
            get { return this.MainOkvedNameField; }
            set
            {
                if (!ReferenceEquals(this.MainOkvedNameField, value))
                {
                    this.MainOkvedNameField = value;
                    this.RaisePropertyChanged("MainOkvedName");
                }
            }
        }

        [DataMember]
        public string Name
        {
            get { return this.NameField; }
            set
            {
                if (!ReferenceEquals(this.NameField, value))
                {
                    this.NameField = value;
                    this.RaisePropertyChanged("Name");
                }
            }
        }

        [DataMember]
        public string Ogrn
        {
            get { return this.OgrnField; }
            set
            {
                if (!ReferenceEquals(this.OgrnField, value))
                {
                    this.OgrnField = value;
                    this.RaisePropertyChanged("Ogrn");
                }
            }
        }

        [DataMember]
        public string Okpo
        {
            get { return this.OkpoField; }
            set
            {
                if (!ReferenceEquals(this.OkpoField, value))
                {
                    this.OkpoField = value;
                    this.RaisePropertyChanged("Okpo");
                }
            }
        }

        [DataMember]
        public string Opf
        {
            get { return this.OpfField; }
            set
            {
                if (!ReferenceEquals(this.OpfField, value))
                {
                    this.OpfField = value;
                    this.RaisePropertyChanged("Opf");
                }
            }
        }

        [DataMember]
        public string Phone
        {
            get { return this.PhoneField; }
            set
            {
                if (!ReferenceEquals(this.PhoneField, value))
                {
                    this.PhoneField = value;
                    this.RaisePropertyChanged("Phone");
                }
            }
        }

        [DataMember]
        public long RegionCode
        {
            get { return this.RegionCodeField; }
            set
            {
                if (!this.RegionCodeField.Equals(value))
                {
                    this.RegionCodeField = value;
                    this.RaisePropertyChanged("RegionCode");
                }
            }
        }

        [DataMember]
        public string RegionName
        {
            get { return this.RegionNameField; }
            set
            {
                if (!ReferenceEquals(this.RegionNameField, value))
                {
                    this.RegionNameField = value;
                    this.RaisePropertyChanged("RegionName");
                }
            }
        }

        [DataMember]
        public DateTime RegistrationDate
        {
            get { return this.RegistrationDateField; }
            set
            {
                if (!this.RegistrationDateField.Equals(value))
                {
                    this.RegistrationDateField = value;
                    this.RaisePropertyChanged("RegistrationDate");
                }
            }
        }

        [DataMember]
        public string ShortName
        {
            get { return this.ShortNameField; }
            set
            {
                if (!ReferenceEquals(this.ShortNameField, value))
                {
                    this.ShortNameField = value;
                    this.RaisePropertyChanged("ShortName");
                }
            }
        }

        [DataMember]
        public string Status
        {
            get { return this.StatusField; }
            set
            {
                if (!ReferenceEquals(this.StatusField, value))
                {
                    this.StatusField = value;
                    this.RaisePropertyChanged("Status");
                }
            }
        }

        [DataMember(Order = 21)]
        public string MainOkvedVersion
        {
            get { return this.MainOkvedVersionField; }
            set
            {
                if (!ReferenceEquals(this.MainOkvedVersionField, value))
                {
                    this.MainOkvedVersionField = value;
                    this.RaisePropertyChanged("MainOkvedVersion");
                }
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected void RaisePropertyChanged(string propertyName)
        {
            PropertyChangedEventHandler handler = this.PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [Serializable]
    [DebuggerStepThrough]
    [GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
    [DataContract(Name = "AffiliationInfo", Namespace = "")]
    public class AffiliationInfo : ShortOrganizationInfo
    {
        [OptionalField]
        private AffiliationItem[] AffiliatedField;

        [OptionalField]
        private string ChiefPostField;

        [OptionalField]
        private FounderInfo[] FoundersField;

        [DataMember]
        public AffiliationItem[] Affiliated
        {
            get { return this.AffiliatedField; }
            set
            {
                if (!ReferenceEquals(this.AffiliatedField, value))
                {
                    this.AffiliatedField = value;
                    this.RaisePropertyChanged("Affiliated");
                }
            }
        }

        [DataMember]
        public string ChiefPost
        {
            get { return this.ChiefPostField; }
            set
            {
                if (!ReferenceEquals(this.ChiefPostField, value))
                {
                    this.ChiefPostField = value;
                    this.RaisePropertyChanged("ChiefPost");
                }
            }
        }

        [DataMember]
        public FounderInfo[] Founders
        {
            get { return this.FoundersField; }
            set
            {
                if (!ReferenceEquals(this.FoundersField, value))
                {
                    this.FoundersField = value;
                    this.RaisePropertyChanged("Founders");
                }
            }
        }
    }

    [Serializable]
    [DebuggerStepThrough]
    [GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
    [DataContract(Name = "AffiliationItem", Namespace = "")]
    public class AffiliationItem : ShortOrganizationInfo
    {
        [OptionalField]
        private string ChiefPostField;

        [OptionalField]
        private FounderInfo[] FoundersField;

        [OptionalField]
        private DateTime StatusDateField;

        [OptionalField]
        private AffiliationType TypeField;

        [DataMember]
        public string ChiefPost
        {
            get { return this.ChiefPostField; }
            set
            {
                if (!ReferenceEquals(this.ChiefPostField, value))
                {
                    this.ChiefPostField = value;
                    this.RaisePropertyChanged("ChiefPost");
                }
            }
        }

        [DataMember]
        public FounderInfo[] Founders
        {
            get { return this.FoundersField; }
            set
            {
                if (!ReferenceEquals(this.FoundersField, value))
                {
                    this.FoundersField = value;
                    this.RaisePropertyChanged("Founders");
                }
            }
        }

        [DataMember]
        public DateTime StatusDate
        {
            get { return this.StatusDateField; }
            set
            {
                if (!this.StatusDateField.Equals(value))
                {
                    this.StatusDateField = value;
                    this.RaisePropertyChanged("StatusDate");
                }
            }
        }

        [DataMember]
        public AffiliationType Type
        {
            get { return this.TypeField; }
            set
            {
                if (!this.TypeField.Equals(value))
                {
                    this.TypeField = value;
                    this.RaisePropertyChanged("Type");
                }
            }
        }
    }

    [Serializable]
    [DebuggerStepThrough]
    [GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
    [DataContract(Name = "GetAffiliationInfoRequest", Namespace = "")]
    public class GetAffiliationInfoRequest : IExtensibleDataObject, INotifyPropertyChanged
    {
        [NonSerialized]
        private ExtensionDataObject extensionDataField;

        [OptionalField]
        private string InnField;

        [OptionalField]
        private string NameField;

        [OptionalField]
        private string OgrnField;

        [Browsable(false)]
        public ExtensionDataObject ExtensionData
        {
            get { return this.extensionDataField; }
            set { this.extensionDataField = value; }
        }

        [DataMember]
        public string Inn
        {
            get { return this.InnField; }
            set
            {
                if (!ReferenceEquals(this.InnField, value))
                {
                    this.InnField = value;
                    this.RaisePropertyChanged("Inn");
                }
            }
        }

        [DataMember]
        public string Name
        {
            get { return this.NameField; }
            set
            {
                if (!ReferenceEquals(this.NameField, value))
                {
                    this.NameField = value;
                    this.RaisePropertyChanged("Name");
                }
            }
        }

        [DataMember]
        public string Ogrn
        {
            get { return this.OgrnField; }
            set
            {
                if (!ReferenceEquals(this.OgrnField, value))
                {
                    this.OgrnField = value;
                    this.RaisePropertyChanged("Ogrn");
                }
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected void RaisePropertyChanged(string propertyName)
        {
            PropertyChangedEventHandler handler = this.PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [Serializable]
    [DebuggerStepThrough]
    [GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
    [DataContract(Name = "AccessibleAccountingInfoYearsRequest", Namespace = "")]
    public class AccessibleAccountingInfoYearsRequest : IExtensibleDataObject, INotifyPropertyChanged
    {
        [NonSerialized]
        private ExtensionDataObject extensionDataField;

        [OptionalField]
        private string InnField;

        [OptionalField]
        private string OgrnField;

        [Browsable(false)]
        public ExtensionDataObject ExtensionData
        {
            get { return this.extensionDataField; }
            set { this.extensionDataField = value; }
        }

        [DataMember]
        public string Inn
        {
            get { return this.InnField; }
            set
            {
                if (!ReferenceEquals(this.InnField, value))
                {
                    this.InnField = value;
                    this.RaisePropertyChanged("Inn");
                }
            }
        }

        [DataMember]
        public string Ogrn
        {
            get { return this.OgrnField; }
            set
            {
                if (!ReferenceEquals(this.OgrnField, value))
                {
                    this.OgrnField = value;
                    this.RaisePropertyChanged("Ogrn");
                }
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected void RaisePropertyChanged(string propertyName)
        {
            PropertyChangedEventHandler handler = this.PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [Serializable]
    [DebuggerStepThrough]
    [GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
    [DataContract(Name = "AccountingInfoRequest", Namespace = "")]
    public class AccountingInfoRequest : IExtensibleDataObject, INotifyPropertyChanged
    {
        [NonSerialized]
        private ExtensionDataObject extensionDataField;

        [OptionalField]
        private string InnField;

        [OptionalField]
        private int YearField;

        [Browsable(false)]
        public ExtensionDataObject ExtensionData
        {
            get { return this.extensionDataField; }
            set { this.extensionDataField = value; }
        }

        [DataMember]
        public string Inn
        {
            get { return this.InnField; }
            set
            {
                if (!ReferenceEquals(this.InnField, value))
                {
                    this.InnField = value;
                    this.RaisePropertyChanged("Inn");
                }
            }
        }

        [DataMember]
        public int Year
        {
            get { return this.YearField; }
            set
            {
                if (!this.YearField.Equals(value))
                {
                    this.YearField = value;
                    this.RaisePropertyChanged("Year");
                }
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected void RaisePropertyChanged(string propertyName)
        {
            PropertyChangedEventHandler handler = this.PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [Serializable]
    [DebuggerStepThrough]
    [GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
    [DataContract(Name = "AccountingInfo", Namespace = "")]
    public class AccountingInfo : IExtensibleDataObject, INotifyPropertyChanged
    {
        [NonSerialized]
        private ExtensionDataObject extensionDataField;

        [OptionalField]
        private string InnField;

        [OptionalField]
        private int YearField;

        [OptionalField]
        private BooReport[] ReportsField;

        [Browsable(false)]
        public ExtensionDataObject ExtensionData
        {
            get { return this.extensionDataField; }
            set { this.extensionDataField = value; }
        }

        [DataMember]
        public string Inn
        {
            get { return this.InnField; }
            set
            {
                if (!ReferenceEquals(this.InnField, value))
                {
                    this.InnField = value;
                    this.RaisePropertyChanged("Inn");
                }
            }
        }

        [DataMember]
        public int Year
        {
            get { return this.YearField; }
            set
            {
                if (!this.YearField.Equals(value))
                {
                    this.YearField = value;
                    this.RaisePropertyChanged("Year");
                }
            }
        }

        [DataMember(Order = 2)]
        public BooReport[] Reports
        {
            get { return this.ReportsField; }
            set
            {
                if (!ReferenceEquals(this.ReportsField, value))
                {
                    this.ReportsField = value;
                    this.RaisePropertyChanged("Reports");
                }
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected void RaisePropertyChanged(string propertyName)
        {
            PropertyChangedEventHandler handler = this.PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [Serializable]
    [DebuggerStepThrough]
    [GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
    [DataContract(Name = "BooReport", Namespace = "")]
    public class BooReport : IExtensibleDataObject, INotifyPropertyChanged
    {
        [NonSerialized]
        private ExtensionDataObject extensionDataField;

        [OptionalField]
        private int IndexField;

        [OptionalField]
        private string NameField;

        [OptionalField]
        private BooTable[] TablesField;

        [Browsable(false)]
        public ExtensionDataObject ExtensionData
        {
            get { return this.extensionDataField; }
            set { this.extensionDataField = value; }
        }

        [DataMember]
        public int Index
        {
            get { return this.IndexField; }
            set
            {
                if (!this.IndexField.Equals(value))
                {
                    this.IndexField = value;
                    this.RaisePropertyChanged("Index");
                }
            }
        }

        [DataMember]
        public string Name
        {
            get { return this.NameField; }
            set
            {
                if (!ReferenceEquals(this.NameField, value))
                {
                    this.NameField = value;
                    this.RaisePropertyChanged("Name");
                }
            }
        }

        [DataMember]
        public BooTable[] Tables
        {
            get { return this.TablesField; }
            set
            {
                if (!ReferenceEquals(this.TablesField, value))
                {
                    this.TablesField = value;
                    this.RaisePropertyChanged("Tables");
                }
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected void RaisePropertyChanged(string propertyName)
        {
            PropertyChangedEventHandler handler = this.PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
