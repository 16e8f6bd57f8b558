using App.Resources;
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.IO;
using System.Runtime.Serialization;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;


namespace CreditorRegistry
{

    //****************************************************************************************
    //Типизированный набор данных по должникам
    //****************************************************************************************

    [Serializable]
    [DesignerCategory("code")]
    [ToolboxItem(true)]
    [XmlSchemaProvider("GetTypedDataSetSchema")]
    [XmlRoot("DeptorsDebtDS")]
    [System.ComponentModel.Design.HelpKeyword("vs.data.DataSet")]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class DebtorsDataSet : DataSet
    {
        private DebtorsTable tableDebtors;

        private System.Data.SchemaSerializationMode schemaSerializationMode;

        public DebtorsDataSet()
        {
            schemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema;
            BeginInit();
            InitClass();
            CollectionChangeEventHandler schemaChangedHandler = SchemaChanged;
            Tables.CollectionChanged += schemaChangedHandler;
            Relations.CollectionChanged += schemaChangedHandler;
            EndInit();
        }

        protected DebtorsDataSet(SerializationInfo info, StreamingContext context) : base(info, context, false)
        {
            schemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema;
            if (IsBinarySerialized(info, context))
            {
                BindTable(false);
                CollectionChangeEventHandler binaryHandler = SchemaChanged;
                TableCollection.CollectionChanged += binaryHandler;
                RelationCollection.CollectionChanged += binaryHandler;
                return;
            }
            string strSchema = (string)info.GetValue(StringTable.CachedString869(), typeof(string));
            if (DetermineSchemaSerializationMode(info, context) == System.Data.SchemaSerializationMode.IncludeSchema)
            {
                DataSet ds = new DataSet();
                ds.ReadXmlSchema(new XmlTextReader(new StringReader(strSchema)));
                if (ds.Tables[StringTable.DebtorsTableName()] != null)
                {
                    Tables.Add(new DebtorsTable(ds.Tables[StringTable.DebtorsTableName()]));
                }
                DataSetName = ds.DataSetName;
                Prefix = ds.Prefix;
                Namespace = ds.Namespace;
                Locale = ds.Locale;
                CaseSensitive = ds.CaseSensitive;
                EnforceConstraints = ds.EnforceConstraints;
                Merge(ds, false, MissingSchemaAction.Add);
                InitializeTable();
            }
            else
            {
                ReadXmlSchema(new XmlTextReader(new StringReader(strSchema)));
            }
            GetSerializationData(info, context);
            CollectionChangeEventHandler schemaChangedHandler = SchemaChanged;
            Tables.CollectionChanged += schemaChangedHandler;
            RelationCollection.CollectionChanged += schemaChangedHandler;
        }

        //таблица должников
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public DebtorsTable Debtors
        {
            get { return tableDebtors; }
        }

        [Browsable(true)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public override System.Data.SchemaSerializationMode SchemaSerializationMode
        {
            get { return schemaSerializationMode; }
            set { schemaSerializationMode = value; }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public DataTableCollection TableCollection
        {
            get { return Tables; }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public DataRelationCollection RelationCollection
        {
            get { return Relations; }
        }

        protected override void InitializeDerivedDataSet()
        {
            BeginInit();
            InitClass();
            EndInit();
        }

        public override DataSet Clone()
        {
            DebtorsDataSet cln = (DebtorsDataSet)base.Clone();
            cln.InitializeTable();
            cln.SchemaSerializationMode = SchemaSerializationMode;
            return cln;
        }

        protected override bool ShouldSerializeTables()
        {
            return false;
        }

        protected override bool ShouldSerializeRelations()
        {
            return false;
        }

        protected override void ReadXmlSerializable(XmlReader reader)
        {
            if (DetermineSchemaSerializationMode(reader) == System.Data.SchemaSerializationMode.IncludeSchema)
            {
                Reset();
                DataSet ds = new DataSet();
                ds.ReadXml(reader);
                if (ds.Tables[StringTable.DebtorsTableName()] != null)
                {
                    Tables.Add(new DebtorsTable(ds.Tables[StringTable.DebtorsTableName()]));
                }
                DataSetName = ds.DataSetName;
                Prefix = ds.Prefix;
                Namespace = ds.Namespace;
                Locale = ds.Locale;
                CaseSensitive = ds.CaseSensitive;
                EnforceConstraints = ds.EnforceConstraints;
                Merge(ds, false, MissingSchemaAction.Add);
                InitializeTable();
                return;
            }
            ReadXml(reader);
            InitializeTable();
        }

        protected override XmlSchema GetSchemaSerializable()
        {
            MemoryStream stream = new MemoryStream();
            WriteXmlSchema(new XmlTextWriter(stream, null));
            stream.Position = 0L;
            return XmlSchema.Read(new XmlTextReader(stream), null);
        }

        internal void InitializeTable()
        {
            BindTable(true);
        }

        internal void BindTable(bool initTable)
        {
            tableDebtors = (DebtorsTable)Tables[StringTable.DebtorsTableName()];
            if (initTable && tableDebtors != null)
            {
                tableDebtors.InitVars();
            }
        }

        private void InitClass()
        {
            DataSetName = StringTable.DebtorsDataSetName();
            Prefix = StringTable.DefaultText();
            Namespace = StringTable.DataSetNamespace();
            Locale = new CultureInfo(StringTable.DataSetLocale());
            EnforceConstraints = true;
            SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema;
            tableDebtors = new DebtorsTable();
            Tables.Add(tableDebtors);
        }

        private bool ShouldSerializeDebtors()
        {
            return false;
        }

        private void SchemaChanged(object sender, CollectionChangeEventArgs e)
        {
            if (e.Action == CollectionChangeAction.Remove)
            {
                InitializeTable();
            }
        }

        public static XmlSchemaComplexType GetTypedDataSetSchema(XmlSchemaSet xs)
        {
            DebtorsDataSet ds = new DebtorsDataSet();
            XmlSchemaComplexType type = new XmlSchemaComplexType();
            XmlSchemaSequence sequence = new XmlSchemaSequence();
            XmlSchemaAny any = new XmlSchemaAny();
            any.Namespace = ds.Namespace;
            sequence.Items.Add(any);
            type.Particle = sequence;
            XmlSchema dsSchema = ds.GetSchemaSerializable();
            if (xs.Contains(dsSchema.TargetNamespace))
            {
                MemoryStream s1 = new MemoryStream();
                MemoryStream s2 = new MemoryStream();
                try
                {
                    dsSchema.Write(s1);
                    IEnumerator schemas = xs.Schemas(dsSchema.TargetNamespace).GetEnumerator();
                    while (schemas.MoveNext())
                    {
                        XmlSchema schema = (XmlSchema)schemas.Current;
                        s2.SetLength(0L);
                        schema.Write(s2);
                        if (s1.Length == s2.Length)
                        {
                            s1.Position = 0L;
                            s2.Position = 0L;
                            while (s1.Position != s1.Length && s1.ReadByte() == s2.ReadByte())
                            {
                            }
                            if (s1.Position == s1.Length)
                            {
                                return type;
                            }
                        }
                    }
                }
                finally
                {
                    s1.Close();
                    s2.Close();
                }
            }
            xs.Add(dsSchema);
            return type;
        }

        //таблица должников
        [Serializable]
        [XmlSchemaProvider("GetTypedTableSchema")]
        public class DebtorsTable : TypedTableBase<DebtorsRow>
        {
            private DataColumn columnRecordId;
            private DataColumn columnReferenceId;
            private DataColumn columnSequence;
            private DataColumn columnCode;
            private DataColumn columnName;
            private DataColumn columnBalance;
            private DataColumn columnCreatedDate;
            private DataColumn columnPrincipal;
            private DataColumn columnInterest;
            private DataColumn columnDueDate;
            private DataColumn columnReference;
            private DataColumn columnPaidDate;
            private DataColumn columnStatus;
            private DataColumn columnIsActive;
            private DataColumn columnIsClosed;
            private DataColumn columnNotes;
            private DataColumn columnAddress;
            private DataColumn columnCity;
            private DataColumn columnAccountId;
            private DataColumn columnIsFlagged;
            private DataColumn columnModified;
            private DataColumn columnOwner;
            private DataColumn columnFee;
            private DataColumn columnIsPrinted;
            private DataColumn columnIsSent;
            private DataColumn columnPhone;
            private DataColumn columnDeadline;
            private DataColumn columnEmail;
            private DataColumn columnComment;
            private DataColumn columnZip;
            private DataColumn columnQuantity;
            private DataColumn columnOwnerId;
            private DataColumn columnRegion;
            private DataColumn columnCountry;
            private DataColumn columnCurrency;
            private DataColumn columnTag;
            private DataColumn columnCategory;
            private DataColumn columnIsPaused;
            private DataColumn columnDescription;
            private DataColumn columnRemark;
            private DataColumn columnLimit;
            private DataColumn columnRate;
            private DataColumn columnCeiling;
            private DataColumn columnIsLocked;
            private DataColumn columnIsEnabled;
            private DataColumn columnIsHidden;
            private DataColumn columnIsDeleted;
            private DataColumn columnTitle;
            private DataColumn columnSubtitle;
            private DataColumn columnTerm;
            private DataColumn columnCycle;
            private DataColumn columnIsRecurring;
            private DataColumn columnSource;
            private DataColumn columnChannel;
            private DataColumn columnIsVerified;
            private DataColumn columnReason;
            private DataColumn columnIsApproved;

            private event DebtorsRowChangeEventHandler DebtorsRowChanging;
            private event DebtorsRowChangeEventHandler DebtorsRowChanged;
            private event DebtorsRowChangeEventHandler DebtorsRowDeleting;
            private event DebtorsRowChangeEventHandler DebtorsRowDeleted;

            public DebtorsTable()
            {
                TableName = StringTable.DebtorsTableName();
                BeginInit();
                InitClass();
                EndInit();
            }

            internal DebtorsTable(DataTable table)
            {
                TableName = table.TableName;
                if (table.CaseSensitive != table.DataSet.CaseSensitive)
                {
                    CaseSensitive = table.CaseSensitive;
                }
                if (table.Locale.ToString() != table.DataSet.Locale.ToString())
                {
                    Locale = table.Locale;
                }
                if (table.Namespace != table.DataSet.Namespace)
                {
                    Namespace = table.Namespace;
                }
                Prefix = table.Prefix;
                MinimumCapacity = table.MinimumCapacity;
            }

            protected DebtorsTable(SerializationInfo info, StreamingContext context) : base(info, context)
            {
                InitVars();
            }

            public DataColumn RecordId => columnRecordId;
            public DataColumn ReferenceId => columnReferenceId;
            public DataColumn Sequence => columnSequence;
            public DataColumn Code => columnCode;
            public DataColumn Name => columnName;
            public DataColumn Balance => columnBalance;
            public DataColumn CreatedDate => columnCreatedDate;
            public DataColumn Principal => columnPrincipal;
            public DataColumn Interest => columnInterest;
            public DataColumn DueDate => columnDueDate;
            public DataColumn Reference => columnReference;
            public DataColumn PaidDate => columnPaidDate;
            public DataColumn Status => columnStatus;
            public DataColumn IsActive => columnIsActive;
            public DataColumn IsClosed => columnIsClosed;
            public DataColumn Notes => columnNotes;
            public DataColumn Address => columnAddress;
            public DataColumn City => columnCity;
            public DataColumn AccountId => columnAccountId;
            public DataColumn IsFlagged => columnIsFlagged;
            public DataColumn Modified => columnModified;
            public DataColumn Owner => columnOwner;
            public DataColumn Fee => columnFee;
            public DataColumn IsPrinted => columnIsPrinted;
            public DataColumn IsSent => columnIsSent;
            public DataColumn Phone => columnPhone;
            public DataColumn Deadline => columnDeadline;
            public DataColumn Email => columnEmail;
            public DataColumn Comment => columnComment;
            public DataColumn Zip => columnZip;
            public DataColumn Quantity => columnQuantity;
            public DataColumn OwnerId => columnOwnerId;
            public DataColumn Region => columnRegion;
            public DataColumn Country => columnCountry;
            public DataColumn Currency => columnCurrency;
            public DataColumn Tag => columnTag;
            public DataColumn Category => columnCategory;
            public DataColumn IsPaused => columnIsPaused;
            public DataColumn Description => columnDescription;
            public DataColumn Remark => columnRemark;
            public DataColumn Limit => columnLimit;
            public DataColumn Rate => columnRate;
            public DataColumn Ceiling => columnCeiling;
            public DataColumn IsLocked => columnIsLocked;
            public DataColumn IsEnabled => columnIsEnabled;
            public DataColumn IsHidden => columnIsHidden;
            public DataColumn IsDeleted => columnIsDeleted;
            public DataColumn Title => columnTitle;
            public DataColumn Subtitle => columnSubtitle;
            public DataColumn Term => columnTerm;
            public DataColumn Cycle => columnCycle;
            public DataColumn IsRecurring => columnIsRecurring;
            public DataColumn Source => columnSource;
            public DataColumn Channel => columnChannel;
            public DataColumn IsVerified => columnIsVerified;
            public DataColumn Reason => columnReason;
            public DataColumn IsApproved => columnIsApproved;

            [Browsable(false)]
            public int RowCount
            {
                get { return Rows.Count; }
            }

            public DebtorsRow this[int index]
            {
                get { return (DebtorsRow)Rows[index]; }
            }

            public void AddRowChangingHandler(DebtorsRowChangeEventHandler handler)
            {
                DebtorsRowChanging += handler;
            }

            public void RemoveRowChangingHandler(DebtorsRowChangeEventHandler handler)
            {
                DebtorsRowChanging -= handler;
            }

            public void AddRowChangedHandler(DebtorsRowChangeEventHandler handler)
            {
                DebtorsRowChanged += handler;
            }

            public void RemoveRowChangedHandler(DebtorsRowChangeEventHandler handler)
            {
                DebtorsRowChanged -= handler;
            }

            public void AddRowDeletingHandler(DebtorsRowChangeEventHandler handler)
            {
                DebtorsRowDeleting += handler;
            }

            public void RemoveRowDeletingHandler(DebtorsRowChangeEventHandler handler)
            {
                DebtorsRowDeleting -= handler;
            }

            public void AddRowDeletedHandler(DebtorsRowChangeEventHandler handler)
            {
                DebtorsRowDeleted += handler;
            }

            public void RemoveRowDeletedHandler(DebtorsRowChangeEventHandler handler)
            {
                DebtorsRowDeleted -= handler;
            }

            public void AddRow(DebtorsRow row)
            {
                Rows.Add(row);
            }

            public DebtorsRow AddRowFromValues(Guid recordId, Guid referenceId, long sequence, string code, string name, double balance, DateTime createdDate, double principal, double interest, DateTime dueDate, string reference, DateTime paidDate, byte status, bool isActive, bool isClosed, string notes, string address, string city, Guid accountId, bool isFlagged, DateTime modified, string owner, double fee, bool isPrinted, bool isSent, string phone, DateTime deadline, string email, string comment, string zip, int quantity, Guid ownerId, string region, string country, string currency, string tag, string category, bool isPaused, string description, string remark, double limit, double rate, double ceiling, bool isLocked, bool isEnabled, bool isHidden, bool isDeleted, string title, string subtitle, short term, short cycle, bool isRecurring, string source, string channel, bool isVerified, string reason, bool isApproved)
            {
                DebtorsRow rowDebtors = (DebtorsRow)NewRow();
                object[] columnValues = new object[]
                {
                    recordId, referenceId, sequence, code, name, balance, createdDate, principal, interest, dueDate,
                    reference, paidDate, status, isActive, isClosed, notes, address, city, accountId, isFlagged,
                    modified, owner, fee, isPrinted, isSent, phone, deadline, email, comment, zip,
                    quantity, ownerId, region, country, currency, tag, category, isPaused, description, remark,
                    limit, rate, ceiling, isLocked, isEnabled, isHidden, isDeleted, title, subtitle, term,
                    cycle, isRecurring, source, channel, isVerified, reason, isApproved
                };
                rowDebtors.ItemArray = columnValues;
                Rows.Add(rowDebtors);
                return rowDebtors;
            }

            public DebtorsRow FindByRecordId(Guid recordId)
            {
                return (DebtorsRow)Rows.Find(new object[] { recordId });
            }

            public override DataTable Clone()
            {
                DebtorsTable cln = (DebtorsTable)base.Clone();
                cln.InitVars();
                return cln;
            }

            protected override DataTable CreateInstance()
            {
                return new DebtorsTable();
            }

            internal void InitVars()
            {
                columnRecordId = Columns[StringTable.RecordIdColumnName()];
                columnReferenceId = Columns[StringTable.CachedString747()];
                columnSequence = Columns[StringTable.SequenceColumnName()];
                columnCode = Columns[StringTable.CodeColumnName()];
                columnName = Columns[StringTable.NameColumnName()];
                columnBalance = Columns[StringTable.BalanceColumnName()];
                columnCreatedDate = Columns[StringTable.CreatedDateColumnName()];
                columnPrincipal = Columns[StringTable.PrincipalColumnName()];
                columnInterest = Columns[StringTable.InterestColumnName()];
                columnDueDate = Columns[StringTable.DueDateColumnName()];
                columnReference = Columns[StringTable.ReferenceColumnName()];
                columnPaidDate = Columns[StringTable.PaidDateColumnName()];
                columnStatus = Columns[StringTable.StatusColumnName()];
                columnIsActive = Columns[StringTable.IsActiveColumnName()];
                columnIsClosed = Columns[StringTable.IsClosedColumnName()];
                columnNotes = Columns[StringTable.LocalText702()];
                columnAddress = Columns[StringTable.AddressColumnName()];
                columnCity = Columns[StringTable.CityColumnName()];
                columnAccountId = Columns[StringTable.AccountIdColumnName()];
                columnIsFlagged = Columns[StringTable.IsFlaggedColumnName()];
                columnModified = Columns[StringTable.ModifiedColumnName()];
                columnOwner = Columns[StringTable.OwnerColumnName()];
                columnFee = Columns[StringTable.FeeColumnName()];
                columnIsPrinted = Columns[StringTable.IsPrintedColumnName()];
                columnIsSent = Columns[StringTable.IsSentColumnName()];
                columnPhone = Columns[StringTable.PhoneColumnName()];
                columnDeadline = Columns[StringTable.DeadlineColumnName()];
                columnEmail = Columns[StringTable.EmailColumnName()];
                columnComment = Columns[StringTable.CommentColumnName()];
                columnZip = Columns[StringTable.CachedString16389()];
                columnQuantity = Columns[StringTable.CachedString16393()];
                columnOwnerId = Columns[StringTable.OwnerIdColumnName()];
                columnRegion = Columns[StringTable.RegionColumnName()];
                columnCountry = Columns[StringTable.CountryColumnName()];
                columnCurrency = Columns[StringTable.CurrencyColumnName()];
                columnTag = Columns[StringTable.TagColumnName()];
                columnCategory = Columns[StringTable.CategoryColumnName()];
                columnIsPaused = Columns[StringTable.IsPausedColumnName()];
                columnDescription = Columns[StringTable.CachedString16391()];
                columnRemark = Columns[StringTable.CachedString16395()];
                columnLimit = Columns[StringTable.LimitColumnName()];
                columnRate = Columns[StringTable.RateColumnName()];
                columnCeiling = Columns[StringTable.CeilingColumnName()];
                columnIsLocked = Columns[StringTable.IsLockedColumnName()];
                columnIsEnabled = Columns[StringTable.IsEnabledColumnName()];
                columnIsHidden = Columns[StringTable.IsHiddenColumnName()];
                columnIsDeleted = Columns[StringTable.IsDeletedColumnName()];
                columnTitle = Columns[StringTable.TitleColumnName()];
                columnSubtitle = Columns[StringTable.SubtitleColumnName()];
                columnTerm = Columns[StringTable.TermColumnName()];
                columnCycle = Columns[StringTable.CycleColumnName()];
                columnIsRecurring = Columns[StringTable.IsRecurringColumnName()];
                columnSource = Columns[StringTable.SourceColumnName()];
                columnChannel = Columns[StringTable.ChannelColumnName()];
                columnIsVerified = Columns[StringTable.IsVerifiedColumnName()];
                columnReason = Columns[StringTable.ReasonColumnName()];
                columnIsApproved = Columns[StringTable.IsApprovedColumnName()];
            }

            private void InitClass()
            {
                columnRecordId = new DataColumn(StringTable.RecordIdColumnName(), typeof(Guid), null, MappingType.Element);
                Columns.Add(columnRecordId);
                columnReferenceId = new DataColumn(StringTable.CachedString747(), typeof(Guid), null, MappingType.Element);
                Columns.Add(columnReferenceId);
                columnSequence = new DataColumn(StringTable.SequenceColumnName(), typeof(long), null, MappingType.Element);
                Columns.Add(columnSequence);
                columnCode = new DataColumn(StringTable.CodeColumnName(), typeof(string), null, MappingType.Element);
                Columns.Add(columnCode);
                columnName = new DataColumn(StringTable.NameColumnName(), typeof(string), null, MappingType.Element);
                Columns.Add(columnName);
                columnBalance = new DataColumn(StringTable.BalanceColumnName(), typeof(double), null, MappingType.Element);
                Columns.Add(columnBalance);
                columnCreatedDate = new DataColumn(StringTable.CreatedDateColumnName(), typeof(DateTime), null, MappingType.Element);
                Columns.Add(columnCreatedDate);
                columnPrincipal = new DataColumn(StringTable.PrincipalColumnName(), typeof(double), null, MappingType.Element);
                Columns.Add(columnPrincipal);
                columnInterest = new DataColumn(StringTable.InterestColumnName(), typeof(double), null, MappingType.Element);
                Columns.Add(columnInterest);
                columnDueDate = new DataColumn(StringTable.DueDateColumnName(), typeof(DateTime), null, MappingType.Element);
                Columns.Add(columnDueDate);
                columnReference = new DataColumn(StringTable.ReferenceColumnName(), typeof(string), null, MappingType.Element);
                Columns.Add(columnReference);
                columnPaidDate = new DataColumn(StringTable.PaidDateColumnName(), typeof(DateTime), null, MappingType.Element);
                Columns.Add(columnPaidDate);
                columnStatus = new DataColumn(StringTable.StatusColumnName(), typeof(byte), null, MappingType.Element);
                Columns.Add(columnStatus);
                columnIsActive = new DataColumn(StringTable.IsActiveColumnName(), typeof(bool), null, MappingType.Element);
                Columns.Add(columnIsActive);
                columnIsClosed = new DataColumn(StringTable.IsClosedColumnName(), typeof(bool), null, MappingType.Element);
                Columns.Add(columnIsClosed);
                columnNotes = new DataColumn(StringTable.LocalText702(), typeof(string), null, MappingType.Element);
                Columns.Add(columnNotes);
                columnAddress = new DataColumn(StringTable.AddressColumnName(), typeof(string), null, MappingType.Element);
                Columns.Add(columnAddress);
                columnCity = new DataColumn(StringTable.CityColumnName(), typeof(string), null, MappingType.Element);
                Columns.Add(columnCity);
                columnAccountId = new DataColumn(StringTable.AccountIdColumnName(), typeof(Guid), null, MappingType.Element);
                Columns.Add(columnAccountId);
                columnIsFlagged = new DataColumn(StringTable.IsFlaggedColumnName(), typeof(bool), null, MappingType.Element);
                Columns.Add(columnIsFlagged);
                columnModified = new DataColumn(StringTable.ModifiedColumnName(), typeof(DateTime), null, MappingType.Element);
                Columns.Add(columnModified);
                columnOwner = new DataColumn(StringTable.OwnerColumnName(), typeof(string), null, MappingType.Element);
                Columns.Add(columnOwner);
                columnFee = new DataColumn(StringTable.FeeColumnName(), typeof(double), null, MappingType.Element);
                Columns.Add(columnFee);
                columnIsPrinted = new DataColumn(StringTable.IsPrintedColumnName(), typeof(bool), null, MappingType.Element);
                Columns.Add(columnIsPrinted);
                columnIsSent = new DataColumn(StringTable.IsSentColumnName(), typeof(bool), null, MappingType.Element);
                Columns.Add(columnIsSent);
                columnPhone = new DataColumn(StringTable.PhoneColumnName(), typeof(string), null, MappingType.Element);
                Columns.Add(columnPhone);
                columnDeadline = new DataColumn(StringTable.DeadlineColumnName(), typeof(DateTime), null, MappingType.Element);
                Columns.Add(columnDeadline);
                columnEmail = new DataColumn(StringTable.EmailColumnName(), typeof(string), null, MappingType.Element);
                Columns.Add(columnEmail);
                columnComment = new DataColumn(StringTable.CommentColumnName(), typeof(string), null, MappingType.Element);
                Columns.Add(columnComment);
                columnZip = new DataColumn(StringTable.CachedString16389(), typeof(string), null, MappingType.Element);
                Columns.Add(columnZip);
                columnQuantity = new DataColumn(StringTable.CachedString16393(), typeof(int), null, MappingType.Element);
                Columns.Add(columnQuantity);
                columnOwnerId = new DataColumn(StringTable.OwnerIdColumnName(), typeof(Guid), null, MappingType.Element);
                Columns.Add(columnOwnerId);
                columnRegion = new DataColumn(StringTable.RegionColumnName(), typeof(string), null, MappingType.Element);
                Columns.Add(columnRegion);
                columnCountry = new DataColumn(StringTable.CountryColumnName(), typeof(string), null, MappingType.Element);
                Columns.Add(columnCountry);
                columnCurrency = new DataColumn(StringTable.CurrencyColumnName(), typeof(string), null, MappingType.Element);
                Columns.Add(columnCurrency);
                columnTag = new DataColumn(StringTable.TagColumnName(), typeof(string), null, MappingType.Element);
                Columns.Add(columnTag);
                columnCategory = new DataColumn(StringTable.CategoryColumnName(), typeof(string), null, MappingType.Element);
                Columns.Add(columnCategory);
                columnIsPaused = new DataColumn(StringTable.IsPausedColumnName(), typeof(bool), null, MappingType.Element);
                Columns.Add(columnIsPaused);
                columnDescription = new DataColumn(StringTable.CachedString16391(), typeof(string), null, MappingType.Element);
                Columns.Add(columnDescription);
                columnRemark = new DataColumn(StringTable.CachedString16395(), typeof(string), null, MappingType.Element);
                Columns.Add(columnRemark);
                columnLimit = new DataColumn(StringTable.LimitColumnName(), typeof(double), null, MappingType.Element);
                Columns.Add(columnLimit);
                columnRate = new DataColumn(StringTable.RateColumnName(), typeof(double), null, MappingType.Element);
                Columns.Add(columnRate);
                columnCeiling = new DataColumn(StringTable.CeilingColumnName(), typeof(double), null, MappingType.Element);
                Columns.Add(columnCeiling);
                columnIsLocked = new DataColumn(StringTable.IsLockedColumnName(), typeof(bool), null, MappingType.Element);
                Columns.Add(columnIsLocked);
                columnIsEnabled = new DataColumn(StringTable.IsEnabledColumnName(), typeof(bool), null, MappingType.Element);
                Columns.Add(columnIsEnabled);
                columnIsHidden = new DataColumn(StringTable.IsHiddenColumnName(), typeof(bool), null, MappingType.Element);
                Columns.Add(columnIsHidden);
                columnIsDeleted = new DataColumn(StringTable.IsDeletedColumnName(), typeof(bool), null, MappingType.Element);
                Columns.Add(columnIsDeleted);
                columnTitle = new DataColumn(StringTable.TitleColumnName(), typeof(string), null, MappingType.Element);
                Columns.Add(columnTitle);
                columnSubtitle = new DataColumn(StringTable.SubtitleColumnName(), typeof(string), null, MappingType.Element);
                Columns.Add(columnSubtitle);
                columnTerm = new DataColumn(StringTable.TermColumnName(), typeof(short), null, MappingType.Element);
                Columns.Add(columnTerm);
                columnCycle = new DataColumn(StringTable.CycleColumnName(), typeof(short), null, MappingType.Element);
                Columns.Add(columnCycle);
                columnIsRecurring = new DataColumn(StringTable.IsRecurringColumnName(), typeof(bool), null, MappingType.Element);
                Columns.Add(columnIsRecurring);
                columnSource = new DataColumn(StringTable.SourceColumnName(), typeof(string), null, MappingType.Element);
                Columns.Add(columnSource);
                columnChannel = new DataColumn(StringTable.ChannelColumnName(), typeof(string), null, MappingType.Element);
                Columns.Add(columnChannel);
                columnIsVerified = new DataColumn(StringTable.IsVerifiedColumnName(), typeof(bool), null, MappingType.Element);
                Columns.Add(columnIsVerified);
                columnReason = new DataColumn(StringTable.ReasonColumnName(), typeof(string), null, MappingType.Element);
                Columns.Add(columnReason);
                columnIsApproved = new DataColumn(StringTable.IsApprovedColumnName(), typeof(bool), null, MappingType.Element);
                Columns.Add(columnIsApproved);
                Constraints.Add(new UniqueConstraint(StringTable.RecordIdConstraintName(), new DataColumn[] { columnRecordId }, true));
                columnRecordId.AllowDBNull = false;
                columnRecordId.Unique = true;
                columnIsActive.DefaultValue = false;
                columnIsClosed.DefaultValue = false;
                columnIsFlagged.DefaultValue = false;
                columnIsPrinted.DefaultValue = false;
                columnIsSent.DefaultValue = false;
                columnComment.DefaultValue = StringTable.DefaultText();
                columnZip.DefaultValue = StringTable.DefaultText();
                columnQuantity.DefaultValue = 0;
                columnIsPaused.DefaultValue = false;
                columnDescription.DefaultValue = StringTable.DefaultText();
                columnRemark.DefaultValue = StringTable.DefaultText();
                columnIsLocked.DefaultValue = false;
                columnIsEnabled.DefaultValue = true;
                columnIsHidden.DefaultValue = false;
                columnIsDeleted.DefaultValue = false;
                columnCycle.DefaultValue = (short)0;
                columnIsRecurring.DefaultValue = false;
                columnIsVerified.DefaultValue = false;
                columnReason.MaxLength = 255;
                columnIsApproved.DefaultValue = false;
            }

            public DebtorsRow CreateRow()
            {
                return (DebtorsRow)NewRow();
            }

            protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
            {
                return new DebtorsRow(builder);
            }

            protected override Type GetRowType()
            {
                return typeof(DebtorsRow);
            }

            protected override void OnRowChanged(DataRowChangeEventArgs e)
            {
                base.OnRowChanged(e);
                DebtorsRowChanged?.Invoke(this, new DebtorsRowChangeEvent((DebtorsRow)e.Row, e.Action));
            }

            protected override void OnRowChanging(DataRowChangeEventArgs e)
            {
                base.OnRowChanging(e);
                DebtorsRowChanging?.Invoke(this, new DebtorsRowChangeEvent((DebtorsRow)e.Row, e.Action));
            }

            protected override void OnRowDeleted(DataRowChangeEventArgs e)
            {
                base.OnRowDeleted(e);
                DebtorsRowDeleted?.Invoke(this, new DebtorsRowChangeEvent((DebtorsRow)e.Row, e.Action));
            }

            protected override void OnRowDeleting(DataRowChangeEventArgs e)
            {
                base.OnRowDeleting(e);
                DebtorsRowDeleting?.Invoke(this, new DebtorsRowChangeEvent((DebtorsRow)e.Row, e.Action));
            }

            public void RemoveRow(DebtorsRow row)
            {
                Rows.Remove(row);
            }

            public static XmlSchemaComplexType GetTypedTableSchema(XmlSchemaSet xs)
            {
                XmlSchemaComplexType type = new XmlSchemaComplexType();
                XmlSchemaSequence sequence = new XmlSchemaSequence();
                DebtorsDataSet ds = new DebtorsDataSet();
                XmlSchemaAny any1 = new XmlSchemaAny();
                any1.Namespace = StringTable.XmlSchemaNamespace();
                any1.MinOccurs = 0m;
                any1.MaxOccurs = decimal.MaxValue;
                any1.ProcessContents = XmlSchemaContentProcessing.Lax;
                sequence.Items.Add(any1);
                XmlSchemaAny any2 = new XmlSchemaAny();
                any2.Namespace = StringTable.DiffgramNamespace();
                any2.MinOccurs = 1m;
                any2.ProcessContents = XmlSchemaContentProcessing.Lax;
                sequence.Items.Add(any2);
                XmlSchemaAttribute attribute1 = new XmlSchemaAttribute();
                attribute1.Name = StringTable.NamespaceAttributeName();
                attribute1.FixedValue = ds.Namespace;
                type.Attributes.Add(attribute1);
                XmlSchemaAttribute attribute2 = new XmlSchemaAttribute();
                attribute2.Name = StringTable.TableTypeNameAttributeName();
                attribute2.FixedValue = StringTable.DebtorsTableTypeName();
                type.Attributes.Add(attribute2);
                type.Particle = sequence;
                XmlSchema dsSchema = ds.GetSchemaSerializable();
                if (xs.Contains(dsSchema.TargetNamespace))
                {
                    MemoryStream s1 = new MemoryStream();
                    MemoryStream s2 = new MemoryStream();
                    try
                    {
                        dsSchema.Write(s1);
                        IEnumerator schemas = xs.Schemas(dsSchema.TargetNamespace).GetEnumerator();
                        while (schemas.MoveNext())
                        {
                            XmlSchema schema = (XmlSchema)schemas.Current;
                            s2.SetLength(0L);
                            schema.Write(s2);
                            if (s1.Length == s2.Length)
                            {
                                s1.Position = 0L;
                                s2.Position = 0L;
                                while (s1.Position != s1.Length && s1.ReadByte() == s2.ReadByte())
                                {
                                }
                                if (s1.Position == s1.Length)
                                {
                                    return type;
                                }
                            }
                        }
                    }
                    finally
                    {
                        s1.Close();
                        s2.Close();
                    }
                }
                xs.Add(dsSchema);
                return type;
            }
        }

        //строка таблицы должников
        public class DebtorsRow : DataRow
        {
            private DebtorsTable tableDebtors;

            internal DebtorsRow(DataRowBuilder rb) : base(rb)
            {
                tableDebtors = (DebtorsTable)Table;
            }

            public Guid RecordId
            {
                get
                {
                    object value = this[tableDebtors.RecordId];
                    if (value == null)
                    {
                        return default(Guid);
                    }
                    return (Guid)value;
                }
                set { this[tableDebtors.RecordId] = value; }
            }

            public Guid ReferenceId
            {
                get
                {
                    try
                    {
                        object value = this[tableDebtors.ReferenceId];
                        if (value == null)
                        {
                            return default(Guid);
                        }
                        return (Guid)value;
                    }
                    catch (InvalidCastException e)
                    {
                        throw new StrongTypingException(StringTable.ReferenceIdNullMessage(), e);
                    }
                }
                set { this[tableDebtors.ReferenceId] = value; }
            }

            public long Sequence
            {
                get
                {
                    try
                    {
                        return (long)this[tableDebtors.Sequence];
                    }
                    catch (InvalidCastException e)
                    {
                        throw new StrongTypingException(StringTable.SequenceNullMessage(), e);
                    }
                }
                set { this[tableDebtors.Sequence] = value; }
            }

            public string Code
            {
                get { return IsCodeNull() ? string.Empty : (string)this[tableDebtors.Code]; }
                set { this[tableDebtors.Code] = value; }
            }

            public string Name
            {
                get { return IsNameNull() ? string.Empty : (string)this[tableDebtors.Name]; }
                set { this[tableDebtors.Name] = value; }
            }

            public double Balance
            {
                get
                {
                    try
                    {
                        return (double)this[tableDebtors.Balance];
                    }
                    catch (InvalidCastException e)
                    {
                        throw new StrongTypingException(StringTable.BalanceNullMessage(), e);
                    }
                }
                set { this[tableDebtors.Balance] = value; }
            }

            public DateTime CreatedDate
            {
                get
                {
                    try
                    {
                        return (DateTime)this[tableDebtors.CreatedDate];
                    }
                    catch (InvalidCastException e)
                    {
                        throw new StrongTypingException(StringTable.CreatedDateNullMessage(), e);
                    }
                }
                set { this[tableDebtors.CreatedDate] = value; }
            }

            public double Principal
            {
                get
                {
                    try
                    {
                        return (double)this[tableDebtors.Principal];
                    }
                    catch (InvalidCastException e)
                    {
                        throw new StrongTypingException(StringTable.PrincipalNullMessage(), e);
                    }
                }
                set { this[tableDebtors.Principal] = value; }
            }

            public double Interest
            {
                get
                {
                    try
                    {
                        return (double)this[tableDebtors.Interest];
                    }
                    catch (InvalidCastException e)
                    {
                        throw new StrongTypingException(StringTable.InterestNullMessage(), e);
                    }
                }
                set { this[tableDebtors.Interest] = value; }
            }

            public DateTime DueDate
            {
                get
                {
                    try
                    {
                        return (DateTime)this[tableDebtors.DueDate];
                    }
                    catch (InvalidCastException e)
                    {
                        throw new StrongTypingException(StringTable.DueDateNullMessage(), e);
                    }
                }
                set { this[tableDebtors.DueDate] = value; }
            }

            public string Reference
            {
                get { return IsReferenceNull() ? string.Empty : (string)this[tableDebtors.Reference]; }
                set { this[tableDebtors.Reference] = value; }
            }

            public DateTime PaidDate
            {
                get
                {
                    try
                    {
                        return (DateTime)this[tableDebtors.PaidDate];
                    }
                    catch (InvalidCastException e)
                    {
                        throw new StrongTypingException(StringTable.PaidDateNullMessage(), e);
                    }
                }
                set { this[tableDebtors.PaidDate] = value; }
            }

            public byte Status
            {
                get
                {
                    try
                    {
                        return (byte)this[tableDebtors.Status];
                    }
                    catch (InvalidCastException e)
                    {
                        throw new StrongTypingException(StringTable.StatusNullMessage(), e);
                    }
                }
                set { this[tableDebtors.Status] = value; }
            }

            public bool IsActive
            {
                get { return IsIsActiveNull() ? false : (bool)this[tableDebtors.IsActive]; }
                set { this[tableDebtors.IsActive] = value; }
            }

            public bool IsClosed
            {
                get { return IsIsClosedNull() ? false : (bool)this[tableDebtors.IsClosed]; }
                set { this[tableDebtors.IsClosed] = value; }
            }

            public string Notes
            {
                get { return IsNotesNull() ? string.Empty : (string)this[tableDebtors.Notes]; }
                set { this[tableDebtors.Notes] = value; }
            }

            public string Address
            {
                get { return IsAddressNull() ? string.Empty : (string)this[tableDebtors.Address]; }
                set { this[tableDebtors.Address] = value; }
            }

            public string City
            {
                get { return IsCityNull() ? string.Empty : (string)this[tableDebtors.City]; }
                set { this[tableDebtors.City] = value; }
            }

            public Guid AccountId
            {
                get
                {
                    try
                    {
                        object value = this[tableDebtors.AccountId];
                        if (value == null)
                        {
                            return default(Guid);
                        }
                        return (Guid)value;
                    }
                    catch (InvalidCastException e)
                    {
                        throw new StrongTypingException(StringTable.AccountIdNullMessage(), e);
                    }
                }
                set { this[tableDebtors.AccountId] = value; }
            }

            public bool IsFlagged
            {
                get { return IsIsFlaggedNull() ? false : (bool)this[tableDebtors.IsFlagged]; }
                set { this[tableDebtors.IsFlagged] = value; }
            }

            public DateTime Modified
            {
                get
                {
                    try
                    {
                        return (DateTime)this[tableDebtors.Modified];
                    }
                    catch (InvalidCastException e)
                    {
                        throw new StrongTypingException(StringTable.ModifiedNullMessage(), e);
                    }
                }
                set { this[tableDebtors.Modified] = value; }
            }

            public string Owner
            {
                get
                {
                    try
                    {
                        return (string)this[tableDebtors.Owner];
                    }
                    catch (InvalidCastException e)
                    {
                        throw new StrongTypingException(StringTable.OwnerNullMessage(), e);
                    }
                }
                set { this[tableDebtors.Owner] = value; }
            }

            public double Fee
            {
                get
                {
                    try
                    {
                        return (double)this[tableDebtors.Fee];
                    }
                    catch (InvalidCastException e)
                    {
                        throw new StrongTypingException(StringTable.FeeNullMessage(), e);
                    }
                }
                set { this[tableDebtors.Fee] = value; }
            }

            public bool IsPrinted
            {
                get { return IsIsPrintedNull() ? false : (bool)this[tableDebtors.IsPrinted]; }
                set { this[tableDebtors.IsPrinted] = value; }
            }

            public bool IsSent
            {
                get { return IsIsSentNull() ? false : (bool)this[tableDebtors.IsSent]; }
                set { this[tableDebtors.IsSent] = value; }
            }

            public string Phone
            {
                get { return IsPhoneNull() ? string.Empty : (string)this[tableDebtors.Phone]; }
                set { this[tableDebtors.Phone] = value; }
            }

            public DateTime Deadline
            {
                get
                {
                    try
                    {
                        return (DateTime)this[tableDebtors.Deadline];
                    }
                    catch (InvalidCastException e)
                    {
                        throw new StrongTypingException(StringTable.DeadlineNullMessage(), e);
                    }
                }
                set { this[tableDebtors.Deadline] = value; }
            }

            public string Email
            {
                get { return IsEmailNull() ? string.Empty : (string)this[tableDebtors.Email]; }
                set { this[tableDebtors.Email] = value; }
            }

            public string Comment
            {
                get { return IsCommentNull() ? string.Empty : (string)this[tableDebtors.Comment]; }
                set { this[tableDebtors.Comment] = value; }
            }

            public string Zip
            {
                get { return IsZipNull() ? string.Empty : (string)this[tableDebtors.Zip]; }
                set { this[tableDebtors.Zip] = value; }
            }

            public int Quantity
            {
                get
                {
                    try
                    {
                        return (int)this[tableDebtors.Quantity];
                    }
                    catch (InvalidCastException e)
                    {
                        throw new StrongTypingException(StringTable.QuantityNullMessage(), e);
                    }
                }
                set { this[tableDebtors.Quantity] = value; }
            }

            public Guid OwnerId
            {
                get
                {
                    try
                    {
                        object value = this[tableDebtors.OwnerId];
                        if (value == null)
                        {
                            return default(Guid);
                        }
                        return (Guid)value;
                    }
                    catch (InvalidCastException e)
                    {
                        throw new StrongTypingException(StringTable.OwnerIdNullMessage(), e);
                    }
                }
                set { this[tableDebtors.OwnerId] = value; }
            }

            public string Region
            {
                get { return IsRegionNull() ? string.Empty : (string)this[tableDebtors.Region]; }
                set { this[tableDebtors.Region] = value; }
            }

            public string Country
            {
                get { return IsCountryNull() ? string.Empty : (string)this[tableDebtors.Country]; }
                set { this[tableDebtors.Country] = value; }
            }

            public string Currency
            {
                get { return IsCurrencyNull() ? string.Empty : (string)this[tableDebtors.Currency]; }
                set { this[tableDebtors.Currency] = value; }
            }

            public string Tag
            {
                get { return IsTagNull() ? string.Empty : (string)this[tableDebtors.Tag]; }
                set { this[tableDebtors.Tag] = value; }
            }

            public string Category
            {
                get { return IsCategoryNull() ? string.Empty : (string)this[tableDebtors.Category]; }
                set { this[tableDebtors.Category] = value; }
            }

            public bool IsPaused
            {
                get { return IsIsPausedNull() ? false : (bool)this[tableDebtors.IsPaused]; }
                set { this[tableDebtors.IsPaused] = value; }
            }

            public string Description
            {
                get { return IsDescriptionNull() ? string.Empty : (string)this[tableDebtors.Description]; }
                set { this[tableDebtors.Description] = value; }
            }

            public string Remark
            {
                get { return IsRemarkNull() ? string.Empty : (string)this[tableDebtors.Remark]; }
                set { this[tableDebtors.Remark] = value; }
            }

            public double Limit
            {
                get
                {
                    try
                    {
                        return (double)this[tableDebtors.Limit];
                    }
                    catch (InvalidCastException e)
                    {
                        throw new StrongTypingException(StringTable.LimitNullMessage(), e);
                    }
                }
                set { this[tableDebtors.Limit] = value; }
            }

            public double Rate
            {
                get
                {
                    try
                    {
                        return (double)this[tableDebtors.Rate];
                    }
                    catch (InvalidCastException e)
                    {
                        throw new StrongTypingException(StringTable.RateNullMessage(), e);
                    }
                }
                set { this[tableDebtors.Rate] = value; }
            }

            public double Ceiling
            {
                get
                {
                    try
                    {
                        return (double)this[tableDebtors.Ceiling];
                    }
                    catch (InvalidCastException e)
                    {
                        throw new StrongTypingException(StringTable.CeilingNullMessage(), e);
                    }
                }
                set { this[tableDebtors.Ceiling] = value; }
            }

            public bool IsLocked
            {
                get { return IsIsLockedNull() ? false : (bool)this[tableDebtors.IsLocked]; }
                set { this[tableDebtors.IsLocked] = value; }
            }

            public bool IsEnabled
            {
                get { return IsIsEnabledNull() ? true : (bool)this[tableDebtors.IsEnabled]; }
                set { this[tableDebtors.IsEnabled] = value; }
            }

            public bool IsHidden
            {
                get { return IsIsHiddenNull() ? false : (bool)this[tableDebtors.IsHidden]; }
                set { this[tableDebtors.IsHidden] = value; }
            }

            public bool IsDeleted
            {
                get { return IsIsDeletedNull() ? false : (bool)this[tableDebtors.IsDeleted]; }
                set { this[tableDebtors.IsDeleted] = value; }
            }

            public string Title
            {
                get { return IsTitleNull() ? string.Empty : (string)this[tableDebtors.Title]; }
                set { this[tableDebtors.Title] = value; }
            }

            public string Subtitle
            {
                get { return IsSubtitleNull() ? string.Empty : (string)this[tableDebtors.Subtitle]; }
                set { this[tableDebtors.Subtitle] = value; }
            }

            public short Term
            {
                get
                {
                    try
                    {
                        return (short)this[tableDebtors.Term];
                    }
                    catch (InvalidCastException e)
                    {
                        throw new StrongTypingException(StringTable.TermNullMessage(), e);
                    }
                }
                set { this[tableDebtors.Term] = value; }
            }

            public short Cycle
            {
                get { return IsCycleNull() ? (short)0 : (short)this[tableDebtors.Cycle]; }
                set { this[tableDebtors.Cycle] = value; }
            }

            public bool IsRecurring
            {
                get { return IsIsRecurringNull() ? false : (bool)this[tableDebtors.IsRecurring]; }
                set { this[tableDebtors.IsRecurring] = value; }
            }

            public string Source
            {
                get { return IsSourceNull() ? string.Empty : (string)this[tableDebtors.Source]; }
                set { this[tableDebtors.Source] = value; }
            }

            public string Channel
            {
                get { return IsChannelNull() ? string.Empty : (string)this[tableDebtors.Channel]; }
                set { this[tableDebtors.Channel] = value; }
            }

            public bool IsVerified
            {
                get { return IsIsVerifiedNull() ? false : (bool)this[tableDebtors.IsVerified]; }
                set { this[tableDebtors.IsVerified] = value; }
            }

            public string Reason
            {
                get { return IsReasonNull() ? null : (string)this[tableDebtors.Reason]; }
                set { this[tableDebtors.Reason] = value; }
            }

            public bool IsApproved
            {
                get { return IsIsApprovedNull() ? false : (bool)this[tableDebtors.IsApproved]; }
                set { this[tableDebtors.IsApproved] = value; }
            }

            public bool IsReferenceIdNull() => IsNull(tableDebtors.ReferenceId);
            public void SetReferenceIdNull() => this[tableDebtors.ReferenceId] = Convert.DBNull;
            public bool IsSequenceNull() => IsNull(tableDebtors.Sequence);
            public void SetSequenceNull() => this[tableDebtors.Sequence] = Convert.DBNull;
            public bool IsCodeNull() => IsNull(tableDebtors.Code);
            public void SetCodeNull() => this[tableDebtors.Code] = Convert.DBNull;
            public bool IsNameNull() => IsNull(tableDebtors.Name);
            public void SetNameNull() => this[tableDebtors.Name] = Convert.DBNull;
            public bool IsBalanceNull() => IsNull(tableDebtors.Balance);
            public void SetBalanceNull() => this[tableDebtors.Balance] = Convert.DBNull;
            public bool IsCreatedDateNull() => IsNull(tableDebtors.CreatedDate);
            public void SetCreatedDateNull() => this[tableDebtors.CreatedDate] = Convert.DBNull;
            public bool IsPrincipalNull() => IsNull(tableDebtors.Principal);
            public void SetPrincipalNull() => this[tableDebtors.Principal] = Convert.DBNull;
            public bool IsInterestNull() => IsNull(tableDebtors.Interest);
            public void SetInterestNull() => this[tableDebtors.Interest] = Convert.DBNull;
            public bool IsDueDateNull() => IsNull(tableDebtors.DueDate);
            public void SetDueDateNull() => this[tableDebtors.DueDate] = Convert.DBNull;
            public bool IsReferenceNull() => IsNull(tableDebtors.Reference);
            public void SetReferenceNull() => this[tableDebtors.Reference] = Convert.DBNull;
            public bool IsPaidDateNull() => IsNull(tableDebtors.PaidDate);
            public void SetPaidDateNull() => this[tableDebtors.PaidDate] = Convert.DBNull;
            public bool IsStatusNull() => IsNull(tableDebtors.Status);
            public void SetStatusNull() => this[tableDebtors.Status] = Convert.DBNull;
            public bool IsIsActiveNull() => IsNull(tableDebtors.IsActive);
            public void SetIsActiveNull() => this[tableDebtors.IsActive] = Convert.DBNull;
            public bool IsIsClosedNull() => IsNull(tableDebtors.IsClosed);
            public void SetIsClosedNull() => this[tableDebtors.IsClosed] = Convert.DBNull;
            public bool IsNotesNull() => IsNull(tableDebtors.Notes);
            public void SetNotesNull() => this[tableDebtors.Notes] = Convert.DBNull;
            public bool IsAddressNull() => IsNull(tableDebtors.Address);
            public void SetAddressNull() => this[tableDebtors.Address] = Convert.DBNull;
            public bool IsCityNull() => IsNull(tableDebtors.City);
            public void SetCityNull() => this[tableDebtors.City] = Convert.DBNull;
            public bool IsAccountIdNull() => IsNull(tableDebtors.AccountId);
            public void SetAccountIdNull() => this[tableDebtors.AccountId] = Convert.DBNull;
            public bool IsIsFlaggedNull() => IsNull(tableDebtors.IsFlagged);
            public void SetIsFlaggedNull() => this[tableDebtors.IsFlagged] = Convert.DBNull;
            public bool IsModifiedNull() => IsNull(tableDebtors.Modified);
            public void SetModifiedNull() => this[tableDebtors.Modified] = Convert.DBNull;
            public bool IsOwnerNull() => IsNull(tableDebtors.Owner);
            public void SetOwnerNull() => this[tableDebtors.Owner] = Convert.DBNull;
            public bool IsFeeNull() => IsNull(tableDebtors.Fee);
            public void SetFeeNull() => this[tableDebtors.Fee] = Convert.DBNull;
            public bool IsIsPrintedNull() => IsNull(tableDebtors.IsPrinted);
            public void SetIsPrintedNull() => this[tableDebtors.IsPrinted] = Convert.DBNull;
            public bool IsIsSentNull() => IsNull(tableDebtors.IsSent);
            public void SetIsSentNull() => this[tableDebtors.IsSent] = Convert.DBNull;
            public bool IsPhoneNull() => IsNull(tableDebtors.Phone);
            public void SetPhoneNull() => this[tableDebtors.Phone] = Convert.DBNull;
            public bool IsDeadlineNull() => IsNull(tableDebtors.Deadline);
            public void SetDeadlineNull() => this[tableDebtors.Deadline] = Convert.DBNull;
            public bool IsEmailNull() => IsNull(tableDebtors.Email);
            public void SetEmailNull() => this[tableDebtors.Email] = Convert.DBNull;
            public bool IsCommentNull() => IsNull(tableDebtors.Comment);
            public void SetCommentNull() => this[tableDebtors.Comment] = Convert.DBNull;
            public bool IsZipNull() => IsNull(tableDebtors.Zip);
            public void SetZipNull() => this[tableDebtors.Zip] = Convert.DBNull;
            public bool IsQuantityNull() => IsNull(tableDebtors.Quantity);
            public void SetQuantityNull() => this[tableDebtors.Quantity] = Convert.DBNull;
            public bool IsOwnerIdNull() => IsNull(tableDebtors.OwnerId);
            public void SetOwnerIdNull() => this[tableDebtors.OwnerId] = Convert.DBNull;
            public bool IsRegionNull() => IsNull(tableDebtors.Region);
            public void SetRegionNull() => this[tableDebtors.Region] = Convert.DBNull;
            public bool IsCountryNull() => IsNull(tableDebtors.Country);
            public void SetCountryNull() => this[tableDebtors.Country] = Convert.DBNull;
            public bool IsCurrencyNull() => IsNull(tableDebtors.Currency);
            public void SetCurrencyNull() => this[tableDebtors.Currency] = Convert.DBNull;
            public bool IsTagNull() => IsNull(tableDebtors.Tag);
            public void SetTagNull() => this[tableDebtors.Tag] = Convert.DBNull;
            public bool IsCategoryNull() => IsNull(tableDebtors.Category);
            public void SetCategoryNull() => this[tableDebtors.Category] = Convert.DBNull;
            public bool IsIsPausedNull() => IsNull(tableDebtors.IsPaused);
            public void SetIsPausedNull() => this[tableDebtors.IsPaused] = Convert.DBNull;
            public bool IsDescriptionNull() => IsNull(tableDebtors.Description);
            public void SetDescriptionNull() => this[tableDebtors.Description] = Convert.DBNull;
            public bool IsRemarkNull() => IsNull(tableDebtors.Remark);
            public void SetRemarkNull() => this[tableDebtors.Remark] = Convert.DBNull;
            public bool IsLimitNull() => IsNull(tableDebtors.Limit);
            public void SetLimitNull() => this[tableDebtors.Limit] = Convert.DBNull;
            public bool IsRateNull() => IsNull(tableDebtors.Rate);
            public void SetRateNull() => this[tableDebtors.Rate] = Convert.DBNull;
            public bool IsCeilingNull() => IsNull(tableDebtors.Ceiling);
            public void SetCeilingNull() => this[tableDebtors.Ceiling] = Convert.DBNull;
            public bool IsIsLockedNull() => IsNull(tableDebtors.IsLocked);
            public void SetIsLockedNull() => this[tableDebtors.IsLocked] = Convert.DBNull;
            public bool IsIsEnabledNull() => IsNull(tableDebtors.IsEnabled);
            public void SetIsEnabledNull() => this[tableDebtors.IsEnabled] = Convert.DBNull;
            public bool IsIsHiddenNull() => IsNull(tableDebtors.IsHidden);
            public void SetIsHiddenNull() => this[tableDebtors.IsHidden] = Convert.DBNull;
            public bool IsIsDeletedNull() => IsNull(tableDebtors.IsDeleted);
            public void SetIsDeletedNull() => this[tableDebtors.IsDeleted] = Convert.DBNull;
            public bool IsTitleNull() => IsNull(tableDebtors.Title);
            public void SetTitleNull() => this[tableDebtors.Title] = Convert.DBNull;
            public bool IsSubtitleNull() => IsNull(tableDebtors.Subtitle);
            public void SetSubtitleNull() => this[tableDebtors.Subtitle] = Convert.DBNull;
            public bool IsTermNull() => IsNull(tableDebtors.Term);
            public void SetTermNull() => this[tableDebtors.Term] = Convert.DBNull;
            public bool IsCycleNull() => IsNull(tableDebtors.Cycle);
            public void SetCycleNull() => this[tableDebtors.Cycle] = Convert.DBNull;
            public bool IsIsRecurringNull() => IsNull(tableDebtors.IsRecurring);
            public void SetIsRecurringNull() => this[tableDebtors.IsRecurring] = Convert.DBNull;
            public bool IsSourceNull() => IsNull(tableDebtors.Source);
            public void SetSourceNull() => this[tableDebtors.Source] = Convert.DBNull;
            public bool IsChannelNull() => IsNull(tableDebtors.Channel);
            public void SetChannelNull() => this[tableDebtors.Channel] = Convert.DBNull;
            public bool IsIsVerifiedNull() => IsNull(tableDebtors.IsVerified);
            public void SetIsVerifiedNull() => this[tableDebtors.IsVerified] = Convert.DBNull;
            public bool IsReasonNull() => IsNull(tableDebtors.Reason);
            public void SetReasonNull() => this[tableDebtors.Reason] = Convert.DBNull;
            public bool IsIsApprovedNull() => IsNull(tableDebtors.IsApproved);
            public void SetIsApprovedNull() => this[tableDebtors.IsApproved] = Convert.DBNull;
        }

        //аргументы события изменения строки
        [System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
        public class DebtorsRowChangeEvent : EventArgs
        {
            private DebtorsRow eventRow;

            private DataRowAction eventAction;

            public DebtorsRowChangeEvent(DebtorsRow row, DataRowAction action)
            {
                eventRow = row;
                eventAction = action;
            }

            public DebtorsRow Row
            {
                get { return eventRow; }
            }

            public DataRowAction Action
            {
                get { return eventAction; }
            }
        }

        [System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
        public delegate void DebtorsRowChangeEventHandler(object sender, DebtorsRowChangeEvent e);
    }
}
