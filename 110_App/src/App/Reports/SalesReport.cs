/*
 * Builds a sales spreadsheet for the selected procedures and writes it into an Excel worksheet
 * through the IWorksheetExporter interface. The constructor picks the column set from
 * settings.ShowInn. LoadRows, reached through ExportWorksheets, gathers transactions in the
 * period, looks up the related entry, contact, account and creditor for each, wraps them in
 * SalesRow objects and stores the sorted sequence. WriteToSheet, reached through
 * ExportWithCallback, then lays those rows out from row 2 down and formats the table. It needs
 * LoadRows or SetRows to have run first.
 */
namespace App.Reports {
    using System;
    using Excel;
    using System.Collections.Generic;
    using System.Linq;
    using System.Data;
    using AppointmentSync;
    using Accounting;
    using ContactRow = CreditorRegistry.BankContactCollection.ContactRow;
    using TransactionRow = DataSync.AccountDataSet.TransactionRow;
    using AccountRow = DataSync.AccountDataSet.AccountRow;
    using AccountEntry = CreditorRegistry.AccountSet.AccountEntry;
    using App.Data5;
    using DataSync;
    using System.IO;
using System.Drawing;
using CreditorRegistryRow = CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow;
using DataAccess;
using App.Resources;

    public class SalesReport : IWorksheetExporter {

		/// <summary>
		/// Formatted once, when the instance is created, from the current short date and the tick
		/// count, so separate instances made on the same day still get different stamps.
		/// </summary>
		private string fileName = string.Format(StringTable.EHN(), DateTime.Now.ToShortDateString(), DateTime.Now.Ticks);
        private Guid ownerId;
		private ExportSettings settings;
		private int currentRow;
		/// <summary>
		/// These arrays are static, so each constructor call overwrites them for every instance.
		/// Headers and widths must keep the same length and order as the cells WriteToSheet writes.
		/// </summary>
		private static string[] columnHeaders;
		private static double[] columnWidths;
		public string[] GetColumnHeaders() {
            return columnHeaders;
        }
		public double[] GetColumnWidths() {
            return columnWidths;
        }
		public string GetFileStamp() {
            return this.fileName;
        }
		/// <summary>
		/// Computed on the first call and cached, so later calls return the same path.
		/// </summary>
		private string outputPath;
		public string GetOutputPath() {
            if (!string.IsNullOrEmpty(outputPath)) {
                return outputPath;
            }
            // Combines the owner's document folder, looked up by ownerId, with a fixed name from
            // the string table.
            return outputPath = Path.Combine(DocumentPaths.GetFullFilePathById(this.ownerId, null), StringTable.LocalText442());
        }
		private IEnumerable<IRowData> rows;
		public IEnumerable<IRowData> GetRows() {
            return this.rows;
        }
		public void SetRows(IEnumerable<IRowData> value) {
            this.rows = value;
        }
		
		/// <summary>
		/// Columns are chosen here, so settings.ShowInn must be set before construction.
		/// WriteToSheet reads the flag again each time, so changing it later alters the cells but
		/// not the headers.
		/// </summary>
		public SalesReport(Guid ownerId, ExportSettings settings) {
            this.ownerId = ownerId;
            this.settings = settings;
            this.InitializeColumns();
        }
		
		/// <summary>
		/// With ShowInn on there are fourteen columns, and the third is the customer column that
		/// WriteToSheet writes only under the same flag. With it off there are thirteen. In both
		/// layouts, width 0 sits at the first header and at the StringTable.Czz header.
		/// </summary>
		private void InitializeColumns() {
            if (this.settings.ShowInn) {
                columnHeaders = new string[] {
                    StringTable.cp(),
                    StringTable.BNC(),
                    StringTable.EHn(),
                    StringTable.EHO(),
                    StringTable.Czz(),
                    StringTable.EHo(),
                    StringTable.EHP(),
                    StringTable.EHp(),
                    StringTable.EHQ(),
                    StringTable.EHq(),
                    StringTable.dcR(),
                    StringTable.avc(),
                    StringTable.dKw(),
                    StringTable.EHR()};
                columnWidths = new double[] {
                    0D,
                    25,
                    15,
                    12.86,
                    0D,
                    11,
                    11,
                    11.33,
                    25,
                    14,
                    25,
                    30,
                    35,
                    35};
            } else {
                columnHeaders = new string[] {
                    StringTable.cp(),
                    StringTable.BNC(),
                    StringTable.EHO(),
                    StringTable.Czz(),
                    StringTable.EHo(),
                    StringTable.EHP(),
                    StringTable.EHp(),
                    StringTable.EHQ(),
                    StringTable.EHq(),
                    StringTable.dcR(),
                    StringTable.avc(),
                    StringTable.dKw(),
                    StringTable.EHR()};
                columnWidths = new double[] {
                    0D,
                    25,
                    12.86,
                    0D,
                    11,
                    11,
                    11.33,
                    25,
                    14,
                    25,
                    30,
                    35,
                    35};
            }
        }
		
