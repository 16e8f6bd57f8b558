using System;
using System.Xml.Serialization;
using System.Data;
using System.Xml.Schema;
using System.Collections;
using System.ComponentModel;
using System.CodeDom.Compiler;
using System.Diagnostics;
using Microsoft.VisualBasic.CompilerServices;
using App.Resources;

namespace CreditorRegistry {
    public partial class InternalDataSet : DataSet {
        public partial class ColumnNames : TypedTableBase<RecordRow> {

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column26 {
                get {
                    return this.column26;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column27 {
                get {
                    return this.column27;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column28 {
                get {
                    return this.column28;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column29 {
                get {
                    return this.column29;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column30 {
                get {
                    return this.column30;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column31 {
                get {
                    return this.column31;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column32 {
                get {
                    return this.column32;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column33 {
                get {
                    return this.column33;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column34 {
                get {
                    return this.column34;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column35 {
                get {
                    return this.column35;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column36 {
                get {
                    return this.column36;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column37 {
                get {
                    return this.column37;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column38 {
                get {
                    return this.column38;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public DataColumn Column39 {
                get {
                    return this.column39;
                }
            }

            [Browsable(false)]
            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public int Count {
                get {
                    return this.Rows.Count;
                }
            }
            
            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public RecordRow this[int index] {
                get {
                    return ((RecordRow)(this.Rows[index]));
                }
            }
            
            [System.Runtime.CompilerServices.SpecialName()]
            public void AddRowChanging(TransferRowChangeEventHandler handler) {
                TransferRowChangeEventHandler current = this.orderRowChanging;
                TransferRowChangeEventHandler previous;
                do {
                    previous = current;
                    TransferRowChangeEventHandler combined = ((TransferRowChangeEventHandler)(System.Delegate.Combine(previous, handler)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.orderRowChanging, combined, previous);
                }
                while ((current != previous));
            }

            [System.Runtime.CompilerServices.SpecialName()]
            public void RemoveRowChanging(TransferRowChangeEventHandler handler) {
                TransferRowChangeEventHandler current = this.orderRowChanging;
                TransferRowChangeEventHandler previous;
                do {
                    previous = current;
                    TransferRowChangeEventHandler combined = ((TransferRowChangeEventHandler)(System.Delegate.Remove(previous, handler)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.orderRowChanging, combined, previous);
                }
                while ((current != previous));
            }

            [System.Runtime.CompilerServices.SpecialName()]
            public void AddRowChanged(TransferRowChangeEventHandler handler) {
                TransferRowChangeEventHandler current = this.orderRowChanged;
                TransferRowChangeEventHandler previous;
                do {
                    previous = current;
                    TransferRowChangeEventHandler combined = ((TransferRowChangeEventHandler)(System.Delegate.Combine(previous, handler)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.orderRowChanged, combined, previous);
                }
                while ((current != previous));
            }

            [System.Runtime.CompilerServices.SpecialName()]
            public void RemoveRowChanged(TransferRowChangeEventHandler handler) {
                TransferRowChangeEventHandler current = this.orderRowChanged;
                TransferRowChangeEventHandler previous;
                do {
                    previous = current;
                    TransferRowChangeEventHandler combined = ((TransferRowChangeEventHandler)(System.Delegate.Remove(previous, handler)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.orderRowChanged, combined, previous);
                }
                while ((current != previous));
            }

            [System.Runtime.CompilerServices.SpecialName()]
            public void AddRowDeleting(TransferRowChangeEventHandler handler) {
                TransferRowChangeEventHandler current = this.orderRowDeleting;
                TransferRowChangeEventHandler previous;
                do {
                    previous = current;
                    TransferRowChangeEventHandler combined = ((TransferRowChangeEventHandler)(System.Delegate.Combine(previous, handler)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.orderRowDeleting, combined, previous);
                }
                while ((current != previous));
            }

            [System.Runtime.CompilerServices.SpecialName()]
            public void RemoveRowDeleting(TransferRowChangeEventHandler handler) {
                TransferRowChangeEventHandler current = this.orderRowDeleting;
                TransferRowChangeEventHandler previous;
                do {
                    previous = current;
                    TransferRowChangeEventHandler combined = ((TransferRowChangeEventHandler)(System.Delegate.Remove(previous, handler)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.orderRowDeleting, combined, previous);
                }
                while ((current != previous));
            }

            [System.Runtime.CompilerServices.SpecialName()]
            public void AddRowDeleted(TransferRowChangeEventHandler handler) {
                TransferRowChangeEventHandler current = this.orderRowDeleted;
                TransferRowChangeEventHandler previous;
                do {
                    previous = current;
                    TransferRowChangeEventHandler combined = ((TransferRowChangeEventHandler)(System.Delegate.Combine(previous, handler)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.orderRowDeleted, combined, previous);
                }
                while ((current != previous));
            }

            [System.Runtime.CompilerServices.SpecialName()]
            public void RemoveRowDeleted(TransferRowChangeEventHandler handler) {
                TransferRowChangeEventHandler current = this.orderRowDeleted;
                TransferRowChangeEventHandler previous;
                do {
                    previous = current;
                    TransferRowChangeEventHandler combined = ((TransferRowChangeEventHandler)(System.Delegate.Remove(previous, handler)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.orderRowDeleted, combined, previous);
                }
                while ((current != previous));
            }
            
            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void AddRow(RecordRow row) {
                this.Rows.Add(row);
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public RecordRow AddRecordRow(System.Guid value01, System.Guid value02, int value03, DateTime value04, string value05, long value06, decimal value07, decimal value08, decimal value09, decimal value10, string value11, string value12, System.Guid value13, string value14, DateTime value15, string value16, string value17, bool value18, string value19, DateTime value20, string value21, System.Guid value22, DateTime value23, string value24, bool value25, string value26, decimal value27, decimal value28, decimal value29, decimal value30, decimal value31, bool value32, System.Guid value33, string value34, string value35, bool value36, System.Guid value37, bool value38, bool value39) {
                RecordRow row = ((RecordRow)(this.NewRow()));
                object[] values = new object[] {
                        value01,
                        value02,
                        value03,
                        value04,
                        value05,
                        value06,
                        value07,
                        value08,
                        value09,
                        value10,
                        value11,
                        value12,
                        value13,
                        value14,
                        value15,
                        value16,
                        value17,
                        value18,
                        value19,
                        value20,
                        value21,
                        value22,
                        value23,
                        value24,
                        value25,
                        value26,
                        value27,
                        value28,
                        value29,
                        value30,
                        value31,
                        value32,
                        value33,
                        value34,
                        value35,
                        value36,
                        value37,
                        value38,
                        value39};
                row.ItemArray = values;
                this.Rows.Add(row);
                return row;
            }
            
            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public override DataTable Clone() {
                ColumnNames clone = ((ColumnNames)(base.Clone()));
                clone.InitVars();
                return clone;
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            protected override DataTable CreateInstance() {
                return new ColumnNames();
            }
            
            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            internal void InitVars() {
                this.column01 = ((DataColumn)(base.Columns[StringTable.Vt()]));
                this.column02 = ((DataColumn)(base.Columns[StringTable.CVl()]));
                this.column03 = ((DataColumn)(base.Columns[StringTable.bgH()]));
                this.column04 = ((DataColumn)(base.Columns[StringTable.CVm()]));
                this.column05 = ((DataColumn)(base.Columns[StringTable.cYZ()]));
                this.column06 = ((DataColumn)(base.Columns[StringTable.cyb()]));
                this.column07 = ((DataColumn)(base.Columns[StringTable.bgJ()]));
                this.column08 = ((DataColumn)(base.Columns[StringTable.GetCachedString18362()]));
                this.column09 = ((DataColumn)(base.Columns[StringTable.GetCachedString18363()]));
                this.column10 = ((DataColumn)(base.Columns[StringTable.BPM()]));
                this.column11 = ((DataColumn)(base.Columns[StringTable.GetCachedString18364()]));
                this.column12 = ((DataColumn)(base.Columns[StringTable.vY()]));
                this.column13 = ((DataColumn)(base.Columns[StringTable.cyx()]));
                this.column14 = ((DataColumn)(base.Columns[StringTable.CVO()]));
                this.column15 = ((DataColumn)(base.Columns[StringTable.cyY()]));
                this.column16 = ((DataColumn)(base.Columns[StringTable.CVo()]));
                this.column17 = ((DataColumn)(base.Columns[StringTable.Csk()]));
                this.column18 = ((DataColumn)(base.Columns[StringTable.cyA()]));
                this.column19 = ((DataColumn)(base.Columns[StringTable.CVp()]));
                this.column20 = ((DataColumn)(base.Columns[StringTable.CVN()]));
                this.column21 = ((DataColumn)(base.Columns[StringTable.CVn()]));
                this.column22 = ((DataColumn)(base.Columns[StringTable.tP()]));
                this.column23 = ((DataColumn)(base.Columns[StringTable.Cmf()]));
                this.column24 = ((DataColumn)(base.Columns[StringTable.cqp()]));
                this.column25 = ((DataColumn)(base.Columns[StringTable.CVP()]));
                this.column26 = ((DataColumn)(base.Columns[StringTable.GetCachedString18365()]));
                this.column27 = ((DataColumn)(base.Columns[StringTable.GetCachedString18369()]));
                this.column28 = ((DataColumn)(base.Columns[StringTable.GetCachedString18370()]));
                this.column29 = ((DataColumn)(base.Columns[StringTable.GetCachedString18371()]));
                this.column30 = ((DataColumn)(base.Columns[StringTable.GetCachedString18372()]));
                this.column31 = ((DataColumn)(base.Columns[StringTable.GetCachedString18373()]));
                this.column32 = ((DataColumn)(base.Columns[StringTable.bgI()]));
                this.column33 = ((DataColumn)(base.Columns[StringTable.bgh()]));
                this.column34 = ((DataColumn)(base.Columns[StringTable.GetCachedString18374()]));
                this.column35 = ((DataColumn)(base.Columns[StringTable.GetCachedString18375()]));
                this.column36 = ((DataColumn)(base.Columns[StringTable.cqR()]));
                this.column37 = ((DataColumn)(base.Columns[StringTable.cyZ()]));
                this.column38 = ((DataColumn)(base.Columns[StringTable.cyz()]));
                this.column39 = ((DataColumn)(base.Columns[StringTable.bgi()]));
            }
            
            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            private void InitClass() {
                this.column01 = new DataColumn(StringTable.Vt(), typeof(System.Guid), null, MappingType.Element);
                base.Columns.Add(this.column01);
                this.column02 = new DataColumn(StringTable.CVl(), typeof(System.Guid), null, MappingType.Element);
                base.Columns.Add(this.column02);
                this.column03 = new DataColumn(StringTable.bgH(), typeof(int), null, MappingType.Element);
                base.Columns.Add(this.column03);
                this.column04 = new DataColumn(StringTable.CVm(), typeof(DateTime), null, MappingType.Element);
                base.Columns.Add(this.column04);
                this.column05 = new DataColumn(StringTable.cYZ(), typeof(string), null, MappingType.Element);
                base.Columns.Add(this.column05);
                this.column06 = new DataColumn(StringTable.cyb(), typeof(long), null, MappingType.Element);
                base.Columns.Add(this.column06);
                this.column07 = new DataColumn(StringTable.bgJ(), typeof(decimal), null, MappingType.Element);
                base.Columns.Add(this.column07);
                this.column08 = new DataColumn(StringTable.GetCachedString18362(), typeof(decimal), null, MappingType.Element);
                base.Columns.Add(this.column08);
                this.column09 = new DataColumn(StringTable.GetCachedString18363(), typeof(decimal), null, MappingType.Element);
                base.Columns.Add(this.column09);
                this.column10 = new DataColumn(StringTable.BPM(), typeof(decimal), null, MappingType.Element);
                base.Columns.Add(this.column10);
                this.column11 = new DataColumn(StringTable.GetCachedString18364(), typeof(string), null, MappingType.Element);
                base.Columns.Add(this.column11);
                this.column12 = new DataColumn(StringTable.vY(), typeof(string), null, MappingType.Element);
                base.Columns.Add(this.column12);
                this.column13 = new DataColumn(StringTable.cyx(), typeof(System.Guid), null, MappingType.Element);
                base.Columns.Add(this.column13);
                this.column14 = new DataColumn(StringTable.CVO(), typeof(string), null, MappingType.Element);
                base.Columns.Add(this.column14);
                this.column15 = new DataColumn(StringTable.cyY(), typeof(DateTime), null, MappingType.Element);
                base.Columns.Add(this.column15);
                this.column16 = new DataColumn(StringTable.CVo(), typeof(string), null, MappingType.Element);
                base.Columns.Add(this.column16);
                this.column17 = new DataColumn(StringTable.Csk(), typeof(string), null, MappingType.Element);
                base.Columns.Add(this.column17);
                this.column18 = new DataColumn(StringTable.cyA(), typeof(bool), null, MappingType.Element);
                base.Columns.Add(this.column18);
                this.column19 = new DataColumn(StringTable.CVp(), typeof(string), null, MappingType.Element);
                base.Columns.Add(this.column19);
                this.column20 = new DataColumn(StringTable.CVN(), typeof(DateTime), null, MappingType.Element);
                base.Columns.Add(this.column20);
                this.column21 = new DataColumn(StringTable.CVn(), typeof(string), null, MappingType.Element);
                base.Columns.Add(this.column21);
                this.column22 = new DataColumn(StringTable.tP(), typeof(System.Guid), null, MappingType.Element);
                base.Columns.Add(this.column22);
                this.column23 = new DataColumn(StringTable.Cmf(), typeof(DateTime), null, MappingType.Element);
                base.Columns.Add(this.column23);
                this.column24 = new DataColumn(StringTable.cqp(), typeof(string), null, MappingType.Element);
                base.Columns.Add(this.column24);
                this.column25 = new DataColumn(StringTable.CVP(), typeof(bool), null, MappingType.Element);
                base.Columns.Add(this.column25);
                this.column26 = new DataColumn(StringTable.GetCachedString18365(), typeof(string), null, MappingType.Element);
                base.Columns.Add(this.column26);
                this.column27 = new DataColumn(StringTable.GetCachedString18369(), typeof(decimal), null, MappingType.Element);
                base.Columns.Add(this.column27);
                this.column28 = new DataColumn(StringTable.GetCachedString18370(), typeof(decimal), null, MappingType.Element);
                base.Columns.Add(this.column28);
                this.column29 = new DataColumn(StringTable.GetCachedString18371(), typeof(decimal), null, MappingType.Element);
                base.Columns.Add(this.column29);
                this.column30 = new DataColumn(StringTable.GetCachedString18372(), typeof(decimal), null, MappingType.Element);
                base.Columns.Add(this.column30);
                this.column31 = new DataColumn(StringTable.GetCachedString18373(), typeof(decimal), null, MappingType.Element);
                base.Columns.Add(this.column31);
                this.column32 = new DataColumn(StringTable.bgI(), typeof(bool), null, MappingType.Element);
                base.Columns.Add(this.column32);
                this.column33 = new DataColumn(StringTable.bgh(), typeof(System.Guid), null, MappingType.Element);
                base.Columns.Add(this.column33);
                this.column34 = new DataColumn(StringTable.GetCachedString18374(), typeof(string), null, MappingType.Element);
                base.Columns.Add(this.column34);
                this.column35 = new DataColumn(StringTable.GetCachedString18375(), typeof(string), null, MappingType.Element);
                base.Columns.Add(this.column35);
                this.column36 = new DataColumn(StringTable.cqR(), typeof(bool), null, MappingType.Element);
                base.Columns.Add(this.column36);
                this.column37 = new DataColumn(StringTable.cyZ(), typeof(System.Guid), null, MappingType.Element);
                base.Columns.Add(this.column37);
                this.column38 = new DataColumn(StringTable.cyz(), typeof(bool), null, MappingType.Element);
                base.Columns.Add(this.column38);
                this.column39 = new DataColumn(StringTable.bgi(), typeof(bool), null, MappingType.Element);
                base.Columns.Add(this.column39);
                this.column18.DefaultValue = System.Convert.ChangeType(false, this.column18.DataType);
                this.column25.DefaultValue = System.Convert.ChangeType(true, this.column25.DataType);
                this.column32.DefaultValue = System.Convert.ChangeType(false, this.column32.DataType);
                this.column36.DefaultValue = System.Convert.ChangeType(false, this.column36.DataType);
                this.column38.AllowDBNull = false;
                this.column38.DefaultValue = System.Convert.ChangeType(false, this.column38.DataType);
                this.column39.DefaultValue = System.Convert.ChangeType(true, this.column39.DataType);
            }
            
            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public RecordRow NewRecordRow() {
                return ((RecordRow)(this.NewRow()));
            }
            
            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            protected override DataRow NewRowFromBuilder(DataRowBuilder builder) {
                return new RecordRow(builder);
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            protected override Type GetRowType() {
                return typeof(RecordRow);
            }
            
            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            protected override void OnRowChanged(DataRowChangeEventArgs e) {
                base.OnRowChanged(e);
                if ((this.orderRowChanged != null)) {
                    TransferRowChangeEventHandler handler = this.orderRowChanged;
                    if (handler != null) handler(this, new TransferRowChangeEventArgs(((RecordRow)(e.Row)), e.Action));
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            protected override void OnRowChanging(DataRowChangeEventArgs e) {
                base.OnRowChanging(e);
                if ((this.orderRowChanging != null)) {
                    TransferRowChangeEventHandler handler = this.orderRowChanging;
                    if (handler != null) handler(this, new TransferRowChangeEventArgs(((RecordRow)(e.Row)), e.Action));
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            protected override void OnRowDeleted(DataRowChangeEventArgs e) {
                base.OnRowDeleted(e);
                if ((this.orderRowDeleted != null)) {
                    TransferRowChangeEventHandler handler = this.orderRowDeleted;
                    if (handler != null) handler(this, new TransferRowChangeEventArgs(((RecordRow)(e.Row)), e.Action));
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            protected override void OnRowDeleting(DataRowChangeEventArgs e) {
                base.OnRowDeleting(e);
                if ((this.orderRowDeleting != null)) {
                    TransferRowChangeEventHandler handler = this.orderRowDeleting;
                    if (handler != null) handler(this, new TransferRowChangeEventArgs(((RecordRow)(e.Row)), e.Action));
                }
            }
            
            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void RemoveRow(RecordRow row) {
                this.Rows.Remove(row);
            }
            
            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public static XmlSchemaComplexType GetTypedTableSchema(XmlSchemaSet schemaSet) {
                XmlSchemaComplexType type = new XmlSchemaComplexType();
                XmlSchemaSequence sequence = new XmlSchemaSequence();
                InternalDataSet dataSet = new InternalDataSet();
                XmlSchemaAny any1 = new XmlSchemaAny();
                any1.Namespace = StringTable.cwS();
                any1.MinOccurs = new decimal(0);
                any1.MaxOccurs = decimal.MaxValue;
                any1.ProcessContents = XmlSchemaContentProcessing.Lax;
                sequence.Items.Add(any1);
                XmlSchemaAny any2 = new XmlSchemaAny();
                any2.Namespace = StringTable.cws();
                any2.MinOccurs = new decimal(1);
                any2.ProcessContents = XmlSchemaContentProcessing.Lax;
                sequence.Items.Add(any2);
                XmlSchemaAttribute attribute1 = new XmlSchemaAttribute();
                attribute1.Name = StringTable.cwT();
                attribute1.FixedValue = dataSet.Namespace;
                type.Attributes.Add(attribute1);
                XmlSchemaAttribute attribute2 = new XmlSchemaAttribute();
                attribute2.Name = StringTable.cwt();
                attribute2.FixedValue = StringTable.GetCachedString18376();
                type.Attributes.Add(attribute2);
                type.Particle = sequence;
                XmlSchema dsSchema = dataSet.GetSchemaSerializable();
                if (schemaSet.Contains(dsSchema.TargetNamespace)) {
                    System.IO.MemoryStream s1 = new System.IO.MemoryStream();
                    System.IO.MemoryStream s2 = new System.IO.MemoryStream();
                    try {
                        dsSchema.Write(s1);
                        System.Collections.IEnumerator schemas = schemaSet.Schemas(dsSchema.TargetNamespace).GetEnumerator();
                        while (schemas.MoveNext()) {
                            XmlSchema schema = ((XmlSchema)(schemas.Current));
                            s2.SetLength(0);
                            schema.Write(s2);
                            if ((s1.Length == s2.Length)) {
                                s1.Position = 0;
                                s2.Position = 0;
                                for (; ((s1.Position != s1.Length) 
                                            && (s1.ReadByte() == s2.ReadByte())); ) {
                                    ;
                                }
                                if ((s1.Position == s1.Length)) {
                                    return type;
                                }
                            }
                        }
                    }
                    finally {
                        if ((s1 != null)) {
                            s1.Close();
                        }
                        if ((s2 != null)) {
                            s2.Close();
                        }
                    }
                }
                schemaSet.Add(dsSchema);
                return type;
            }
        }

        public partial class FlagRow2 : DataRow {
            
            private FlagTable flagTable;

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            internal FlagRow2(DataRowBuilder builder) : base(builder) {
                this.flagTable = ((FlagTable)(this.Table));
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.Guid Id {
                get {
                    try {
                        return ((System.Guid)(this[this.flagTable.IdColumn]));
                    }
                    catch (InvalidCastException e) {
                        throw new StrongTypingException(StringTable.GetCachedString18377(), e);
                    }
                }
                set {
                    this[this.flagTable.IdColumn] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string Name {
                get {
                    if (this.IsLabelNull()) {
                        return string.Empty;
                    }
                    else {
                        return Conversions.ToString(this[this.flagTable.NameColumn]);
                    }
                }
                set {
                    this[this.flagTable.NameColumn] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string Price {
                get {
                    if (this.IsDetailNull()) {
                        return string.Empty;
                    }
                    else {
                        return Conversions.ToString(this[this.flagTable.PriceColumn]);
                    }
                }
                set {
                    this[this.flagTable.PriceColumn] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string Stock {
                get {
                    if (this.IsStampNull()) {
                        return string.Empty;
                    }
                    else {
                        return Conversions.ToString(this[this.flagTable.StockColumn]);
                    }
                }
                set {
                    this[this.flagTable.StockColumn] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public int Category {
                get {
                    try {
                        return Conversions.ToInteger(this[this.flagTable.CategoryColumn]);
                    }
                    catch (InvalidCastException e) {
                        throw new StrongTypingException(StringTable.GetCachedString18378(), e);
                    }
                }
                set {
                    this[this.flagTable.CategoryColumn] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string Supplier {
                get {
                    if (this.IsCountNull()) {
                        return string.Empty;
                    }
                    else {
                        return Conversions.ToString(this[this.flagTable.SupplierColumn]);
                    }
                }
                set {
                    this[this.flagTable.SupplierColumn] = value;
                }
            }
        }
    }
}
