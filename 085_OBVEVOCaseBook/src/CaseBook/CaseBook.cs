namespace OBVEVO.CaseBook.CaseBook {
    using System.Runtime.Serialization;


    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="CaseSessionInfo", Namespace="")]
    public class CaseSessionInfo : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

		[System.Runtime.Serialization.OptionalField(VersionAdded = 1)]
		private string courtField;

		[System.Runtime.Serialization.OptionalField(VersionAdded = 1)]
		private System.DateTime dateField;

		[System.Runtime.Serialization.OptionalField(VersionAdded = 1)]
		private System.DateTime dateUtcField;

		[System.Runtime.Serialization.OptionalField(VersionAdded=1)]
		private System.Guid idField;
        
        [System.Runtime.Serialization.OptionalField(VersionAdded=1)]
        private string judgeField;

		[System.Runtime.Serialization.OptionalField(VersionAdded = 1)]
		private string placeField;

        [System.Runtime.Serialization.OptionalField(VersionAdded=1)]
        private SessionDocumentInfo sessionDocumentField;

        [System.Runtime.Serialization.OptionalField(VersionAdded=1)]
        private string courtTag;
        
        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler propertyChanged;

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
		public string Court
        {
            get 
            {
				return this.courtField;
            }
            set 
            {
				if ((object.ReferenceEquals(this.courtField, value) != true)) {
					this.courtField = value;
                    this.RaisePropertyChanged("Court");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
		public System.DateTime Date
        {
            get 
            {
				return this.dateField;
            }
            set 
            {
				if ((this.dateField.Equals(value) != true)) {
					this.dateField = value;
                    this.RaisePropertyChanged("Date");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
		public System.DateTime DateUtc
		{
			get
			{
				return this.dateUtcField;
			}
			set
			{
				if ((this.dateUtcField.Equals(value) != true))
				{
					this.dateUtcField = value;
					this.RaisePropertyChanged("DateUtc");
				}
			}
		}
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Guid Id {
            get {
                return this.idField;
            }
            set {
                if ((this.idField.Equals(value) != true)) {
                    this.idField = value;
                    this.RaisePropertyChanged("Id");
                }
            }
        }

		[System.Runtime.Serialization.DataMemberAttribute()]
		public string Judge
        {
            get 
            {
				return this.judgeField;
            }
            set 
            {
				if ((object.ReferenceEquals(this.judgeField, value) != true)) {
					this.judgeField = value;
                    this.RaisePropertyChanged("Judge");
                }
            }
        }

		 [System.Runtime.Serialization.DataMemberAttribute()]
		 public string Place {
			  get { return this.placeField; }
			  set {
					if ((object.ReferenceEquals(this.placeField, value) != true)) {
						 this.placeField = value;
						 this.RaisePropertyChanged("Place");
					}
			  }
		 }

		 [System.Runtime.Serialization.DataMemberAttribute()]
		 public SessionDocumentInfo SessionDocument
        {
            get 
            {
				return this.sessionDocumentField;
            }
            set 
            {
				if ((object.ReferenceEquals(this.sessionDocumentField, value) != true)) {
					this.sessionDocumentField = value;
                    this.RaisePropertyChanged("SessionDocument");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order=7)]
        public string CourtTag {
            get {
                return this.courtTag;
            }
            set {
                if ((object.ReferenceEquals(this.courtTag, value) != true)) {
                    this.courtTag = value;
                    this.RaisePropertyChanged("CourtTag");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2 = this.propertyChanged;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged;
                do {
                    propertyChanged = propertyChanged2;
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(propertyChanged, value)));
                    propertyChanged2 = System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, propertyChanged3, propertyChanged);
                } while ((object.ReferenceEquals(propertyChanged2, propertyChanged) != true));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2 = this.propertyChanged;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged;
                do {
                    propertyChanged = propertyChanged2;
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(propertyChanged, value)));
                    propertyChanged2 = System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, propertyChanged3, propertyChanged);
                } while ((object.ReferenceEquals(propertyChanged2, propertyChanged) != true));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

	[System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
	[System.SerializableAttribute()]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	[System.Runtime.Serialization.DataContractAttribute(Name="CaseSessionsV2", Namespace="")]
	public class CaseSessionsV2 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
		 
		 [System.NonSerializedAttribute()]
		 private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
		 
		 [System.Runtime.Serialization.OptionalField(VersionAdded = 1)]
		 private ShortCaseInfo caseInfoField;

		 [System.Runtime.Serialization.OptionalField(VersionAdded = 1)]
		 private CaseSessionInfoV2[] sessionsField;
		 
		 [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
		 private System.ComponentModel.PropertyChangedEventHandler propertyChanged;
		 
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
		 public ShortCaseInfo CaseInfo {
			  get {
					return this.caseInfoField;
			  }
			  set {
					if ((object.ReferenceEquals(this.caseInfoField, value) != true)) {
						 this.caseInfoField = value;
						 this.RaisePropertyChanged("CaseInfo");
					}
			  }
		 }

		 [System.Runtime.Serialization.DataMemberAttribute()]
		 public CaseSessionInfoV2[] Sessions {
			  get {
					return this.sessionsField;
			  }
			  set {
					if ((object.ReferenceEquals(this.sessionsField, value) != true)) {
						 this.sessionsField = value;
						 this.RaisePropertyChanged("Sessions");
					}
			  }
		 }

		 public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
			  add {
					System.ComponentModel.PropertyChangedEventHandler propertyChanged2 = this.propertyChanged;
					System.ComponentModel.PropertyChangedEventHandler propertyChanged;
					do {
						 propertyChanged = propertyChanged2;
						 System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(propertyChanged, value)));
						 propertyChanged2 = System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, propertyChanged3, propertyChanged);
					} while ((object.ReferenceEquals(propertyChanged2, propertyChanged) != true));
			  }
			  remove {
					System.ComponentModel.PropertyChangedEventHandler propertyChanged2 = this.propertyChanged;
					System.ComponentModel.PropertyChangedEventHandler propertyChanged;
					do {
						 propertyChanged = propertyChanged2;
						 System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(propertyChanged, value)));
						 propertyChanged2 = System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, propertyChanged3, propertyChanged);
					} while ((object.ReferenceEquals(propertyChanged2, propertyChanged) != true));
			  }
		 }
		 
		 protected void RaisePropertyChanged(string propertyName) {
			  System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChanged;
			  if ((propertyChanged != null)) {
					propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
			  }
		 }
	}

	[System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="CaseSessionInfoV2", Namespace="")]
    public class CaseSessionInfoV2 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

		[System.Runtime.Serialization.OptionalField(VersionAdded = 1)]
		private string courtField;

		[System.Runtime.Serialization.OptionalField(VersionAdded = 1)]
		private System.DateTime dateField;

		[System.Runtime.Serialization.OptionalField(VersionAdded=1)]
        private System.DateTime dateUtcField;

        [System.Runtime.Serialization.OptionalField(VersionAdded=1)]
        private System.Guid idField;
        
        [System.Runtime.Serialization.OptionalField(VersionAdded=1)]
        private string judgeField;

		[System.Runtime.Serialization.OptionalField(VersionAdded=1)]
		private string placeField;

        [System.Runtime.Serialization.OptionalField(VersionAdded=1)]
        private SessionDocumentInfoV2 sessionDocumentField;

        [System.Runtime.Serialization.OptionalField(VersionAdded=1)]
        private string courtTag;
        
        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.ComponentModel.PropertyChangedEventHandler propertyChanged;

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
		public string Court
        {
            get 
            {
				return this.courtField;
            }
            set 
            {
				if ((object.ReferenceEquals(this.courtField, value) != true)) {
					this.courtField = value;
                    this.RaisePropertyChanged("Court");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
		public System.DateTime Date
        {
            get 
            {
				return this.dateField;
            }
            set 
            {
				if ((this.dateField.Equals(value) != true)) {
					this.dateField = value;
                    this.RaisePropertyChanged("Date");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
		public System.DateTime DateUtc
		{
			get
			{
				return this.dateUtcField;
			}
			set
			{
				if ((this.dateUtcField.Equals(value) != true))
				{
					this.dateUtcField = value;
					this.RaisePropertyChanged("DateUtc");
				}
			}
		}
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Guid Id {
            get {
                return this.idField;
            }
            set {
                if ((this.idField.Equals(value) != true)) {
                    this.idField = value;
                    this.RaisePropertyChanged("Id");
                }
            }
        }

		[System.Runtime.Serialization.DataMemberAttribute()]
		public string Judge
        {
            get 
            {
				return this.judgeField;
            }
            set 
            {
				if ((object.ReferenceEquals(this.judgeField, value) != true)) {
					this.judgeField = value;
                    this.RaisePropertyChanged("Judge");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
		public string Place
        {
            get 
            {
				return this.placeField;
            }
            set 
            {
				if ((object.ReferenceEquals(this.placeField, value) != true)) {
					this.placeField = value;
                    this.RaisePropertyChanged("Place");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
		public SessionDocumentInfoV2 SessionDocument
        {
            get 
            {
				return this.sessionDocumentField;
            }
            set 
            {
				if ((object.ReferenceEquals(this.sessionDocumentField, value) != true)) {
					this.sessionDocumentField = value;
                    this.RaisePropertyChanged("SessionDocument");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute(Order=7)]
        public string CourtTag {
            get {
                return this.courtTag;
            }
            set {
                if ((object.ReferenceEquals(this.courtTag, value) != true)) {
                    this.courtTag = value;
                    this.RaisePropertyChanged("CourtTag");
                }
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2 = this.propertyChanged;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged;
                do {
                    propertyChanged = propertyChanged2;
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(propertyChanged, value)));
                    propertyChanged2 = System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, propertyChanged3, propertyChanged);
                } while ((object.ReferenceEquals(propertyChanged2, propertyChanged) != true));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2 = this.propertyChanged;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged;
                do {
                    propertyChanged = propertyChanged2;
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(propertyChanged, value)));
                    propertyChanged2 = System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, propertyChanged3, propertyChanged);
                } while ((object.ReferenceEquals(propertyChanged2, propertyChanged) != true));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="GetShortDocumentsRequest", Namespace="")]
    public class GetShortDocumentsRequest : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalField(VersionAdded=1)]
        private System.Nullable<System.Guid> caseIdField;
        
        [System.Runtime.Serialization.OptionalField(VersionAdded=1)]
        private string caseNumberField;
        
        [System.Runtime.Serialization.OptionalField(VersionAdded=1)]
        private int countField;
        
        [System.Runtime.Serialization.OptionalField(VersionAdded=1)]
        private System.Nullable<System.DateTime> dateFromField;
        
        [System.Runtime.Serialization.OptionalField(VersionAdded=1)]
        private int pageField;
        
        [System.Runtime.Serialization.OptionalField(VersionAdded=1)]
        private System.Nullable<System.DateTime> publishDateFromField;
        
        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private global::System.ComponentModel.PropertyChangedEventHandler propertyChanged;
        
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
        public System.Nullable<System.Guid> CaseId {
            get {
                return this.caseIdField;
            }
            set {
                if ((this.caseIdField.Equals(value) != true)) {
                    this.caseIdField = value;
                    this.RaisePropertyChanged("CaseId");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string CaseNumber {
            get {
                return this.caseNumberField;
            }
            set {
                if ((object.ReferenceEquals(this.caseNumberField, value) != true)) {
                    this.caseNumberField = value;
                    this.RaisePropertyChanged("CaseNumber");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int Count {
            get {
                return this.countField;
            }
            set {
                if ((this.countField.Equals(value) != true)) {
                    this.countField = value;
                    this.RaisePropertyChanged("Count");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> DateFrom {
            get {
                return this.dateFromField;
            }
            set {
                if ((this.dateFromField.Equals(value) != true)) {
                    this.dateFromField = value;
                    this.RaisePropertyChanged("DateFrom");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int Page {
            get {
                return this.pageField;
            }
            set {
                if ((this.pageField.Equals(value) != true)) {
                    this.pageField = value;
                    this.RaisePropertyChanged("Page");
                }
            }
        }

		[System.Runtime.Serialization.DataMemberAttribute()]
		public System.Nullable<System.DateTime> PublishDateFrom {
            get {
                return this.publishDateFromField;
            }
            set {
                if ((this.publishDateFromField.Equals(value) != true)) {
                    this.publishDateFromField = value;
                    this.RaisePropertyChanged("PublishDateFrom");
                }
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2 = this.propertyChanged;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged;
                do {
                    propertyChanged = propertyChanged2;
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(propertyChanged, value)));
                    propertyChanged2 = System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, propertyChanged3, propertyChanged);
                } while ((object.ReferenceEquals(propertyChanged2, propertyChanged) != true));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2 = this.propertyChanged;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged;
                do {
                    propertyChanged = propertyChanged2;
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(propertyChanged, value)));
                    propertyChanged2 = System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, propertyChanged3, propertyChanged);
                } while ((object.ReferenceEquals(propertyChanged2, propertyChanged) != true));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="PagedResultOfDocumentInfoNcCATIYq", Namespace="http://schemas.datacontract.org/2004/07/Bridetec.Common.Data")]
    public class PagedResultOfDocumentInfoNcCATIYq : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

		[System.Runtime.Serialization.OptionalField(VersionAdded = 1)]
		private DocumentInfo[] itemsField;

        [System.Runtime.Serialization.OptionalField(VersionAdded=1)]
        private int pageField;

        [System.Runtime.Serialization.OptionalField(VersionAdded=1)]
        private int pageSizeField;

        [System.Runtime.Serialization.OptionalField(VersionAdded=1)]
        private int pagesCountField;

        [System.Runtime.Serialization.OptionalField(VersionAdded=1)]
        private long totalCountField;
        
        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private global::System.ComponentModel.PropertyChangedEventHandler propertyChanged;
        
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
		public DocumentInfo[] Items
        {
            get 
            {
				return this.itemsField;
            }
            set 
            {
				if ((object.ReferenceEquals(this.itemsField, value) != true)) {
					this.itemsField = value;
                    this.RaisePropertyChanged("Items");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int Page {
            get {
                return this.pageField;
            }
            set {
                if ((this.pageField.Equals(value) != true)) {
                    this.pageField = value;
                    this.RaisePropertyChanged("Page");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int PageSize {
            get {
                return this.pageSizeField;
            }
            set {
                if ((this.pageSizeField.Equals(value) != true)) {
                    this.pageSizeField = value;
                    this.RaisePropertyChanged("PageSize");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int PagesCount {
            get {
                return this.pagesCountField;
            }
            set {
                if ((this.pagesCountField.Equals(value) != true)) {
                    this.pagesCountField = value;
                    this.RaisePropertyChanged("PagesCount");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public long TotalCount {
            get {
                return this.totalCountField;
            }
            set {
                if ((this.totalCountField.Equals(value) != true)) {
                    this.totalCountField = value;
                    this.RaisePropertyChanged("TotalCount");
                }
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2 = this.propertyChanged;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged;
                do {
                    propertyChanged = propertyChanged2;
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(propertyChanged, value)));
                    propertyChanged2 = System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, propertyChanged3, propertyChanged);
                } while ((object.ReferenceEquals(propertyChanged2, propertyChanged) != true));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2 = this.propertyChanged;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged;
                do {
                    propertyChanged = propertyChanged2;
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(propertyChanged, value)));
                    propertyChanged2 = System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, propertyChanged3, propertyChanged);
                } while ((object.ReferenceEquals(propertyChanged2, propertyChanged) != true));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="GetCaseDocumentsArbitrExV2Request", Namespace="")]
    public class GetCaseDocumentsArbitrExV2Request : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalField(VersionAdded=1)]
        private System.Nullable<System.Guid> caseIdField;
        
        [System.Runtime.Serialization.OptionalField(VersionAdded=1)]
        private string caseNumberField;
        
        [System.Runtime.Serialization.OptionalField(VersionAdded=1)]
        private System.Nullable<int> countField;
        
        [System.Runtime.Serialization.OptionalField(VersionAdded=1)]
        private System.Nullable<int> pageField;

		[System.Runtime.Serialization.OptionalField(VersionAdded = 1)]
		private System.Nullable<System.DateTime> dateFromField;
        
        [System.Runtime.Serialization.OptionalField(VersionAdded=1)]
        private System.Nullable<System.DateTime> publishDateFromField;

		[System.Runtime.Serialization.OptionalField(VersionAdded=1)]
		private System.Nullable<System.DateTime> changeDateFromField;
        
        [global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        private global::System.ComponentModel.PropertyChangedEventHandler propertyChanged;
        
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
        public System.Nullable<System.Guid> CaseId {
            get {
                return this.caseIdField;
            }
            set {
                if ((this.caseIdField.Equals(value) != true)) {
                    this.caseIdField = value;
                    this.RaisePropertyChanged("CaseId");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string CaseNumber {
            get {
                return this.caseNumberField;
            }
            set {
                if ((object.ReferenceEquals(this.caseNumberField, value) != true)) {
                    this.caseNumberField = value;
                    this.RaisePropertyChanged("CaseNumber");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> Count {
            get {
                return this.countField;
            }
            set {
                if ((this.countField.Equals(value) != true)) {
                    this.countField = value;
                    this.RaisePropertyChanged("Count");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> Page {
            get {
                return this.pageField;
            }
            set {
                if ((this.pageField.Equals(value) != true)) {
                    this.pageField = value;
                    this.RaisePropertyChanged("Page");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=4)]
        public System.Nullable<System.DateTime> DateFrom {
            get {
                return this.dateFromField;
            }
            set {
                if ((this.dateFromField.Equals(value) != true)) {
                    this.dateFromField = value;
                    this.RaisePropertyChanged("DateFrom");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=5)]
        public System.Nullable<System.DateTime> PublishDateFrom {
            get {
                return this.publishDateFromField;
            }
            set {
                if ((this.publishDateFromField.Equals(value) != true)) {
                    this.publishDateFromField = value;
                    this.RaisePropertyChanged("PublishDateFrom");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=6)]
        public System.Nullable<System.DateTime> ChangeDateFrom {
            get {
                return this.changeDateFromField;
            }
            set {
                if ((this.changeDateFromField.Equals(value) != true)) {
                    this.changeDateFromField = value;
                    this.RaisePropertyChanged("ChangeDateFrom");
                }
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2 = this.propertyChanged;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged;
                do {
                    propertyChanged = propertyChanged2;
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(propertyChanged, value)));
                    propertyChanged2 = System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, propertyChanged3, propertyChanged);
                } while ((object.ReferenceEquals(propertyChanged2, propertyChanged) != true));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2 = this.propertyChanged;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged;
                do {
                    propertyChanged = propertyChanged2;
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(propertyChanged, value)));
                    propertyChanged2 = System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, propertyChanged3, propertyChanged);
                } while ((object.ReferenceEquals(propertyChanged2, propertyChanged) != true));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