		/// <summary>
		/// Returns null when the entry's P() check holds or its b key is empty. Otherwise it
		/// searches the caller's contacts cache by key. On a miss it loads by that key and caches
		/// the first row found. A key that loads no rows is not cached, so it is loaded again on
		/// every call.
		/// </summary>
		private ContactRow FindContact(List<ContactRow> contacts, AccountEntry entry) {
            if (entry.P() || entry.b == Guid.Empty) {
                return null;
            }
            var contact = contacts.FirstOrDefault(r => r.A == entry.b);
            if (contact == null) {
                var collection = AddressRepository.LoadByKey(entry.b, null, null);
                if (collection.A.Any()) {
                    contact = collection.A[0];
                    contacts.Add(contact);
                }
            }
            return contact;
        }
		
		/// <summary>
		/// Follows the same caching pattern as FindContact, using the transaction's K key, plus a
		/// filter. A newly loaded creditor is returned and cached only if it exists, Column03 is
		/// not null and StatusCode is in 11 to 15 inclusive; otherwise the result is null. Rows
		/// already cached passed the filter when they were added, and rejected keys are loaded
		/// again for each transaction that carries them.
		/// </summary>
		private CreditorRegistryRow FindCreditor(List<CreditorRegistryRow> creditors, TransactionRow transaction) {
            if (transaction.aK() || transaction.K == Guid.Empty) {
                return null;
            }
            var creditor = creditors.FirstOrDefault(r => r.Identifier == transaction.K);
            if (creditor == null) {
                creditor = AmountQueries.LoadFirst(transaction.K, null);
                if (creditor == null || creditor.IsColumn03Null() || creditor.StatusCode < 11 || creditor.StatusCode > 15) {
                    return null;
                }
                creditors.Add(creditor);
            }
            return creditor;
        }
		
		public void InitializeSheet(Worksheet sheet) {
        }
		
