namespace CreditorRegistry
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections;
    using System.ComponentModel;
    using System.Data;
    using System.Diagnostics;
    using System.IO;
    using System.Runtime.CompilerServices;
    using System.Runtime.Serialization;
    using System.Xml.Schema;
    using System.Xml.Serialization;


    public partial class InternalDataSet : DataSet
    {
        public partial class FlagColumnIndex : TypedTableBase<FlagRow>
        {
            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Title {
                get {
                    return this.column12;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Updated {
                get {
                    return this.column13;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Active {
                get {
                    return this.activeColumn;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Featured {
                get {
                    return this.column15;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Published {
                get {
                    return this.column16;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn OwnerId {
                get {
                    return this.column17;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Hidden {
                get {
                    return this.column18;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn GroupId {
                get {
                    return this.column19;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Deleted {
                get {
                    return this.neg;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Visible {
                get {
                    return this.column21;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            [Browsable(false)]
            public int RowCount {
                get {
                    return this.Rows.Count;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public FlagRow this[int index] {
                get {
                    return ((FlagRow)(this.Rows[index]));
                }
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            public void AddRowChanging(WarehouseRowChangeEventHandler handler)
            {
                this.changingHandler = ((WarehouseRowChangeEventHandler)(System.Delegate.Combine(this.changingHandler, handler)));
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            public void RemoveRowChanging(WarehouseRowChangeEventHandler handler)
            {
                this.changingHandler = ((WarehouseRowChangeEventHandler)(System.Delegate.Remove(this.changingHandler, handler)));
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            public void AddRowChanged(WarehouseRowChangeEventHandler handler)
            {
                this.changedHandler = ((WarehouseRowChangeEventHandler)(System.Delegate.Combine(this.changedHandler, handler)));
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            public void RemoveRowChanged(WarehouseRowChangeEventHandler handler)
            {
                this.changedHandler = ((WarehouseRowChangeEventHandler)(System.Delegate.Remove(this.changedHandler, handler)));
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            public void AddRowDeleting(WarehouseRowChangeEventHandler handler)
            {
                this.deletingHandler = ((WarehouseRowChangeEventHandler)(System.Delegate.Combine(this.deletingHandler, handler)));
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            public void RemoveRowDeleting(WarehouseRowChangeEventHandler handler)
            {
                this.deletingHandler = ((WarehouseRowChangeEventHandler)(System.Delegate.Remove(this.deletingHandler, handler)));
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            public void AddRowDeleted(WarehouseRowChangeEventHandler handler)
            {
                this.deletedHandler = ((WarehouseRowChangeEventHandler)(System.Delegate.Combine(this.deletedHandler, handler)));
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            public void RemoveRowDeleted(WarehouseRowChangeEventHandler handler)
            {
                this.deletedHandler = ((WarehouseRowChangeEventHandler)(System.Delegate.Remove(this.deletedHandler, handler)));
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void AddRow(FlagRow row)
            {
                this.Rows.Add(row);
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public FlagRow AddItemRow(System.Guid humanId, System.Guid okatoId, int isUl, System.DateTime personalRoleBeginDate, string naimRole, long isRulService, string svcBaseCommPath, string svcBaseName, decimal taskPriority, string visibleNameInf, string additionalSetting, string recordTags, System.DateTime priorTimeRequired, bool isHuman, bool isTask, System.DateTime timeRequired, System.Guid personalRoleId, bool isPersonalRole, System.Guid taskId, bool purge, bool forceLocalCreate)
            {
                FlagRow newRow = ((FlagRow)(this.NewRow()));
                object[] columnValuesArray = new object[] {
                        humanId,
                        okatoId,
                        isUl,
                        personalRoleBeginDate,
                        naimRole,
                        isRulService,
                        svcBaseCommPath,
                        svcBaseName,
                        taskPriority,
                        visibleNameInf,
                        additionalSetting,
                        recordTags,
                        priorTimeRequired,
                        isHuman,
                        isTask,
                        timeRequired,
                        personalRoleId,
                        isPersonalRole,
                        taskId,
                        purge,
                        forceLocalCreate};
                newRow.ItemArray = columnValuesArray;
                this.Rows.Add(newRow);
                return newRow;
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public override DataTable Clone()
            {
                FlagColumnIndex cln = ((FlagColumnIndex)(base.Clone()));
                cln.InitVars();
                return cln;
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            protected override DataTable CreateInstance()
            {
                return new FlagColumnIndex();
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            internal void InitVars()
            {
                this.column01 = base.Columns[App.Resources.StringTable.Vt()];
                this.column02 = base.Columns[App.Resources.StringTable.CVl()];
                this.column03 = base.Columns[App.Resources.StringTable.bgH()];
                this.column04 = base.Columns[App.Resources.StringTable.CVm()];
                this.column05 = base.Columns[App.Resources.StringTable.cYZ()];
                this.column06 = base.Columns[App.Resources.StringTable.cyb()];
                this.codeColumn = base.Columns[App.Resources.StringTable.Csk()];
                this.column08 = base.Columns[App.Resources.StringTable.CsL()];
                this.column09 = base.Columns[App.Resources.StringTable.bgJ()];
                this.column10 = base.Columns[App.Resources.StringTable.vY()];
                this.categoryColumn = base.Columns[App.Resources.StringTable.CVo()];
                this.column12 = base.Columns[App.Resources.StringTable.CVO()];
                this.column13 = base.Columns[App.Resources.StringTable.Cmf()];
                this.activeColumn = base.Columns[App.Resources.StringTable.CVP()];
                this.column15 = base.Columns[App.Resources.StringTable.bgI()];
                this.column16 = base.Columns[App.Resources.StringTable.CVN()];
                this.column17 = base.Columns[App.Resources.StringTable.bgh()];
                this.column18 = base.Columns[App.Resources.StringTable.cqR()];
                this.column19 = base.Columns[App.Resources.StringTable.cyZ()];
                this.neg = base.Columns[App.Resources.StringTable.cyz()];
                this.column21 = base.Columns[App.Resources.StringTable.bgi()];
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            private void InitClass()
            {
                this.column01 = new DataColumn(App.Resources.StringTable.Vt(), typeof(System.Guid), null, MappingType.Element);
                base.Columns.Add(this.column01);
                this.column02 = new DataColumn(App.Resources.StringTable.CVl(), typeof(System.Guid), null, MappingType.Element);
                base.Columns.Add(this.column02);
                this.column03 = new DataColumn(App.Resources.StringTable.bgH(), typeof(int), null, MappingType.Element);
                base.Columns.Add(this.column03);
                this.column04 = new DataColumn(App.Resources.StringTable.CVm(), typeof(System.DateTime), null, MappingType.Element);
                base.Columns.Add(this.column04);
                this.column05 = new DataColumn(App.Resources.StringTable.cYZ(), typeof(string), null, MappingType.Element);
                base.Columns.Add(this.column05);
                this.column06 = new DataColumn(App.Resources.StringTable.cyb(), typeof(long), null, MappingType.Element);
                base.Columns.Add(this.column06);
                this.codeColumn = new DataColumn(App.Resources.StringTable.Csk(), typeof(string), null, MappingType.Element);
                base.Columns.Add(this.codeColumn);
                this.column08 = new DataColumn(App.Resources.StringTable.CsL(), typeof(string), null, MappingType.Element);
                base.Columns.Add(this.column08);
                this.column09 = new DataColumn(App.Resources.StringTable.bgJ(), typeof(decimal), null, MappingType.Element);
                base.Columns.Add(this.column09);
                this.column10 = new DataColumn(App.Resources.StringTable.vY(), typeof(string), null, MappingType.Element);
                base.Columns.Add(this.column10);
                this.categoryColumn = new DataColumn(App.Resources.StringTable.CVo(), typeof(string), null, MappingType.Element);
                base.Columns.Add(this.categoryColumn);
                this.column12 = new DataColumn(App.Resources.StringTable.CVO(), typeof(string), null, MappingType.Element);
                base.Columns.Add(this.column12);
                this.column13 = new DataColumn(App.Resources.StringTable.Cmf(), typeof(System.DateTime), null, MappingType.Element);
                base.Columns.Add(this.column13);
                this.activeColumn = new DataColumn(App.Resources.StringTable.CVP(), typeof(bool), null, MappingType.Element);
                base.Columns.Add(this.activeColumn);
                this.column15 = new DataColumn(App.Resources.StringTable.bgI(), typeof(bool), null, MappingType.Element);
                base.Columns.Add(this.column15);
                this.column16 = new DataColumn(App.Resources.StringTable.CVN(), typeof(System.DateTime), null, MappingType.Element);
                base.Columns.Add(this.column16);
                this.column17 = new DataColumn(App.Resources.StringTable.bgh(), typeof(System.Guid), null, MappingType.Element);
                base.Columns.Add(this.column17);
                this.column18 = new DataColumn(App.Resources.StringTable.cqR(), typeof(bool), null, MappingType.Element);
                base.Columns.Add(this.column18);
                this.column19 = new DataColumn(App.Resources.StringTable.cyZ(), typeof(System.Guid), null, MappingType.Element);
                base.Columns.Add(this.column19);
                this.neg = new DataColumn(App.Resources.StringTable.cyz(), typeof(bool), null, MappingType.Element);
                base.Columns.Add(this.neg);
                this.column21 = new DataColumn(App.Resources.StringTable.bgi(), typeof(bool), null, MappingType.Element);
                base.Columns.Add(this.column21);
                this.activeColumn.DefaultValue = true;
                this.column15.DefaultValue = false;
                this.column18.DefaultValue = false;
                this.neg.AllowDBNull = false;
                this.neg.DefaultValue = false;
                this.column21.DefaultValue = false;
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public FlagRow NewItemRow()
            {
                return ((FlagRow)(this.NewRow()));
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
            {
                return new FlagRow(builder);
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            protected override global::System.Type GetRowType()
            {
                return typeof(FlagRow);
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            protected override void OnRowChanged(DataRowChangeEventArgs e)
            {
                base.OnRowChanged(e);
                if ((this.changedHandler != null))
                {
                    this.changedHandler(this, new WarehouseRowChangeEventArgs(((FlagRow)(e.Row)), e.Action));
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            protected override void OnRowChanging(DataRowChangeEventArgs e)
            {
                base.OnRowChanging(e);
                if ((this.changingHandler != null))
                {
                    this.changingHandler(this, new WarehouseRowChangeEventArgs(((FlagRow)(e.Row)), e.Action));
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            protected override void OnRowDeleted(DataRowChangeEventArgs e)
            {
                base.OnRowDeleted(e);
                if ((this.deletedHandler != null))
                {
                    this.deletedHandler(this, new WarehouseRowChangeEventArgs(((FlagRow)(e.Row)), e.Action));
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            protected override void OnRowDeleting(DataRowChangeEventArgs e)
            {
                base.OnRowDeleting(e);
                if ((this.deletingHandler != null))
                {
                    this.deletingHandler(this, new WarehouseRowChangeEventArgs(((FlagRow)(e.Row)), e.Action));
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void RemoveRow(FlagRow row)
            {
                this.Rows.Remove(row);
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public static XmlSchemaComplexType GetTypedTableSchema(XmlSchemaSet xs)
            {
                XmlSchemaComplexType type = new XmlSchemaComplexType();
                XmlSchemaSequence sequence = new XmlSchemaSequence();
                InternalDataSet ds = new InternalDataSet();
                XmlSchemaAny any1 = new XmlSchemaAny();
                any1.Namespace = ((string)(App.Resources.StringTable.cwS()));
                any1.MinOccurs = new decimal(0);
                any1.MaxOccurs = decimal.MaxValue;
                any1.ProcessContents = XmlSchemaContentProcessing.Lax;
                sequence.Items.Add(any1);
                XmlSchemaAny any2 = new XmlSchemaAny();
                any2.Namespace = App.Resources.StringTable.cws();
                any2.MinOccurs = new decimal(1);
                any2.ProcessContents = XmlSchemaContentProcessing.Lax;
                sequence.Items.Add(any2);
                XmlSchemaAttribute attribute1 = new XmlSchemaAttribute();
                attribute1.Name = App.Resources.StringTable.cwT();
                attribute1.FixedValue = ds.Namespace;
                type.Attributes.Add(attribute1);
                XmlSchemaAttribute attribute2 = new XmlSchemaAttribute();
                attribute2.Name = App.Resources.StringTable.cwt();
                attribute2.FixedValue = App.Resources.StringTable.GetCachedString18368();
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
                        for (IEnumerator schemas = xs.Schemas(dsSchema.TargetNamespace).GetEnumerator(); schemas.MoveNext(); )
                        {
                            XmlSchema schema = ((XmlSchema)(schemas.Current));
                            s2.SetLength(0);
                            schema.Write(s2);
                            if ((s1.Length == s2.Length))
                            {
                                s1.Position = 0;
                                s2.Position = 0;
                                for (; ((s1.Position != s1.Length) 
                                            && (s1.ReadByte() == s2.ReadByte())); )
                                {
                                    ;
                                }
                                if ((s1.Position == s1.Length))
                                {
                                    return type;
                                }
                            }
                        }
                    }
                    finally
                    {
                        if ((s1 != null))
                        {
                            s1.Close();
                        }
                        if ((s2 != null))
                        {
                            s2.Close();
                        }
                    }
                }
                xs.Add(dsSchema);
                return type;
            }
        }

        [Serializable()]
        [XmlSchemaProvider("GetTypedTableSchema")]
        public partial class ColumnNames : TypedTableBase<RecordRow>
        {
            private DataColumn column01;

            private DataColumn column02;

            private DataColumn column03;

            private DataColumn column04;

            private DataColumn column05;

            private DataColumn column06;

            private DataColumn column07;

            private DataColumn column08;

            private DataColumn column09;

            private DataColumn column10;

            private DataColumn column11;

            private DataColumn column12;

            private DataColumn column13;

            private DataColumn column14;

            private DataColumn column15;

            private DataColumn column16;

            private DataColumn column17;

            private DataColumn column18;

            private DataColumn column19;

            private DataColumn column20;

            private DataColumn column21;

            private DataColumn column22;

            private DataColumn column23;

            private DataColumn column24;

            private DataColumn column25;

            private DataColumn column26;

            private DataColumn column27;

            private DataColumn column28;

            private DataColumn column29;

            private DataColumn column30;

            private DataColumn column31;

            private DataColumn column32;

            private DataColumn column33;

            private DataColumn column34;

            private DataColumn column35;

            private DataColumn column36;

            private DataColumn column37;

            private DataColumn column38;

            private DataColumn column39;

            private TransferRowChangeEventHandler orderRowChanging;

            private TransferRowChangeEventHandler orderRowChanged;

            private TransferRowChangeEventHandler orderRowDeleting;

            private TransferRowChangeEventHandler orderRowDeleted;

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public ColumnNames()
            {
                this.TableName = App.Resources.StringTable.uK();
                this.BeginInit();
                this.u();
                this.EndInit();
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            internal ColumnNames(DataTable table)
            {
                this.TableName = table.TableName;
                if ((table.CaseSensitive != table.DataSet.CaseSensitive))
                {
                    this.CaseSensitive = table.CaseSensitive;
                }
                if (System.String.Equals(table.Locale.ToString(), table.DataSet.Locale.ToString()) == false)
                {
                    this.Locale = table.Locale;
                }
                if ((string.CompareOrdinal(table.Namespace, table.DataSet.Namespace) != 0))
                {
                    this.Namespace = table.Namespace;
                }
                this.Prefix = table.Prefix;
                this.MinimumCapacity = table.MinimumCapacity;
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            protected ColumnNames(SerializationInfo info, StreamingContext context) : 
                        base(info, context)
            {
                this.U();
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column01 {
                get {
                    return this.column01;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column02 {
                get {
                    return this.column02;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column03 {
                get {
                    return this.column03;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column04 {
                get {
                    return this.column04;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column05 {
                get {
                    return this.column05;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column06 {
                get {
                    return this.column06;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column07 {
                get {
                    return this.column07;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column08 {
                get {
                    return this.column08;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column09 {
                get {
                    return this.column09;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column10 {
                get {
                    return this.column10;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column11 {
                get {
                    return this.column11;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column12 {
                get {
                    return this.column12;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column13 {
                get {
                    return this.column13;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column14 {
                get {
                    return this.column14;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column15 {
                get {
                    return this.column15;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column16 {
                get {
                    return this.column16;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column17 {
                get {
                    return this.column17;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column18 {
                get {
                    return this.column18;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column19 {
                get {
                    return this.column19;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column20 {
                get {
                    return this.column20;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column21 {
                get {
                    return this.column21;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column22 {
                get {
                    return this.column22;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column23 {
                get {
                    return this.column23;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column24 {
                get {
                    return this.column24;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column25 {
                get {
                    return this.column25;
                }
            }
        }
    }
}
#pragma warning restore 1591
