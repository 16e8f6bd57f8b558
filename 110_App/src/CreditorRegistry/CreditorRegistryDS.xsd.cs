/*
 * Defines the table nested inside CreditorRegistryDataSet: 102 typed columns whose names come from
 * App.Resources.StringTable, a primary key on column01, and a false default for every boolean
 * column. InitClass creates the columns and their rules, and InitColumns points the same fields
 * back at columns already in the collection, looking them up by the same names. Every row the
 * table creates goes through NewRowFromBuilder, so rows are CreditorRegistryRow and the row event
 * overrides can cast them before passing them to the four relation handler fields.
 * GetTypedTableSchema builds the XML schema type for the table and adds the data set's schema to a
 * schema set unless a byte-identical copy is already there.
 */
namespace CreditorRegistry {
    
    
    /// <summary>
    ///Represents a strongly typed in-memory cache of data.
    ///</summary>
    public partial class CreditorRegistryDataSet : global::System.Data.DataSet {
        /// <summary>
        ///Represents the strongly named DataTable class.
        ///</summary>
        public partial class CreditorTable : global::System.Data.TypedTableBase<CreditorRegistryRow> {
            /// <summary>
            /// Points each column field at the column of the same name that is already in
            /// base.Columns, so the fields are usable when the columns were not created by
            /// InitClass in this instance. Lookup is by name, not position, so column order does
            /// not matter here. Each name must match exactly, because the collection's string
            /// indexer returns null for an unknown name and that field would then hold null. A
            /// column added to InitClass needs a matching line here that uses the same string-table
            /// call.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            internal void InitColumns() {
                // Each field uses the same string-table entry as its creation line in InitClass;
                // for example, column01 uses LocalText696 in both places, and column102 uses DIa
                // in both.
                this.column01 = base.Columns[App.Resources.StringTable.LocalText696()];
                this.column02 = base.Columns[App.Resources.StringTable.LocalText700()];
                this.column03 = base.Columns[App.Resources.StringTable.ByU()];
                this.column04 = base.Columns[App.Resources.StringTable.aFY()];
                this.column05 = base.Columns[App.Resources.StringTable.azO()];
                this.column06 = base.Columns[App.Resources.StringTable.agD()];
                this.column07 = base.Columns[App.Resources.StringTable.DhN()];
                this.column08 = base.Columns[App.Resources.StringTable.Dft()];
                this.column09 = base.Columns[App.Resources.StringTable.DfU()];
                this.column10 = base.Columns[App.Resources.StringTable.LocalText699()];
                this.column11 = base.Columns[App.Resources.StringTable.azP()];
                this.column12 = base.Columns[App.Resources.StringTable.DhP()];
                this.column13 = base.Columns[App.Resources.StringTable.DhQ()];
                this.column14 = base.Columns[App.Resources.StringTable.Byv()];
                this.column15 = base.Columns[App.Resources.StringTable.Byu()];
                this.column16 = base.Columns[App.Resources.StringTable.azq()];
                this.column17 = base.Columns[App.Resources.StringTable.ByV()];
                this.column18 = base.Columns[App.Resources.StringTable.Dhq()];
                this.column19 = base.Columns[App.Resources.StringTable.Dhr()];
                this.column20 = base.Columns[App.Resources.StringTable.LocalText697()];
                this.column21 = base.Columns[App.Resources.StringTable.aFI()];
                this.column22 = base.Columns[App.Resources.StringTable.DYt()];
                this.column23 = base.Columns[App.Resources.StringTable.azN()];
                this.column24 = base.Columns[App.Resources.StringTable.azl()];
                this.column25 = base.Columns[App.Resources.StringTable.azn()];
                this.column26 = base.Columns[App.Resources.StringTable.DYx()];
                this.column27 = base.Columns[App.Resources.StringTable.DYY()];
                this.column28 = base.Columns[App.Resources.StringTable.DyI()];
                this.column29 = base.Columns[App.Resources.StringTable.bqX()];
                this.column30 = base.Columns[App.Resources.StringTable.bqY()];
                this.column31 = base.Columns[App.Resources.StringTable.bqy()];
                this.column32 = base.Columns[App.Resources.StringTable.aFf()];
                this.column33 = base.Columns[App.Resources.StringTable.aFg()];
                this.column34 = base.Columns[App.Resources.StringTable.aFH()];
                this.column35 = base.Columns[App.Resources.StringTable.aFh()];
                this.column36 = base.Columns[App.Resources.StringTable.aFD()];
                this.column37 = base.Columns[App.Resources.StringTable.aFE()];
                this.column38 = base.Columns[App.Resources.StringTable.aFe()];
                this.column39 = base.Columns[App.Resources.StringTable.aFF()];
                this.column40 = base.Columns[App.Resources.StringTable.DYu()];
                this.column41 = base.Columns[App.Resources.StringTable.DYV()];
                this.column42 = base.Columns[App.Resources.StringTable.DYv()];
                this.column43 = base.Columns[App.Resources.StringTable.DYW()];
                this.column44 = base.Columns[App.Resources.StringTable.DYw()];
                this.column45 = base.Columns[App.Resources.StringTable.DYX()];
                this.column46 = base.Columns[App.Resources.StringTable.DyE()];
                this.column47 = base.Columns[App.Resources.StringTable.Dyi()];
                this.column48 = base.Columns[App.Resources.StringTable.DyJ()];
                this.column49 = base.Columns[App.Resources.StringTable.Dyj()];
                this.column50 = base.Columns[App.Resources.StringTable.DyK()];
                this.column51 = base.Columns[App.Resources.StringTable.Dyk()];
                this.column52 = base.Columns[App.Resources.StringTable.DyB()];
                this.column53 = base.Columns[App.Resources.StringTable.Dyb()];
                this.column54 = base.Columns[App.Resources.StringTable.tP()];
                this.column55 = base.Columns[App.Resources.StringTable.CachedString747()];
                this.column56 = base.Columns[App.Resources.StringTable.aHX()];
                this.column57 = base.Columns[App.Resources.StringTable.azQ()];
                this.column58 = base.Columns[App.Resources.StringTable.azp()];
                this.column59 = base.Columns[App.Resources.StringTable.aca()];
                this.column60 = base.Columns[App.Resources.StringTable.Dhs()];
                this.column61 = base.Columns[App.Resources.StringTable.CachedString773()];
                this.column62 = base.Columns[App.Resources.StringTable.DhT()];
                this.column63 = base.Columns[App.Resources.StringTable.CachedString16287()];
                this.column64 = base.Columns[App.Resources.StringTable.DyL()];
                this.column65 = base.Columns[App.Resources.StringTable.bIQ()];
                this.column66 = base.Columns[App.Resources.StringTable.DhU()];
                this.column67 = base.Columns[App.Resources.StringTable.Dhu()];
                this.column68 = base.Columns[App.Resources.StringTable.aGJ()];
                this.column69 = base.Columns[App.Resources.StringTable.Dyl()];
                this.column70 = base.Columns[App.Resources.StringTable.DyM()];
                this.column71 = base.Columns[App.Resources.StringTable.LocalText701()];
                this.column72 = base.Columns[App.Resources.StringTable.CachedString16283()];
                this.column73 = base.Columns[App.Resources.StringTable.Vt()];
                this.column74 = base.Columns[App.Resources.StringTable.Dym()];
                this.column75 = base.Columns[App.Resources.StringTable.DyN()];
                this.column76 = base.Columns[App.Resources.StringTable.Dye()];
                this.column77 = base.Columns[App.Resources.StringTable.DhV()];
                this.column78 = base.Columns[App.Resources.StringTable.DhW()];
                this.column79 = base.Columns[App.Resources.StringTable.DyA()];
                this.column80 = base.Columns[App.Resources.StringTable.DhX()];
                this.column81 = base.Columns[App.Resources.StringTable.GetCachedString18375()];
                this.column82 = base.Columns[App.Resources.StringTable.Dhx()];
                this.column83 = base.Columns[App.Resources.StringTable.Dhy()];
                this.column84 = base.Columns[App.Resources.StringTable.cmu()];
                this.column85 = base.Columns[App.Resources.StringTable.cmV()];
                this.column86 = base.Columns[App.Resources.StringTable.Dhz()];
                this.column87 = base.Columns[App.Resources.StringTable.DyF()];
                this.column88 = base.Columns[App.Resources.StringTable.Dyf()];
                this.column89 = base.Columns[App.Resources.StringTable.Dyn()];
                this.column90 = base.Columns[App.Resources.StringTable.DyG()];
                this.column91 = base.Columns[App.Resources.StringTable.Dyg()];
                this.column92 = base.Columns[App.Resources.StringTable.BnQ()];
                this.column93 = base.Columns[App.Resources.StringTable.DyC()];
                this.column94 = base.Columns[App.Resources.StringTable.DyO()];
                this.column95 = base.Columns[App.Resources.StringTable.Dyo()];
                this.column96 = base.Columns[App.Resources.StringTable.DyP()];
                this.column97 = base.Columns[App.Resources.StringTable.Dyp()];
                this.column98 = base.Columns[App.Resources.StringTable.DyQ()];
                this.column99 = base.Columns[App.Resources.StringTable.Dyq()];
                this.column100 = base.Columns[App.Resources.StringTable.DyR()];
                this.column101 = base.Columns[App.Resources.StringTable.ByW()];
                this.column102 = base.Columns[App.Resources.StringTable.DIa()];
            }
            