		/// <summary>
		/// The three caches live only for this call and are shared across all selected procedures.
		/// </summary>
		public void LoadRows() {
			var result = new List<SalesRow>();
            var entries = new List<AccountEntry>();
            var contacts = new List<ContactRow>();
            var creditors = new List<CreditorRegistryRow>();
            DateTime start, finish;
            // ForAllTime widens the range to the full DateTime span. Otherwise a date string that
            // fails to parse leaves its bound at DateTime.MinValue, because TryParse writes the
            // default value on failure.
            if (this.settings.ForAllTime) {
                start = DateTime.MinValue;
                finish = DateTime.MaxValue;
            } else {
                DateTime.TryParse(this.settings.PeriodStartDate, out start);
                DateTime.TryParse(this.settings.PeriodFinishDate, out finish);
            }
            foreach (var item in settings.ProcedureList.Where(p => p.Selected)) {
                // Drops transactions whose S() check holds or whose Amount equals 5. The Where is
                // lazy, so Any and the foreach below each run the filter over the loaded rows.
                var transactions = AccountRepository2.LoadByDateRange(item.ProcedureId, start, finish).Transactions.Where(t => !t.S() && t.Amount != 5);
                // The first procedure row for this id; it is passed to every SalesRow built for
                // this procedure.
                var procedure = ProcedureService.LoadByIdentifier(item.ProcedureId).A.FirstOrDefault();
                if (transactions.Any()) {
                    var entrySet = EntryRepository.LoadByFilter(item.ProcedureId);
                    var accounts = AccountRepository.LoadAccountDataOnConnection(item.ProcedureId, null, null);
                    // Entries accumulate across procedures, so the lookup below also searches
                    // entries loaded for earlier procedures.
                    entries.AddRange(entrySet.A);
                    foreach (var transaction in transactions) {
                        AccountEntry entry = null;
                        ContactRow contact = null;
                        AccountRow account = null;
                        // When Y() holds, the transaction gets no entry and so no contact.
                        // Otherwise the first entry whose A equals the transaction's Reference is
                        // used.
                        if (!transaction.Y()) {
                            entry = entries.FirstOrDefault(o => o.A == transaction.Reference);
                            if (entry != null) {
                                contact = this.FindContact(contacts, entry);
                            }
                        }
                        // Looks up the account by AccountId within this procedure's account data.
                        // With no match, account stays null and SalesRow writes empty remarks.
                        account = accounts.Accounts.FirstOrDefault(l => l.AccountId == transaction.AccountId);
                        CreditorRegistryRow creditor = this.FindCreditor(creditors, transaction);
                        result.Add(new SalesRow(item, transaction, account, entry, contact, creditor, procedure));
                    }
                }
            }
            // Sorts by region, then by account text, then by order date newest first. OrderBy is
            // deferred, so the sort runs each time GetRows is enumerated, for example in
            // WriteToSheet.
            this.SetRows(result.OrderBy(y => y.GetRegion()).ThenBy(j => j.GetAccount()).ThenByDescending(h => h.GetOrderDate()));
        }
		
		public bool IsRangeBlank(Range range, object value) {
            return false;
        }
		
