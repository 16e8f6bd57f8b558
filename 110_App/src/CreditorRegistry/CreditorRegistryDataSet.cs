/*
 * Lets code holding one row of the registry table test whether a single field holds a database
 * null, or clear it to one, without handling the column objects directly. Each IsColumnNNull
 * method asks the row whether a column holds DBNull. Each SetColumnNNull method writes DBNull into
 * a column. Both reach that column through the row's table field. A pair with the same number
 * addresses the same column, and that column carries a number one higher than the method's, so
 * SetColumn05Null and IsColumn05Null both use Column06. No call order is required, and calling a
 * setter and then the matching test returns true.
 */
using System;
using System.Xml.Schema;
using System.Xml.Serialization;
using System.Data;
using System.Diagnostics;

namespace CreditorRegistry {
    public partial class CreditorRegistryDataSet : DataSet {

        /// <summary>
        ///Represents strongly named DataRow class.
        ///</summary>
        public partial class CreditorRegistryRow : DataRow {
            
            /// <summary>
            /// DebuggerNonUserCode makes the debugger step over these one-line members by default,
            /// so stepping into a call lands back in the caller. The GeneratedCode attribute only
            /// records the producing tool and has no runtime effect.
            /// </summary>
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn01Null() {
                // Convert.DBNull is the same object as DBNull.Value, so this stores a database
                // null in table.Column02. Assigning through the row indexer checks that the column
                // belongs to this row's table and throws ArgumentException if it does not.
                this[this.table.Column02] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn02Null() {
                // DataRow.IsNull reads the row's default version. During a BeginEdit that is the
                // proposed value, and otherwise it is the current one. Example: Column03 holds
                // "x", then BeginEdit and SetColumn02Null run; this already returns true, and
                // CancelEdit would restore "x" and make it return false again.
                return this.IsNull(this.table.Column03);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn02Null() {
                // If the row is Unchanged, this assignment moves it to Modified and keeps the old
                // Column03 value as its Original version, so RejectChanges can bring it back. An
                // Added row stays Added.
                this[this.table.Column03] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn03Null() {
                // IsNull throws DeletedRowInaccessibleException on a row that has been deleted and
                // not yet accepted, because such a row has no current version to read. Code
                // scanning a table should skip rows whose RowState is Deleted before calling these
                // tests.
                return this.IsNull(this.table.Column04);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn03Null() {
                // The assignment fails with NoNullAllowedException when Column04 has AllowDBNull
                // set to false, which holds for any column in the table's primary key. Inside a
                // BeginEdit block the check waits until EndEdit.
                this[this.table.Column04] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn04Null() {
                // Both methods numbered 04 address Column05. This returns true right after
                // SetColumn04Null runs, and stays true until a non-null value is written into
                // Column05 or the change is rejected.
                return this.IsNull(this.table.Column05);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn04Null() {
                // The indexer raises the table's ColumnChanging and ColumnChanged events, and then
                // RowChanging and RowChanged when no edit is open. Handlers attached to those
                // events therefore run inside this call, and any exception they throw comes out of
                // it.
                this[this.table.Column05] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn05Null() {
                // Only DBNull counts, so Column06 holding 0 or false gives false here.
                return this.IsNull(this.table.Column06);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn05Null() {
                // DataViews over the table re-evaluate their row filter and sort after this write.
                // A row that a view filters on Column06 may leave that view or change position.
                this[this.table.Column06] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn06Null() {
                // Example for pair 06: Column07 holds 12, so this returns false. After
                // SetColumn06Null it returns true. RejectChanges before any AcceptChanges brings
                // 12 back and makes it false again.
                return this.IsNull(this.table.Column07);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn06Null() {
                // If Column07 is a parent key in a DataRelation whose foreign key constraint has
                // UpdateRule set to Cascade, the null is carried into the matching child rows.
                this[this.table.Column07] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn07Null() {
                // Reading raises no events and leaves RowState untouched, so this test can run
                // over every row while change handlers are attached.
                return this.IsNull(this.table.Column08);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn07Null() {
                // Like any indexer assignment, this throws ReadOnlyException when Column08 is
                // marked ReadOnly.
                this[this.table.Column08] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn08Null() {
                // No argument is taken because the column is fixed by the table field. The only
                // failures come from the row's own state, such as a deleted row.
                return this.IsNull(this.table.Column09);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn08Null() {
                // Writes Column09. A later IsColumn08Null returns true, while IsColumn09Null,
                // which reads Column10, is unaffected.
                this[this.table.Column09] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn09Null() {
                // Example: when a fill from a database puts DBNull into Column10 for a NULL field,
                // this returns true. No typed value is read or cast, so no cast exception can
                // arise here.
                return this.IsNull(this.table.Column10);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn09Null() {
                // DataSet objects do not support concurrent writes. Callers that clear fields on a
                // shared table from several threads must serialize these calls with all other
                // writes to that DataSet.
                this[this.table.Column10] = System.Convert.DBNull;
            }
            
            /// <summary>
            /// From here on the attribute uses its short name, GeneratedCode, which C# resolves to
            /// the same GeneratedCodeAttribute type, so nothing changes at runtime.
            /// </summary>
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn10Null() {
                return this.IsNull(this.table.Column11);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn10Null() {
                this[this.table.Column11] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn11Null() {
                // Only the default version is examined. To learn whether Column12 was null before
                // pending edits, a caller needs the IsNull overload that takes
                // DataRowVersion.Original.
                return this.IsNull(this.table.Column12);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn11Null() {
                this[this.table.Column12] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn12Null() {
                // Example for pair 12: after SetColumn12Null, Column13 is DBNull and this returns
                // true, while IsColumn11Null, which reads Column12, gives the same result as
                // before.
                return this.IsNull(this.table.Column13);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn12Null() {
                // Several set calls in sequence each count as a separate change with their own
                // events. Wrapping them in BeginEdit and EndEdit makes RowChanging and RowChanged
                // fire once, and runs the null checks at the end.
                this[this.table.Column13] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn13Null() {
                return this.IsNull(this.table.Column14);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn13Null() {
                // For a row that was Unchanged, this makes its current and Original values for
                // Column14 differ. As a result, GetChanges on the DataSet includes the row and
                // HasChanges returns true until AcceptChanges runs.
                this[this.table.Column14] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn14Null() {
                // The bool result works as a guard before casting the row's Column15 value: test
                // here first, and read the value only when this returns false.
                return this.IsNull(this.table.Column15);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn14Null() {
                // Only Column15 of this row is cleared. Other columns and other rows keep their
                // values unless a cascading relation rule carries the change on.
                this[this.table.Column15] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn15Null() {
                return this.IsNull(this.table.Column16);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn15Null() {
                this[this.table.Column16] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn16Null() {
                return this.IsNull(this.table.Column17);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn16Null() {
                // If this row is a child whose Column17 is a foreign key column, a null key leaves
                // it with no parent. GetParentRow on that relation then returns null, and the
                // foreign key constraint does not reject the null.
                this[this.table.Column17] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn17Null() {
                // A column's DefaultValue is DBNull unless it has been changed. In that case a
                // fresh row from NewRow returns true here until some value is written into
                // Column18.
                return this.IsNull(this.table.Column18);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn17Null() {
                this[this.table.Column18] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn18Null() {
                return this.IsNull(this.table.Column19);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn18Null() {
                // RejectChanges on the row, its table or the DataSet undoes this null and restores
                // the previous Column19 value, provided AcceptChanges has not run in between.
                this[this.table.Column19] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn19Null() {
                return this.IsNull(this.table.Column20);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn19Null() {
                // Calling this twice raises the column events twice. The second write leaves
                // Column20 just as null as the first did.
                this[this.table.Column20] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn20Null() {
                return this.IsNull(this.table.Column21);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn20Null() {
                this[this.table.Column21] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn21Null() {
                return this.IsNull(this.table.Column22);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn21Null() {
                this[this.table.Column22] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn22Null() {
                return this.IsNull(this.table.Column23);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn22Null() {
                // Changing Column23 while enumerating the table's Rows collection with foreach
                // does not disturb the enumeration, because no row is added or removed.
                this[this.table.Column23] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn23Null() {
                // Example: in a row where only Column24 is DBNull, this returns true, while
                // IsColumn24Null, which reads Column25, returns false.
                return this.IsNull(this.table.Column24);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn23Null() {
                // DBNull is accepted even when Column24's DataType is a value type such as int,
                // because any DataColumn can hold DBNull unless AllowDBNull is false.
                this[this.table.Column24] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn24Null() {
                return this.IsNull(this.table.Column25);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn24Null() {
                // A DataView over the table raises ListChanged for this write, so controls bound
                // through that view refresh the Column25 value they show.
                this[this.table.Column25] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn25Null() {
                return this.IsNull(this.table.Column26);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn25Null() {
                // The change lives only in memory. Nothing outside the DataSet sees the null in
                // Column26 until other code saves the DataSet.
                this[this.table.Column26] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn26Null() {
                return this.IsNull(this.table.Column27);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn26Null() {
                // A ColumnChanging handler can inspect e.ProposedValue, which is DBNull here, and
                // throw to refuse the change. Column27 then keeps its earlier value.
                this[this.table.Column27] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn27Null() {
                // Example for pair 27: Column28 holding 0 gives false, because 0 is a real value.
                // After SetColumn27Null, this gives true.
                return this.IsNull(this.table.Column28);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn27Null() {
                this[this.table.Column28] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn28Null() {
                return this.IsNull(this.table.Column29);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn28Null() {
                // The setters return nothing, so a refused null shows up only as an exception,
                // such as NoNullAllowedException or ReadOnlyException, never as a flag.
                this[this.table.Column29] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn29Null() {
                return this.IsNull(this.table.Column30);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn29Null() {
                // AcceptChanges after this call makes the null the Original value too, so a later
                // RejectChanges no longer brings back the earlier Column30 value.
                this[this.table.Column30] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn30Null() {
                return this.IsNull(this.table.Column31);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn30Null() {
                this[this.table.Column31] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn31Null() {
                // Example: for a row whose Column32 was null when loaded, this returns true and
                // RowState stays Unchanged, since only writes move RowState.
                return this.IsNull(this.table.Column32);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn31Null() {
                this[this.table.Column32] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn32Null() {
                return this.IsNull(this.table.Column33);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn32Null() {
                // The indexer does not compare the new value with the old one. Clearing a column
                // that is already DBNull still raises the column events and moves an Unchanged row
                // to Modified.
                this[this.table.Column33] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn33Null() {
                return this.IsNull(this.table.Column34);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn33Null() {
                this[this.table.Column34] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn34Null() {
                // This method reads Column35. A caller that needs the null state of Column34 gets
                // it from IsColumn33Null, which is the method reading that column.
                return this.IsNull(this.table.Column35);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn34Null() {
                this[this.table.Column35] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn35Null() {
                return this.IsNull(this.table.Column36);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn35Null() {
                this[this.table.Column36] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn36Null() {
                // For rows filled from a database, this returns true where the source field was
                // NULL, because a fill stores such a field as DBNull in Column37.
                return this.IsNull(this.table.Column37);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn36Null() {
                this[this.table.Column37] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn37Null() {
                return this.IsNull(this.table.Column38);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn37Null() {
                // While the DataSet's EnforceConstraints is false, this write skips constraint
                // checks. They all run when EnforceConstraints is set back to true, and they can
                // fail at that point instead of here.
                this[this.table.Column38] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn38Null() {
                return this.IsNull(this.table.Column39);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn38Null() {
                this[this.table.Column39] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn39Null() {
                // Reads Column40, the same column SetColumn39Null writes, so calling the setter
                // and then this method returns true for any row still in its table and not
                // deleted.
                return this.IsNull(this.table.Column40);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn39Null() {
                this[this.table.Column40] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn40Null() {
                return this.IsNull(this.table.Column41);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn40Null() {
                // Expression columns that refer to Column41 are recalculated after this write.
                this[this.table.Column41] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn41Null() {
                return this.IsNull(this.table.Column42);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn41Null() {
                this[this.table.Column42] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn42Null() {
                // Example for pair 42: a row with Column43 holding "A" gives false.
                // SetColumn42Null then makes this give true, and assigning "A" back through the
                // indexer makes it give false again.
                return this.IsNull(this.table.Column43);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn42Null() {
                this[this.table.Column43] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn43Null() {
                return this.IsNull(this.table.Column44);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn43Null() {
                this[this.table.Column44] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn44Null() {
                return this.IsNull(this.table.Column45);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn44Null() {
                this[this.table.Column45] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn45Null() {
                // Reads Column46. Its null state changes only through writes such as
                // SetColumn45Null or direct indexer assignments on this row.
                return this.IsNull(this.table.Column46);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn45Null() {
                this[this.table.Column46] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn46Null() {
                return this.IsNull(this.table.Column47);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn46Null() {
                this[this.table.Column47] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn47Null() {
                return this.IsNull(this.table.Column48);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn47Null() {
                this[this.table.Column48] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn48Null() {
                // Example: after a loop calls SetColumn48Null on every non-deleted row of the
                // table, this returns true for each of those rows, whatever Column49 held before.
                return this.IsNull(this.table.Column49);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn48Null() {
                this[this.table.Column49] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn49Null() {
                return this.IsNull(this.table.Column50);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn49Null() {
                this[this.table.Column50] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn50Null() {
                return this.IsNull(this.table.Column51);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn50Null() {
                this[this.table.Column51] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn51Null() {
                // Reads Column52, which SetColumn51Null writes. The nearby SetColumn52Null writes
                // Column53 and leaves this result unchanged.
                return this.IsNull(this.table.Column52);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn51Null() {
                this[this.table.Column52] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn52Null() {
                return this.IsNull(this.table.Column53);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn52Null() {
                this[this.table.Column53] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn53Null() {
                return this.IsNull(this.table.Column54);
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public void SetColumn53Null() {
                this[this.table.Column54] = System.Convert.DBNull;
            }
            
            [DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsColumn54Null() {
                // Reads Column55. Like the other tests, it takes no argument and inspects only the
                // row's default version, so its result depends only on the row's state and that
                // one column.
                return this.IsNull(this.table.Column55);
            }
        }
    }
}