            /// <summary>
            /// Creates all 102 columns, then sets the key and the defaults. The order of the
            /// Columns.Add calls sets the ordinals, so column01 is at index 0 and column102 at
            /// index 101. Each column is built with a null expression, so it stores its own value
            /// rather than computing one. MappingType.Element writes each value as a child element
            /// in the data set's XML rather than as an attribute.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            private void InitClass() {
                // This Guid column becomes the primary key below. Its name has to match the one
                // InitColumns looks up for column01.
                this.column01 = new global::System.Data.DataColumn(App.Resources.StringTable.LocalText696(), typeof(global::System.Guid), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column01);
                this.column02 = new global::System.Data.DataColumn(App.Resources.StringTable.LocalText700(), typeof(global::System.DateTime), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column02);
                this.column03 = new global::System.Data.DataColumn(App.Resources.StringTable.ByU(), typeof(bool), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column03);
                this.column04 = new global::System.Data.DataColumn(App.Resources.StringTable.aFY(), typeof(global::System.DateTime), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column04);
                this.column05 = new global::System.Data.DataColumn(App.Resources.StringTable.azO(), typeof(long), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column05);
                this.column06 = new global::System.Data.DataColumn(App.Resources.StringTable.agD(), typeof(global::System.Guid), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column06);
                this.column07 = new global::System.Data.DataColumn(App.Resources.StringTable.DhN(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column07);
                this.column08 = new global::System.Data.DataColumn(App.Resources.StringTable.Dft(), typeof(decimal), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column08);
                this.column09 = new global::System.Data.DataColumn(App.Resources.StringTable.DfU(), typeof(decimal), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column09);
                this.column10 = new global::System.Data.DataColumn(App.Resources.StringTable.LocalText699(), typeof(decimal), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column10);
                this.column11 = new global::System.Data.DataColumn(App.Resources.StringTable.azP(), typeof(long), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column11);
                this.column12 = new global::System.Data.DataColumn(App.Resources.StringTable.DhP(), typeof(decimal), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column12);
                this.column13 = new global::System.Data.DataColumn(App.Resources.StringTable.DhQ(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column13);
                this.column14 = new global::System.Data.DataColumn(App.Resources.StringTable.Byv(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column14);
                this.column15 = new global::System.Data.DataColumn(App.Resources.StringTable.Byu(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column15);
                this.column16 = new global::System.Data.DataColumn(App.Resources.StringTable.azq(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column16);
                this.column17 = new global::System.Data.DataColumn(App.Resources.StringTable.ByV(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column17);
                this.column18 = new global::System.Data.DataColumn(App.Resources.StringTable.Dhq(), typeof(global::System.DateTime), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column18);
                this.column19 = new global::System.Data.DataColumn(App.Resources.StringTable.Dhr(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column19);
                this.column20 = new global::System.Data.DataColumn(App.Resources.StringTable.LocalText697(), typeof(global::System.Guid), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column20);
                this.column21 = new global::System.Data.DataColumn(App.Resources.StringTable.aFI(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column21);
                this.column22 = new global::System.Data.DataColumn(App.Resources.StringTable.DYt(), typeof(global::System.Guid), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column22);
                // A byte column holds only 0 to 255. Assigning 300 or -1 fails conversion when the
                // value is stored. The same limit applies to column25 and column84.
                this.column23 = new global::System.Data.DataColumn(App.Resources.StringTable.azN(), typeof(byte), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column23);
                this.column24 = new global::System.Data.DataColumn(App.Resources.StringTable.azl(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column24);
                this.column25 = new global::System.Data.DataColumn(App.Resources.StringTable.azn(), typeof(byte), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column25);
                this.column26 = new global::System.Data.DataColumn(App.Resources.StringTable.DYx(), typeof(global::System.Guid), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column26);
                this.column27 = new global::System.Data.DataColumn(App.Resources.StringTable.DYY(), typeof(global::System.Guid), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column27);
                this.column28 = new global::System.Data.DataColumn(App.Resources.StringTable.DyI(), typeof(long), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column28);
                this.column29 = new global::System.Data.DataColumn(App.Resources.StringTable.bqX(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column29);
                this.column30 = new global::System.Data.DataColumn(App.Resources.StringTable.bqY(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column30);
                this.column31 = new global::System.Data.DataColumn(App.Resources.StringTable.bqy(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column31);
                this.column32 = new global::System.Data.DataColumn(App.Resources.StringTable.aFf(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column32);
                this.column33 = new global::System.Data.DataColumn(App.Resources.StringTable.aFg(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column33);
                this.column34 = new global::System.Data.DataColumn(App.Resources.StringTable.aFH(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column34);
                this.column35 = new global::System.Data.DataColumn(App.Resources.StringTable.aFh(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column35);
                this.column36 = new global::System.Data.DataColumn(App.Resources.StringTable.aFD(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column36);
                this.column37 = new global::System.Data.DataColumn(App.Resources.StringTable.aFE(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column37);
                this.column38 = new global::System.Data.DataColumn(App.Resources.StringTable.aFe(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column38);
                this.column39 = new global::System.Data.DataColumn(App.Resources.StringTable.aFF(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column39);
                this.column40 = new global::System.Data.DataColumn(App.Resources.StringTable.DYu(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column40);
                this.column41 = new global::System.Data.DataColumn(App.Resources.StringTable.DYV(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column41);
                this.column42 = new global::System.Data.DataColumn(App.Resources.StringTable.DYv(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column42);
                this.column43 = new global::System.Data.DataColumn(App.Resources.StringTable.DYW(), typeof(global::System.Guid), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column43);
                this.column44 = new global::System.Data.DataColumn(App.Resources.StringTable.DYw(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column44);
                this.column45 = new global::System.Data.DataColumn(App.Resources.StringTable.DYX(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column45);
                this.column46 = new global::System.Data.DataColumn(App.Resources.StringTable.DyE(), typeof(decimal), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column46);
                this.column47 = new global::System.Data.DataColumn(App.Resources.StringTable.Dyi(), typeof(decimal), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column47);
                this.column48 = new global::System.Data.DataColumn(App.Resources.StringTable.DyJ(), typeof(bool), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column48);
                this.column49 = new global::System.Data.DataColumn(App.Resources.StringTable.Dyj(), typeof(bool), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column49);
                this.column50 = new global::System.Data.DataColumn(App.Resources.StringTable.DyK(), typeof(global::System.DateTime), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column50);
                this.column51 = new global::System.Data.DataColumn(App.Resources.StringTable.Dyk(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column51);
                this.column52 = new global::System.Data.DataColumn(App.Resources.StringTable.DyB(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column52);
                this.column53 = new global::System.Data.DataColumn(App.Resources.StringTable.Dyb(), typeof(bool), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column53);
                this.column54 = new global::System.Data.DataColumn(App.Resources.StringTable.tP(), typeof(global::System.Guid), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column54);
                this.column55 = new global::System.Data.DataColumn(App.Resources.StringTable.CachedString747(), typeof(global::System.Guid), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column55);
                this.column56 = new global::System.Data.DataColumn(App.Resources.StringTable.aHX(), typeof(global::System.Guid), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column56);
                this.column57 = new global::System.Data.DataColumn(App.Resources.StringTable.azQ(), typeof(global::System.Guid), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column57);
                this.column58 = new global::System.Data.DataColumn(App.Resources.StringTable.azp(), typeof(global::System.Guid), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column58);
                this.column59 = new global::System.Data.DataColumn(App.Resources.StringTable.aca(), typeof(global::System.Guid), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column59);
                this.column60 = new global::System.Data.DataColumn(App.Resources.StringTable.Dhs(), typeof(bool), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column60);
                // An unsigned 16-bit column accepts 0 to 65535, so a negative value or 70000 fails
                // conversion when assigned.
                this.column61 = new global::System.Data.DataColumn(App.Resources.StringTable.CachedString773(), typeof(ushort), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column61);
                this.column62 = new global::System.Data.DataColumn(App.Resources.StringTable.DhT(), typeof(global::System.DateTime), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column62);
                this.column63 = new global::System.Data.DataColumn(App.Resources.StringTable.CachedString16287(), typeof(global::System.Guid), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column63);
                this.column64 = new global::System.Data.DataColumn(App.Resources.StringTable.DyL(), typeof(bool), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column64);
                this.column65 = new global::System.Data.DataColumn(App.Resources.StringTable.bIQ(), typeof(global::System.Guid), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column65);
                this.column66 = new global::System.Data.DataColumn(App.Resources.StringTable.DhU(), typeof(bool), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column66);
                this.column67 = new global::System.Data.DataColumn(App.Resources.StringTable.Dhu(), typeof(global::System.Guid), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column67);
                this.column68 = new global::System.Data.DataColumn(App.Resources.StringTable.aGJ(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column68);
                this.column69 = new global::System.Data.DataColumn(App.Resources.StringTable.Dyl(), typeof(bool), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column69);
                this.column70 = new global::System.Data.DataColumn(App.Resources.StringTable.DyM(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column70);
                this.column71 = new global::System.Data.DataColumn(App.Resources.StringTable.LocalText701(), typeof(global::System.DateTime), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column71);
                this.column72 = new global::System.Data.DataColumn(App.Resources.StringTable.CachedString16283(), typeof(global::System.Guid), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column72);
                this.column73 = new global::System.Data.DataColumn(App.Resources.StringTable.Vt(), typeof(global::System.Guid), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column73);
                this.column74 = new global::System.Data.DataColumn(App.Resources.StringTable.Dym(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column74);
                this.column75 = new global::System.Data.DataColumn(App.Resources.StringTable.DyN(), typeof(global::System.DateTime), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column75);
                // This is the only double column; the other fractional columns are decimal. C#
                // does not convert implicitly between double and decimal, so code that mixes this
                // value with those columns needs an explicit cast.
                this.column76 = new global::System.Data.DataColumn(App.Resources.StringTable.Dye(), typeof(double), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column76);
                this.column77 = new global::System.Data.DataColumn(App.Resources.StringTable.DhV(), typeof(global::System.Guid), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column77);
                this.column78 = new global::System.Data.DataColumn(App.Resources.StringTable.DhW(), typeof(bool), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column78);
                this.column79 = new global::System.Data.DataColumn(App.Resources.StringTable.DyA(), typeof(decimal), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column79);
                this.column80 = new global::System.Data.DataColumn(App.Resources.StringTable.DhX(), typeof(global::System.DateTime), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column80);
                this.column81 = new global::System.Data.DataColumn(App.Resources.StringTable.GetCachedString18375(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column81);
                this.column82 = new global::System.Data.DataColumn(App.Resources.StringTable.Dhx(), typeof(bool), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column82);
                this.column83 = new global::System.Data.DataColumn(App.Resources.StringTable.Dhy(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column83);
                this.column84 = new global::System.Data.DataColumn(App.Resources.StringTable.cmu(), typeof(byte), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column84);
                this.column85 = new global::System.Data.DataColumn(App.Resources.StringTable.cmV(), typeof(global::System.DateTime), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column85);
                this.column86 = new global::System.Data.DataColumn(App.Resources.StringTable.Dhz(), typeof(bool), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column86);
                this.column87 = new global::System.Data.DataColumn(App.Resources.StringTable.DyF(), typeof(decimal), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column87);
                this.column88 = new global::System.Data.DataColumn(App.Resources.StringTable.Dyf(), typeof(decimal), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column88);
                this.column89 = new global::System.Data.DataColumn(App.Resources.StringTable.Dyn(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column89);
                this.column90 = new global::System.Data.DataColumn(App.Resources.StringTable.DyG(), typeof(decimal), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column90);
                this.column91 = new global::System.Data.DataColumn(App.Resources.StringTable.Dyg(), typeof(decimal), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column91);
                this.column92 = new global::System.Data.DataColumn(App.Resources.StringTable.BnQ(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column92);
                this.column93 = new global::System.Data.DataColumn(App.Resources.StringTable.DyC(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column93);
                this.column94 = new global::System.Data.DataColumn(App.Resources.StringTable.DyO(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column94);
                this.column95 = new global::System.Data.DataColumn(App.Resources.StringTable.Dyo(), typeof(bool), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column95);
                this.column96 = new global::System.Data.DataColumn(App.Resources.StringTable.DyP(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column96);
                this.column97 = new global::System.Data.DataColumn(App.Resources.StringTable.Dyp(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column97);
                this.column98 = new global::System.Data.DataColumn(App.Resources.StringTable.DyQ(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column98);
                this.column99 = new global::System.Data.DataColumn(App.Resources.StringTable.Dyq(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column99);
                this.column100 = new global::System.Data.DataColumn(App.Resources.StringTable.DyR(), typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column100);
                this.column101 = new global::System.Data.DataColumn(App.Resources.StringTable.ByW(), typeof(decimal), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column101);
                this.column102 = new global::System.Data.DataColumn(App.Resources.StringTable.DIa(), typeof(bool), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.column102);
                // Passing true as the last argument makes this unique constraint the primary key,
                // so PrimaryKey becomes column01 and Rows.Find can look up rows by its Guid.
                // Adding a second row whose Guid is already present throws a ConstraintException.
                // The constraint's name also comes from the string table.
                this.Constraints.Add(new global::System.Data.UniqueConstraint(App.Resources.StringTable.Dyr(), new global::System.Data.DataColumn[] {
                                this.column01}, true));
                // A seed and step of -1 would give generated values -1, -2, -3 and so on, but they
                // apply only while AutoIncrement is true, and this method does not set that flag.
                this.column01.AutoIncrementSeed = -1;
                this.column01.AutoIncrementStep = -1;
                // The key column rejects DBNull and has no default, so a row from NewTypedRow must
                // get its Guid before Rows.Add; otherwise adding it fails the null check.
                this.column01.AllowDBNull = false;
                // This flag agrees with the primary-key constraint added above on the same single
                // column.
                this.column01.Unique = true;
                // Each of the 13 boolean columns (column03, 48, 49, 53, 60, 64, 66, 69, 78, 82,
                // 86, 95 and 102) defaults to false. A new row therefore reads false there until
                // changed. Columns without a default start as DBNull.
                this.column03.DefaultValue = ((object)(false));
                this.column48.DefaultValue = ((object)(false));
                this.column49.DefaultValue = ((object)(false));
                this.column53.DefaultValue = ((object)(false));
                this.column60.DefaultValue = ((object)(false));
                this.column64.DefaultValue = ((object)(false));
                this.column66.DefaultValue = ((object)(false));
                this.column69.DefaultValue = ((object)(false));
                this.column78.DefaultValue = ((object)(false));
                this.column82.DefaultValue = ((object)(false));
                this.column86.DefaultValue = ((object)(false));
                this.column95.DefaultValue = ((object)(false));
                // Apart from the key, this is the only column that rejects DBNull. Its false
                // default lets a fresh row pass the null check without the caller setting it, but
                // assigning DBNull to it later throws.
                this.column102.AllowDBNull = false;
                this.column102.DefaultValue = ((object)(false));
            }
            
            /// <summary>
            /// NewRow ends in NewRowFromBuilder below, which always builds a CreditorRegistryRow,
            /// so this cast cannot fail. The returned row is detached: it carries the column
            /// defaults but is not in Rows, and is not checked against the key or null rules until
            /// it is added.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public CreditorRegistryRow NewTypedRow() {
                return ((CreditorRegistryRow)(this.NewRow()));
            }
            
            /// <summary>
            /// Every row the base table creates through NewRow is built here. That makes the casts
            /// in NewTypedRow and in the four event overrides hold for those rows.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            protected override global::System.Data.DataRow NewRowFromBuilder(global::System.Data.DataRowBuilder builder) {
                return new CreditorRegistryRow(builder);
            }
            
            /// <summary>
            /// Gives the base table the row type, which it uses when it creates arrays of rows, so
            /// those arrays hold CreditorRegistryRow elements.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            protected override global::System.Type GetRowType() {
                return typeof(CreditorRegistryRow);
            }
            
            /// <summary>
            /// Runs the base logic first, so the standard RowChanged subscribers are notified
            /// before relation2. The null check skips the extra call when no handler is attached.
            /// The handler gets this table as sender, plus the row cast to CreditorRegistryRow and
            /// the unchanged action value, such as Add, Change or Commit.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            protected override void OnRowChanged(global::System.Data.DataRowChangeEventArgs e) {
                base.OnRowChanged(e);
                if ((this.relation2 != null)) {
                    this.relation2(this, new SecondaryRowChangeEventArgs(((CreditorRegistryRow)(e.Row)), e.Action));
                }
            }
            
            /// <summary>
            /// Runs before the change is applied. It pairs with relation1, while the other
            /// overrides pair changed with relation2, deleting with relation3 and deleted with
            /// relation4. The base call still comes first, so standard RowChanging subscribers see
            /// the row before relation1 does.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            protected override void OnRowChanging(global::System.Data.DataRowChangeEventArgs e) {
                base.OnRowChanging(e);
                if ((this.relation1 != null)) {
                    this.relation1(this, new SecondaryRowChangeEventArgs(((CreditorRegistryRow)(e.Row)), e.Action));
                }
            }
            
            /// <summary>
            /// After a delete, the base raises RowDeleted and then relation4 gets the same row and
            /// action. A row that was only marked deleted stays in Rows with state Deleted, so a
            /// handler reading its current values can fail.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            protected override void OnRowDeleted(global::System.Data.DataRowChangeEventArgs e) {
                base.OnRowDeleted(e);
                if ((this.relation4 != null)) {
                    this.relation4(this, new SecondaryRowChangeEventArgs(((CreditorRegistryRow)(e.Row)), e.Action));
                }
            }
            
            /// <summary>
            /// Runs before the delete takes effect: base RowDeleting subscribers first, then
            /// relation3, which still sees the row's current values.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            protected override void OnRowDeleting(global::System.Data.DataRowChangeEventArgs e) {
                base.OnRowDeleting(e);
                if ((this.relation3 != null)) {
                    this.relation3(this, new SecondaryRowChangeEventArgs(((CreditorRegistryRow)(e.Row)), e.Action));
                }
            }
            
            /// <summary>
            /// Rows.Remove takes the row out of the collection at once. Delete, by contrast, only
            /// marks a row Deleted and keeps it in Rows. A removed row is gone from the table, so
            /// no Deleted row remains to be processed later. Passing a row that is not in this
            /// table makes the call throw.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void RemoveRow(CreditorRegistryRow row) {
                this.Rows.Remove(row);
            }
            
            /// <summary>
            /// Builds the XML schema complex type that describes this table and makes sure the data
            /// set's own schema is in xs. The content is a sequence of two wildcard elements plus
            /// two attributes with fixed values. The same type object is returned whether or not
            /// the schema set was changed.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public static global::System.Xml.Schema.XmlSchemaComplexType GetTypedTableSchema(global::System.Xml.Schema.XmlSchemaSet xs) {
                // The type starts empty; the sequence built below becomes its content model at the
                // end.
                global::System.Xml.Schema.XmlSchemaComplexType type = new global::System.Xml.Schema.XmlSchemaComplexType();
                global::System.Xml.Schema.XmlSchemaSequence sequence = new global::System.Xml.Schema.XmlSchemaSequence();
                // A new data set instance is created here only to read its Namespace and its
                // serializable schema; no rows are added to it.
                CreditorRegistryDataSet ds = new CreditorRegistryDataSet();
                // The first wildcard is optional and repeatable, because MinOccurs 0 and MaxOccurs
                // decimal.MaxValue mean zero to unbounded occurrences. Lax processing validates
                // matched elements only when a schema for them is known and otherwise accepts
                // them.
                global::System.Xml.Schema.XmlSchemaAny any1 = new global::System.Xml.Schema.XmlSchemaAny();
                any1.Namespace = App.Resources.StringTable.cwS();
                any1.MinOccurs = new decimal(0);
                any1.MaxOccurs = decimal.MaxValue;
                any1.ProcessContents = global::System.Xml.Schema.XmlSchemaContentProcessing.Lax;
                sequence.Items.Add(any1);
                // The second wildcard must occur exactly once: MinOccurs is 1 and MaxOccurs keeps
                // its default of 1. It also uses lax processing.
                global::System.Xml.Schema.XmlSchemaAny any2 = new global::System.Xml.Schema.XmlSchemaAny();
                any2.Namespace = App.Resources.StringTable.cws();
                any2.MinOccurs = new decimal(1);
                any2.ProcessContents = global::System.Xml.Schema.XmlSchemaContentProcessing.Lax;
                sequence.Items.Add(any2);
                // A fixed value means an instance may only carry this attribute with exactly the
                // data set's namespace; any other value fails validation.
                global::System.Xml.Schema.XmlSchemaAttribute attribute1 = new global::System.Xml.Schema.XmlSchemaAttribute();
                attribute1.Name = App.Resources.StringTable.cwT();
                attribute1.FixedValue = ds.Namespace;
                type.Attributes.Add(attribute1);
                // The second attribute is fixed to a value taken from the string table, with the
                // same rule: no other value is valid.
                global::System.Xml.Schema.XmlSchemaAttribute attribute2 = new global::System.Xml.Schema.XmlSchemaAttribute();
                attribute2.Name = App.Resources.StringTable.cwt();
                attribute2.FixedValue = App.Resources.StringTable.DyS();
                type.Attributes.Add(attribute2);
                // Attaches the two-wildcard sequence as the content; the attributes were added to
                // the type directly.
                type.Particle = sequence;
                global::System.Xml.Schema.XmlSchema dsSchema = ds.GetSchemaSerializable();
                // A duplicate can exist only if xs already has a schema for the same target
                // namespace; otherwise the comparison is skipped and the schema is added directly.
                if (xs.Contains(dsSchema.TargetNamespace)) {
                    // Two in-memory buffers: s1 holds the data set's schema, and s2 is reused for
                    // each existing candidate.
                    global::System.IO.MemoryStream s1 = new global::System.IO.MemoryStream();
                    global::System.IO.MemoryStream s2 = new global::System.IO.MemoryStream();
                    try {
                        global::System.Xml.Schema.XmlSchema schema = null;
                        // The data set's schema is written once and then compared with each
                        // candidate, so it is not rewritten inside the loop.
                        dsSchema.Write(s1);
                        // Walks only the schemas in xs registered under the same target namespace.
                        for (global::System.Collections.IEnumerator schemas = xs.Schemas(dsSchema.TargetNamespace).GetEnumerator(); schemas.MoveNext(); ) {
                            schema = ((global::System.Xml.Schema.XmlSchema)(schemas.Current));
                            // Truncating s2 before each write means every candidate starts from
                            // byte zero, with no leftover bytes from a longer earlier candidate.
                            s2.SetLength(0);
                            schema.Write(s2);
                            // Different lengths mean the bytes cannot all match, so the byte scan
                            // is skipped. For example, a 2,048-byte s1 against a 2,050-byte
                            // candidate goes straight to the next candidate.
                            if ((s1.Length == s2.Length)) {
                                // Both streams are rewound, because the writes left them
                                // positioned at their ends.
                                s1.Position = 0;
                                s2.Position = 0;
                                // Each pass reads one byte from each stream. The loop stops when
                                // s1 reaches its end or when the two bytes just read differ, and
                                // the empty body does all its work in the condition.
                                for (; ((s1.Position != s1.Length) 
                                            && (s1.ReadByte() == s2.ReadByte())); ) {
                                    ;
                                }
                                // When the scan has reached the end of s1, the schema counts as
                                // already present, so the method returns without adding it and xs
                                // keeps one copy.
                                if ((s1.Position == s1.Length)) {
                                    return type;
                                }
                            }
                        }
                    }
                    finally {
                        // The finally block closes both streams whether the loop returns early,
                        // finishes without a match, or throws.
                        if ((s1 != null)) {
                            s1.Close();
                        }
                        if ((s2 != null)) {
                            s2.Close();
                        }
                    }
                }
                // Reached when xs had no schema for the namespace or none of them matched byte for
                // byte; the data set's schema is then added before the type is returned.
                xs.Add(dsSchema);
                return type;
            }
        }
    }
}

#pragma warning restore 1591