		/// <summary>
		/// Sets only bold on row 1, which holds the headers. Each SalesRow fills the next row,
		/// starting at 2, with one cell per column in the InitializeColumns order, and column
		/// advances after every cell. Rows must be SalesRow instances, or Cast throws.
		/// </summary>
		public bool WriteToSheet(Action<string, int> progress, Worksheet sheet) {
            sheet.Range[sheet.Cells[1, 1], sheet.Cells[1, columnHeaders.Length]].Font.Bold = true;
            var headerRow = 1;
            this.currentRow = headerRow;
            foreach (SalesRow row in this.GetRows().Cast<SalesRow>()) {
                var column = 1;
				Excel.Range regionCell;
// currentRow ends at the last data row, and the autofit and border ranges below rely on that. With
// no rows it stays 1, so only the header row is framed.
this.currentRow = (this.currentRow + 1);
                regionCell = sheet.Range[sheet.Cells[this.currentRow, column], sheet.Cells[this.currentRow, column]];
                regionCell.Merge(Type.Missing);
                regionCell.VerticalAlignment = XlVAlign.xlVAlignCenter;
                regionCell.HorizontalAlignment = XlVAlign.xlVAlignCenter;
                regionCell.Value = row.GetRegion();
                column = (column + 1);
                Excel.Range accountCell;
                accountCell = sheet.Range[sheet.Cells[this.currentRow, column], sheet.Cells[this.currentRow, column]];
                accountCell.Merge(Type.Missing);
                accountCell.VerticalAlignment = XlVAlign.xlVAlignCenter;
                accountCell.HorizontalAlignment = XlHAlign.xlHAlignLeft;
                string accountText = this.FormatAccountWithProduct(row);
                accountCell.Value = accountText;
                // Colours gray everything after the account prefix, which is the separator and
                // product added by FormatAccountWithProduct. For example, an account of 8
                // characters makes the gray run start at character 9.
                accountCell.Characters[row.GetAccount().Length + 1, accountText.Length].Font.Color = Color.Gray;
                column = (column + 1);
                // The customer cell is written only under ShowInn, matching the extra header that
                // InitializeColumns adds.
                if (this.settings.ShowInn) {
					Excel.Range customerCell;
                    customerCell = sheet.Range[sheet.Cells[this.currentRow, column], sheet.Cells[this.currentRow, column]];
                    customerCell.Merge(Type.Missing);
                    customerCell.VerticalAlignment = XlVAlign.xlVAlignCenter;
                    customerCell.HorizontalAlignment = XlVAlign.xlVAlignCenter;
                    customerCell.NumberFormat = StringTable.MX();
                    customerCell.Value = row.GetCustomer();
                    column = (column + 1);
                }
Excel.Range orderDateCell;
                orderDateCell = sheet.Range[sheet.Cells[this.currentRow, column], sheet.Cells[this.currentRow, column]];
                orderDateCell.Merge(Type.Missing);
                orderDateCell.VerticalAlignment = XlVAlign.xlVAlignCenter;
                orderDateCell.HorizontalAlignment = XlVAlign.xlVAlignCenter;
                // The number format is set on the whole column, so it also covers the header cell
                // and is applied again for every row.
                orderDateCell.EntireColumn.NumberFormat  = StringTable.BmZ();
                orderDateCell.Value = row.GetOrderDate();
                column = (column + 1);
                Excel.Range dueDateCell;
                dueDateCell = sheet.Range[sheet.Cells[this.currentRow, column], sheet.Cells[this.currentRow, column]];
                dueDateCell.Merge(Type.Missing);
                dueDateCell.VerticalAlignment = XlVAlign.xlVAlignCenter;
                dueDateCell.HorizontalAlignment = XlVAlign.xlVAlignCenter;
                dueDateCell.EntireColumn.NumberFormat  = StringTable.BmZ();
                dueDateCell.Value = row.GetDueDate();
                column = (column + 1);
                Excel.Range gradeCell;
                gradeCell = sheet.Range[sheet.Cells[this.currentRow, column], sheet.Cells[this.currentRow, column]];
                gradeCell.Merge(Type.Missing);
                gradeCell.VerticalAlignment = XlVAlign.xlVAlignCenter;
                gradeCell.HorizontalAlignment = XlVAlign.xlVAlignCenter;
                gradeCell.Value = row.GetGrade();
                column = (column + 1);
                Excel.Range categoryCell;
                categoryCell = sheet.Range[sheet.Cells[this.currentRow, column], sheet.Cells[this.currentRow, column]];
                categoryCell.Merge(Type.Missing);
                categoryCell.VerticalAlignment = XlVAlign.xlVAlignCenter;
                categoryCell.HorizontalAlignment = XlVAlign.xlVAlignCenter;
                categoryCell.Value = row.GetCategory();
                column = (column + 1);
                Excel.Range ratingCell;
                ratingCell = sheet.Range[sheet.Cells[this.currentRow, column], sheet.Cells[this.currentRow, column]];
                ratingCell.Merge(Type.Missing);
                ratingCell.VerticalAlignment = XlVAlign.xlVAlignCenter;
                ratingCell.HorizontalAlignment = XlVAlign.xlVAlignCenter;
                ratingCell.Value = row.GetRating();
                column = (column + 1);
                Excel.Range remarksCell;
                remarksCell = sheet.Range[sheet.Cells[this.currentRow, column], sheet.Cells[this.currentRow, column]];
                remarksCell.Merge(Type.Missing);
                remarksCell.VerticalAlignment = XlVAlign.xlVAlignCenter;
                remarksCell.HorizontalAlignment = XlVAlign.xlVAlignCenter;
                remarksCell.Value = row.GetRemarks();
                column = (column + 1);
                Excel.Range amountCell;
                amountCell = sheet.Range[sheet.Cells[this.currentRow, column], sheet.Cells[this.currentRow, column]];
                amountCell.Merge(Type.Missing);
                amountCell.VerticalAlignment = XlVAlign.xlVAlignCenter;
                amountCell.HorizontalAlignment = XlVAlign.xlVAlignCenter;
                // The amount format is likewise applied to the entire column on every row.
                amountCell.EntireColumn.NumberFormat  = StringTable.dIT();
                amountCell.Value = row.GetAmount();
                column = (column + 1);
                Excel.Range contactCell;
                contactCell = sheet.Range[sheet.Cells[this.currentRow, column], sheet.Cells[this.currentRow, column]];
                contactCell.Merge(Type.Missing);
                contactCell.VerticalAlignment = XlVAlign.xlVAlignCenter;
                contactCell.HorizontalAlignment = XlVAlign.xlVAlignCenter;
                contactCell.Value = row.GetContact();
                column = (column + 1);
                Excel.Range emailCell;
                emailCell = sheet.Range[sheet.Cells[this.currentRow, column], sheet.Cells[this.currentRow, column]];
                emailCell.Merge(Type.Missing);
                emailCell.VerticalAlignment = XlVAlign.xlVAlignCenter;
                emailCell.HorizontalAlignment = XlVAlign.xlVAlignCenter;
                emailCell.Value = row.GetEmail();
                column = (column + 1);
                Excel.Range phoneCell;
                phoneCell = sheet.Range[sheet.Cells[this.currentRow, column], sheet.Cells[this.currentRow, column]];
                phoneCell.Merge(Type.Missing);
                phoneCell.VerticalAlignment = XlVAlign.xlVAlignCenter;
                phoneCell.HorizontalAlignment = XlVAlign.xlVAlignCenter;
                phoneCell.Value = row.GetPhone();
                column = (column + 1);
                Excel.Range addressCell;
                addressCell = sheet.Range[sheet.Cells[this.currentRow, column], sheet.Cells[this.currentRow, column]];
                addressCell.Merge(Type.Missing);
                addressCell.VerticalAlignment = XlVAlign.xlVAlignCenter;
                addressCell.HorizontalAlignment = XlVAlign.xlVAlignCenter;
                addressCell.Value = row.GetAddress();
                column = (column + 1);
            }
			// Progress is reported once, at 90, after all rows are written.
			progress.Invoke(StringTable.EHG(), 90);
            // Autofit runs after all values are in, so widths follow the content. The border range
            // then covers the header and data rows, from column 1 to the header count.
            sheet.Range[sheet.Cells[1, 1], sheet.Cells[this.currentRow, columnHeaders.Length]].EntireColumn.AutoFit();
            Excel.Range tableRange;
            Excel.Borders borders;
            tableRange = sheet.Range[sheet.Cells[1, 1], sheet.Cells[this.currentRow, columnHeaders.Length]];
            borders = tableRange.Borders;
            borders.LineStyle = Excel.XlLineStyle.xlContinuous;
            borders.Weight = 2d;
            // Font size and wrapping apply to every cell of the sheet, not only to the table.
            sheet.Cells.Font.Size = 11;
            sheet.Cells.WrapText = true;
            return true;
        }
		
