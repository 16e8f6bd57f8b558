/*
 * Builds a spreadsheet of repayments of current claims for a period. The constructor stores its
 * inputs and runs Init, which chooses the column set from three checkbox flags. PrepeData groups
 * payment history rows by ClaimId into one summary row per claim and sums the totals, then
 * TableFilling writes each claim as a block of rows and finishes with a totals row from SetFooter.
 * Per-claim cells are merged vertically over as many rows as the claim has payments, with one
 * payment per row in the last two columns. columnNames and columnWidth are static, so each
 * construction replaces them for every instance, and the calls must run in the order constructor,
 * PrepeData, TableFilling.
 */
using GARTARO.Data.CS.Documents.ExportExcel.Model.CreditorClaimHistory;
using GARTARO.Domain;
using OBVEVO.Data.BO;
using OBVEVO.Data.CS;
using static OBVEVO.Data.ContactDS;
using static OBVEVO.Data.ManagerProcedureDS;
using System;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.Data.CS.Documents.ExportExcel.Model.CurrentCreditorClaimHistory
{
    public class CurrentCreditorClaimHistoryExcelTable : IExportExcelTable
    {
        public string FolderPath
        {
            get
            {
                if (string.IsNullOrEmpty(this.folderPath))
                    return this.folderPath = System.IO.Path.Combine(FileStorageBO.GetProcedureFolderPath(this.manProcId), "Текущие требования");
                else
                    return this.folderPath;
            }
        }

        private string folderPath = string.Empty;

        public string FileName
        {
            get
            {
                // Cached after the first read, so the seconds-and-milliseconds stamp from
                // GenerateFileName is taken only once per instance.
                if (string.IsNullOrEmpty(this.fileName))
                    this.fileName = GenerateFileName();

                return this.fileName;
            }
        }

        private string fileName = string.Empty;

        /// <summary>
        /// Static and rebuilt by Init in every constructor, so the most recently constructed
        /// instance decides the headers that all instances see; TableFilling and SetFooter derive
        /// column positions from its length.
        /// </summary>
        private static string[] columnNames;
        public string[] ColumnNames { get { return columnNames; } }

        private static double[] columnWidth;
        public double[] ColumnWidth { get { return columnWidth; } }

        private Guid manProcId;

        private System.Collections.Generic.IEnumerable<HistoryRowExcelModel> histList;

        /// <summary>
        /// Worksheet row cursor shared by TableFilling and SetFooter; after TableFilling's loop it
        /// points at the first free row, where the totals go.
        /// </summary>
        private int currentRowIndex;

        /// <summary>
        /// Accumulated by PrepeData and never reset, so calling PrepeData a second time on the same
        /// instance would double both totals.
        /// </summary>
        private decimal totalClaimSum = 0;
        private decimal totalPaidSum = 0;

        private DateTime startPeriodDate;
        private DateTime endPeriodDate;

        /// <summary>
        /// Строки
        /// </summary>
        public IEnumerable<IExportExcelRow> Rows { get => rows; set => rows = value; }
        private IEnumerable<IExportExcelRow> rows;

        /// <summary>
        /// Flags that decide whether the INN, OGRN and bank details columns appear; Init and
        /// TableFilling both read them, which keeps headers and cells aligned.
        /// </summary>
        private CheckBoxStates states;

        public CurrentCreditorClaimHistoryExcelTable(
            Guid manProcId,
            System.DateTime startPeriodDate,
            System.DateTime endPeriodDate,
            System.Collections.Generic.IEnumerable<HistoryRowExcelModel> histList,
            CheckBoxStates states)
        {
            this.manProcId = manProcId;
            this.startPeriodDate = startPeriodDate;
            this.endPeriodDate = endPeriodDate;

            this.histList = histList;
            this.states = states;
            this.Init();
        }

        /// <summary>
        /// Builds headers and widths under the same conditions in the same order, so width i
        /// belongs to header i. The result has five fixed columns plus up to three optional ones,
        /// from 5 to 8 in all. The last three columns are always claim sum, payment date and
        /// payment sum, and SetFooter relies on that.
        /// </summary>
        private void Init()
        {
            var columnNames = new List<string> { "Очередь", "Кредитор" };

            if (this.states.isInnChecked)
            {
                columnNames.Add("ИНН");
            }
            if (this.states.isOgrnChecked)
            {
                columnNames.Add("ОГРН(ИП)");
            }
            if (this.states.isBankDetailsChecked)
            {
                columnNames.Add("Банковские реквизиты");
            }

            columnNames.Add("Сумма требования");
            columnNames.Add("Дата погашения");
            columnNames.Add("Сумма погашения");

            CurrentCreditorClaimHistoryExcelTable.columnNames = columnNames.ToArray();

            var colWidth = new List<double> { 36, 58 };
            if (this.states.isInnChecked)
            {
                colWidth.Add(16);
            }
            if (this.states.isOgrnChecked)
            {
                colWidth.Add(22);
            }
            if (this.states.isBankDetailsChecked)
            {
                colWidth.Add(65);
            }
            colWidth.Add(22);
            colWidth.Add(16);
            colWidth.Add(22);

            columnWidth = colWidth.ToArray();
        }

        private string GenerateFileName()
        {
            // The five-digit seconds-and-milliseconds suffix separates files exported for the same
            // period.
            return string.Format("Список_погашений_ТТ_с_{0}_по_{1}_{2}.xlsx",
                this.startPeriodDate.ToShortDateString(),
                this.endPeriodDate.ToShortDateString(),
                DateTime.Now.ToString("ssfff"));
        }

        /// <summary>
        /// The first history row of a claim creates its summary and adds its ClaimSum to the claim
        /// total once; every history row, the first included, adds one payment and its PaidSum. A
        /// claim of 1000 with payments of 100 and 50 raises totalClaimSum by 1000 and totalPaidSum
        /// by 150, and it gets two payment entries.
        /// </summary>
        public void PrepeData()
        {
            Dictionary<Guid, CreditorClaimHistoryExcelRow> dicClaims = new Dictionary<Guid, CreditorClaimHistoryExcelRow>();
            Dictionary<Guid, ContactRow> dicContacts = new Dictionary<Guid, ContactRow>();
            foreach (var hist in this.histList)
            {
                CreditorClaimHistoryExcelRow claim = null;
                // Later rows of a known claim contribute only a payment date and sum; their
                // contact, INN, OGRN and ClaimSum are ignored in favour of the first row's.
                if (dicClaims.ContainsKey(hist.ClaimId))
                {
                    claim = dicClaims[hist.ClaimId];
                }
                else
                {
                    var contact = CreditorClaimHistoryExcelTable.GetContactRow(dicContacts, hist.ContactId);

                    claim = new CreditorClaimHistoryExcelRow
                    {
                        ClaimQueue = CreditorClaimHistoryExcelRow.GetQueueValue(hist.ClaimQueue, 0, false),
                        CreditorName = CreditorClaimHistoryExcelTable.GetContactName(contact),
                        INN = string.IsNullOrEmpty(hist.INN) ? "Не хватает данных" : hist.INN,
                        OGRN = string.IsNullOrEmpty(hist.OGRN) ? "Не хватает данных" : hist.OGRN,
                        BankAccountDetails = CreditorClaimHistoryExcelTable.GetBankAccountDetails(contact),
                        ClaimSum = hist.ClaimSum
                    };

                    dicClaims.Add(hist.ClaimId, claim);
                    this.totalClaimSum += hist.ClaimSum;
                }

                claim.HistoryList.Add(new HistoryExcelRow { Date = hist.PaidDate, Sum = hist.PaidSum });
                this.totalPaidSum += hist.PaidSum;
            }


            // One summary row per claim, ordered by queue value.
            this.Rows = dicClaims.Select(x => x.Value).OrderBy(x => x.ClaimQueue);
        }

        public bool ApplyCellFormatAndSetValue(Microsoft.Office.Interop.Excel.Range formatRange, object excelRow)
        {
            return false;
        }

        /// <summary>
        /// Each claim takes one sheet row per payment. Every claim has at least one payment because
        /// PrepeData creates it together with one, so each merged range spans at least one row. The
        /// method always returns true.
        /// </summary>
        public bool TableFilling(Action<string, int> TraceProgress, Microsoft.Office.Interop.Excel.Worksheet workSheet)
        {
            workSheet.Range[workSheet.Cells[1, 1], workSheet.Cells[1, columnNames.Length]].Font.Bold = true;
            int firstProgress = 2;
            // Spreads 50 progress units over the claims plus one; with 4 claims each step is 50 /
            // 5 = 10.
            double partProgress = 50.0 / (this.Rows.Count() + 1);

            var currentRowPos = 2;

            // Data starts on row 2, directly under the header.
            currentRowIndex = currentRowPos;
            foreach (CreditorClaimHistoryExcelRow excelRow in this.Rows)
            {
                int count = excelRow.HistoryList.Count();
                int col = 1;

                // Merges rows currentRowIndex through currentRowIndex + count - 1: a claim with
                // three payments starting at row 2 covers rows 2 to 4, and the next claim starts
                // at row 5.
                var rangeClaimNumb = workSheet.Range[workSheet.Cells[currentRowIndex, col], workSheet.Cells[currentRowIndex + count - 1, col]];
                rangeClaimNumb.Merge();
                rangeClaimNumb.VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignCenter;
                rangeClaimNumb.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter;
                rangeClaimNumb.Value = excelRow.ClaimQueue;

                col++;

                var rangeCreditorName = workSheet.Range[workSheet.Cells[currentRowIndex, col], workSheet.Cells[currentRowIndex + count - 1, col]];
                rangeCreditorName.Merge();
                rangeCreditorName.VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignCenter;
                rangeCreditorName.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft;
                rangeCreditorName.Value = excelRow.CreditorName;

                col++;

                // col advances only inside enabled optional blocks, so the cells line up with the
                // headers Init built from the same flags.
                if (this.states.isInnChecked)
                {
                    var rangeINN = workSheet.Range[workSheet.Cells[currentRowIndex, col], workSheet.Cells[currentRowIndex + count - 1, col]];
                    rangeINN.Merge();
                    rangeINN.VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignCenter;
                    rangeINN.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft;
                    rangeINN.NumberFormat = "@";
                    var inn = excelRow.INN;
                    rangeINN.Value = inn;
                    col++;
                }
                if (this.states.isOgrnChecked)
                {
                    var rageOgrn = workSheet.Range[workSheet.Cells[currentRowIndex, col], workSheet.Cells[currentRowIndex + count - 1, col]];
                    rageOgrn.Merge();
                    rageOgrn.VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignCenter;
                    rageOgrn.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft;
                    rageOgrn.NumberFormat = "@";
                    var ogrn = excelRow.OGRN;
                    rageOgrn.Value = ogrn;
                    col++;
                }
                if (this.states.isBankDetailsChecked)
                {
                    var rangeBankAccount = workSheet.Range[workSheet.Cells[currentRowIndex, col], workSheet.Cells[currentRowIndex + count - 1, col]];
                    rangeBankAccount.Merge();
                    rangeBankAccount.VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignTop;
                    rangeBankAccount.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft;
                    rangeBankAccount.Value = excelRow.BankAccountDetails;
                    col++;
                }

                var rangeClaimSum = workSheet.Range[workSheet.Cells[currentRowIndex, col], workSheet.Cells[currentRowIndex + count - 1, col]];
                rangeClaimSum.Merge();
                rangeClaimSum.EntireColumn.NumberFormat = "#,0.00";
                rangeClaimSum.VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignCenter;
                rangeClaimSum.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignRight;
                rangeClaimSum.Value = excelRow.ClaimSum;
                col++;

                // Payment date and sum go to col and col + 1, the last two columns.
                // currentRowIndex advances once per payment, and that is what moves the cursor on
                // to the next claim.
                foreach (var hist in excelRow.HistoryList)
                {
                    var paidDateRange = (Microsoft.Office.Interop.Excel.Range)workSheet.Cells[currentRowIndex, col];
                    paidDateRange.EntireColumn.NumberFormat = "DD/MM/YYYY";
                    paidDateRange.VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignBottom;
                    paidDateRange.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignRight;
                    paidDateRange.Value = hist.Date;

                    var paidSumRange = (Microsoft.Office.Interop.Excel.Range)workSheet.Cells[currentRowIndex, col + 1];
                    paidSumRange.EntireColumn.NumberFormat = "#,0.00";
                    paidSumRange.VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignBottom;
                    paidSumRange.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignRight;
                    paidSumRange.Value = hist.Sum;

                    currentRowIndex++;
                }
                // firstProgress starts at 2 and grows by one per claim.
                TraceProgress.Invoke("Заполняем Excel данными", ExportExcelController.GetPosProgress(partProgress, firstProgress++));
            }

            // Called with currentRowIndex on the row after the last payment, so the totals row
            // follows the data directly.
            SetFooter(workSheet);

            TraceProgress.Invoke("Размечаем границы", 90);
            // The range ends at currentRowIndex, which is now the totals row, so AutoFit and
            // borders include it.
            var range = workSheet.Range[workSheet.Cells[1, 1], workSheet.Cells[currentRowIndex, columnNames.Length]];
            range.EntireColumn.AutoFit();
            var range2 = range.Borders;
            range2.LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous;
            range2.Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin;
            workSheet.Cells.Font.Size = 11;
            workSheet.Cells.WrapText = true;

            return true;
        }

        /// <summary>
        /// claimSumCol is the last column before the claim sum. With no optional columns it is 5 -
        /// 3 = 2, so "Итого:" spans columns 1 and 2, the claim total goes in column 3 and the paid
        /// total in column 5, skipping the date column 4. With all three optional columns the merge
        /// spans 1 to 5 and the totals land in columns 6 and 8.
        /// </summary>
        public void SetFooter(Microsoft.Office.Interop.Excel.Worksheet workSheet)
        {
            var claimSumCol = columnNames.Length - 3;
            var range = workSheet.Range[workSheet.Cells[currentRowIndex, 1], workSheet.Cells[currentRowIndex, claimSumCol]];
            range.Merge();
            range.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignRight;
            range.Value = "Итого:";

            ExportExcelController.ApplyDefaultCellFormatAndSetValue(workSheet.Cells[currentRowIndex, claimSumCol + 1], this.totalClaimSum);
            ExportExcelController.ApplyDefaultCellFormatAndSetValue(workSheet.Cells[currentRowIndex, claimSumCol + 3], this.totalPaidSum);

            // claimSumCol + 3 is the last column, so the whole totals row is made bold.
            workSheet.Range[workSheet.Cells[currentRowIndex, 1], workSheet.Cells[currentRowIndex, claimSumCol + 3]].Font.Bold = true;
        }
    }
}