		/// <summary>
		/// Returns empty for a null row and the account alone when the product is null or empty.
		/// Otherwise it returns the account, a separator from the string table and the product.
		/// WriteToSheet uses the length of the account prefix to find where the gray text starts.
		/// </summary>
		private string FormatAccountWithProduct(SalesRow row) {
            string text = string.Empty;
            if (row == null) {
                return text;
            }
            if (string.IsNullOrEmpty(row.GetProduct())) {
                text = row.GetAccount();
            } else {
                text = row.GetAccount() + StringTable.LocalText527() + row.GetProduct();
            }
            return text;
        }

		/// <summary>
		/// The explicit interface members below only forward to the public methods above under
		/// different names. For example, GetExportRows returns the column headers and
		/// ExportWorksheets loads the rows.
		/// </summary>
		string IWorksheetExporter.GetExportName() {
            return this.GetFileStamp();
        }

		bool IWorksheetExporter.ExportWithCallback(Action<string, int> progress, Worksheet sheet) {
            return this.WriteToSheet(progress, sheet);
        }

		void IWorksheetExporter.SetExportSheets(IEnumerable<IRowData> value) {
            this.SetRows(value);
        }

		bool IWorksheetExporter.ExportRange(Range range, object value) {
            return this.IsRangeBlank(range, value);
        }

		void IWorksheetExporter.ExportSheet(Worksheet sheet) {
            this.InitializeSheet(sheet);
        }

		string[] IWorksheetExporter.GetExportRows() {
            return this.GetColumnHeaders();
        }

		IEnumerable<IRowData> IWorksheetExporter.GetExportSheets() {
            return this.GetRows();
        }

		string IWorksheetExporter.GetExportPath() {
            return this.GetOutputPath();
        }

		double[] IWorksheetExporter.GetExportColumns() {
            return this.GetColumnWidths();
        }

		void IWorksheetExporter.ExportWorksheets() {
            this.LoadRows();
        }
    }
}
