/*
 * Builds an Excel report of mass claim repayments through COM interop. JSON claim records are
 * filtered and their creditor fields rewritten as display text, then written into one worksheet: a
 * two-row header, one row per claim, and a totals row whose sums and percentages are Excel
 * formulas. The Excel application, workbook and sheet are created lazily on first use and shared
 * by all the writing methods. The bank-details checkbox decides whether an extra column C shifts
 * every later column one place right. Callers run SetDataInExcel, then OpenExcel, which saves a
 * temporary .xls file, quits Excel and starts a process on that file.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using GARTARO.Domain;
using log4net;
using Newtonsoft.Json;
using Excel = Microsoft.Office.Interop.Excel;

namespace OBVEVO.Reports.CS.ReportLib
{
    /// <summary>
    /// One instance holds a single Excel process and workbook through the lazy properties below, so
    /// each report needs its own instance and its own CheckBoxStates.
    /// </summary>
    public class MSExcelMassRepayment : IDocumentEditor
    {
        protected static ILog _log = LogManager.GetLogger("MSExcelMassRepayment");

        /// <summary>
        /// These three fields stay null until the matching property is first read; Quit sets the
        /// sheet and workbook fields back to null.
        /// </summary>
        private Excel.Application _excelApp;
        private Excel.Workbook _excelWorkBook;
        private Excel.Worksheet _excelWorkSheet;
        /// <summary>
        /// Read by every layout method. isBankDetailsChecked selects an 11-column layout (A–K)
        /// instead of a 10-column one (A–J).
        /// </summary>
        private CheckBoxStates _cbStates;
        /// <summary>
        /// Stays empty until TempFileName is first read, which Save does; Show reads this field
        /// directly.
        /// </summary>
        private string _tempFileName;

        public MSExcelMassRepayment(CheckBoxStates cbStates)
        {
            _cbStates = cbStates;
        }

        private Excel.Application ExcelApp
        {
            get
            {
                // Any failure while creating the COM object, such as Excel not being registered,
                // is logged and rethrown as ApplicationException with the original as inner
                // exception.
                try
                {
                    if (_excelApp == null)
                    {
                        // The instance is cached so that every later call reuses the same process.
                        _excelApp = (Excel.Application)Microsoft.VisualBasic.Interaction.CreateObject("Excel.Application");
                    }

                    return _excelApp;
                }
                catch (Exception res)
                {
                    _log.Error(string.Format("Произошла ошибка при создании Excel. {0}", res.Message));
                    throw new ApplicationException("Не удалось создать объект Excel. Проверьте что Microsoft Excel корректно установлен на данной машине.", res);
                }
            }
        }

        private Excel.Workbook ExcelWorkBook
        {
            get
            {
                if (_excelWorkBook == null)
                {
                    // Reading this also creates Excel through ExcelApp. Type.Missing makes Excel
                    // add a workbook with its default single template.
                    _excelWorkBook = ExcelApp.Workbooks.Add(Type.Missing);
                }

                return _excelWorkBook;
            }
        }

        private Excel.Worksheet ExcelWorkSheet
        {
            get
            {
                if (_excelWorkSheet == null)
                {
                    // The workbook's active sheet is cached and becomes the one sheet every
                    // writing method uses.
                    _excelWorkSheet = ExcelWorkBook.ActiveSheet;
                }

                return _excelWorkSheet;
            }
        }

        public string TempFileName
        {
            get
            {
                if (string.IsNullOrEmpty(_tempFileName))
                {
                    // GetTempFileName creates an empty unique .tmp file. Only its folder and base
                    // name are reused, so for example tmp1A2B.tmp becomes tmp1A2B.xls next to it.
                    var tm = Path.GetTempFileName();
                    _tempFileName = Path.Combine(Path.GetDirectoryName(tm), Path.GetFileNameWithoutExtension(tm) + ".xls");
                }

                return _tempFileName;
            }
        }

        /// <summary>
        /// Rows 1–2 are the header, rows 3 to claimCount+2 hold claims, and row claimCount+3 holds
        /// totals. Example: 5 claims with bank details give borders over A1:K8. With 0 claims the
        /// totals row is row 3, matching the empty totals that SetFooter writes there.
        /// </summary>
        private void SetCellsFormat(int claimCount)
        {
            var lastColumnChar = _cbStates.isBankDetailsChecked ? "K" : "J";
            var br0 = string.Format("{0}{1}", lastColumnChar, claimCount + 3);
            ExcelWorkSheet.Range["A1", br0].Borders.Color = Color.Black;

            // Both header rows are formatted as centred bold text.
            var nf = string.Concat(lastColumnChar, "2");
            ExcelWorkSheet.Range["A1", nf].Cells.NumberFormat = "@";
            ExcelWorkSheet.Range["A1", nf].HorizontalAlignment = Excel.Constants.xlCenter;
            ExcelWorkSheet.Range["A1", nf].VerticalAlignment = Excel.Constants.xlCenter;
            ExcelWorkSheet.Range["A1", nf].Font.Bold = true;

            // Columns A and B of the data and totals rows are text-formatted before any values are
            // written, so queue labels such as "3.1" stay text.
            nf = string.Format("B{0}", claimCount + 3);
            ExcelWorkSheet.Range["A3", nf].Cells.NumberFormat = "@";
            nf = string.Format("A{0}", claimCount + 3);
            ExcelWorkSheet.Range["A3", nf].HorizontalAlignment = Excel.Constants.xlRight;

            // From column C onward, values show two decimals with thousands grouping, including
            // the percent columns. This format has no effect on the text in the bank-details
            // column.
            nf = string.Format("{0}{1}", lastColumnChar, claimCount + 3);
            ExcelWorkSheet.Range["C3", nf].Cells.NumberFormat = "#,0.00";

            // Column C is widened to 50 for the bank text. Amount groups alternate 20 for rubles
            // and 10 for percent.
            if (_cbStates.isBankDetailsChecked)
            {
                ExcelWorkSheet.Columns["A"].ColumnWidth = 10;
                ExcelWorkSheet.Columns["B"].ColumnWidth = 50;
                ExcelWorkSheet.Columns["C"].ColumnWidth = 50;
                ExcelWorkSheet.Columns["D"].ColumnWidth = 20;
                ExcelWorkSheet.Columns["E"].ColumnWidth = 10;
                ExcelWorkSheet.Columns["F"].ColumnWidth = 20;
                ExcelWorkSheet.Columns["G"].ColumnWidth = 10;
                ExcelWorkSheet.Columns["H"].ColumnWidth = 20;
                ExcelWorkSheet.Columns["I"].ColumnWidth = 10;
                ExcelWorkSheet.Columns["J"].ColumnWidth = 20;
                ExcelWorkSheet.Columns["K"].ColumnWidth = 10;
            }
            else
            {
                ExcelWorkSheet.Columns["A"].ColumnWidth = 10;
                ExcelWorkSheet.Columns["B"].ColumnWidth = 50;
                ExcelWorkSheet.Columns["C"].ColumnWidth = 20;
                ExcelWorkSheet.Columns["D"].ColumnWidth = 10;
                ExcelWorkSheet.Columns["E"].ColumnWidth = 20;
                ExcelWorkSheet.Columns["F"].ColumnWidth = 10;
                ExcelWorkSheet.Columns["G"].ColumnWidth = 20;
                ExcelWorkSheet.Columns["H"].ColumnWidth = 10;
                ExcelWorkSheet.Columns["I"].ColumnWidth = 20;
                ExcelWorkSheet.Columns["J"].ColumnWidth = 10;
            }
        }

        /// <summary>
        /// Each amount group spans a rubles and a percent column. Its title sits in a row-1 merge
        /// of both columns, with the unit labels below in row 2. Values written to a merged area go
        /// to its top-left cell, which is the cell addressed here.
        /// </summary>
        private void SetHeader()
        {
            ExcelWorkSheet.Range["A1", "A2"].Cells.Merge(Type.Missing);
            ExcelWorkSheet.Range["A1", "A2"].Select();
            ExcelWorkSheet.Cells[1, 1] = "Очередь";

            ExcelWorkSheet.Range["B1", "B2"].Cells.Merge(Type.Missing);
            ExcelWorkSheet.Cells[1, 2] = "Кредитор";

            if (_cbStates.isBankDetailsChecked)
            {
                ExcelWorkSheet.Range["C1", "C2"].Cells.Merge(Type.Missing);
                ExcelWorkSheet.Cells[1, 3] = "Реквизиты банковского счета";

                ExcelWorkSheet.Range["D1", "E1"].Cells.Merge(Type.Missing);
                ExcelWorkSheet.Cells[1, 4] = "Начальный размер требования";

                ExcelWorkSheet.Range["F1", "G1"].Cells.Merge(Type.Missing);
                ExcelWorkSheet.Cells[1, 6] = "Ранее погашено";

                ExcelWorkSheet.Range["H1", "I1"].Cells.Merge(Type.Missing);
                ExcelWorkSheet.Cells[1, 8] = "Будет погашено";

                ExcelWorkSheet.Range["J1", "K1"].Cells.Merge(Type.Missing);
                ExcelWorkSheet.Cells[1, 10] = "Итого будет погашено";

                ExcelWorkSheet.Cells[2, 4] = "Рублей";
                ExcelWorkSheet.Cells[2, 5] = "%";
                ExcelWorkSheet.Cells[2, 6] = "Рублей";
                ExcelWorkSheet.Cells[2, 7] = "%";
                ExcelWorkSheet.Cells[2, 8] = "Рублей";
                ExcelWorkSheet.Cells[2, 9] = "%";
                ExcelWorkSheet.Cells[2, 10] = "Рублей";
                ExcelWorkSheet.Cells[2, 11] = "%";
            }
            else
            {
                // Without the bank column, every group starts one column to the left: C instead of
                // D.
                ExcelWorkSheet.Range["C1", "D1"].Cells.Merge(Type.Missing);
                ExcelWorkSheet.Cells[1, 3] = "Начальный размер требования";

                ExcelWorkSheet.Range["E1", "F1"].Cells.Merge(Type.Missing);
                ExcelWorkSheet.Cells[1, 5] = "Ранее погашено";

                ExcelWorkSheet.Range["G1", "H1"].Cells.Merge(Type.Missing);
                ExcelWorkSheet.Cells[1, 7] = "Будет погашено";

                ExcelWorkSheet.Range["I1", "J1"].Cells.Merge(Type.Missing);
                ExcelWorkSheet.Cells[1, 9] = "Итого будет погашено";

                ExcelWorkSheet.Cells[2, 3] = "Рублей";
                ExcelWorkSheet.Cells[2, 4] = "%";
                ExcelWorkSheet.Cells[2, 5] = "Рублей";
                ExcelWorkSheet.Cells[2, 6] = "%";
                ExcelWorkSheet.Cells[2, 7] = "Рублей";
                ExcelWorkSheet.Cells[2, 8] = "%";
                ExcelWorkSheet.Cells[2, 9] = "Рублей";
                ExcelWorkSheet.Cells[2, 10] = "%";
            }
        }

        /// <summary>
        /// cellColumn advances by one after each value, so the bank column shifts all later values
        /// right. The formulas name their column letters directly, so each ternary pair must match
        /// that shift. Example row 3 without bank details: C3 ClaimSum, D3 100, E3 repaid, F3
        /// =E3/C3*100, G3 WillBeRepaid, H3 =G3/C3*100, I3 =E3+G3, J3 =I3/C3*100.
        /// </summary>
        private void SetData(List<Dictionary<string, object>> claimList)
        {
            var dataRowStart = 3; // с какой строки таблицы начинать запись таблицы
            foreach (var claim in claimList)
            {
                int cellColumn = 1; // с какой ячейки строки начинать запись данных ?

                // The casts and parses throw if a key is missing or has another type.
                // SetDataInExcel catches such exceptions.
                var isCurrent = (bool)claim["IsCurrent"];
                var claimQueue = int.Parse(claim["ClaimQueue"].ToString());
                var claimPart = int.Parse(claim["ClaimPart"].ToString());

                ExcelWorkSheet.Cells[dataRowStart, cellColumn] = GetQueueText(isCurrent, claimQueue, claimPart);
                cellColumn++;

                // cell1 is the creditor cell of this row. len1 is the bare name, used to find
                // where the grey INN/OGRN part begins.
                Excel.Range cell1 = ExcelWorkSheet.Range[string.Format("B{0}", dataRowStart)];
                var creditorDetails = claim["CreditorName"] + Environment.NewLine + claim["INN"] + " " + claim["OGRN"];
                var len1 = claim["CreditorName"] as string;

                ExcelWorkSheet.Cells[dataRowStart, cellColumn] = creditorDetails;
                cellColumn++;

                // Characters is 1-based, so start len1.Length + 1 is the first character after the
                // name. Example: for name "ABC", greying starts at position 4, the line break.
                // CreditorName must be a string here for len1 to be set.
                cell1.Characters[len1.Length + 1, creditorDetails.Length].Font.Color = Color.Gray;


                if (_cbStates.isBankDetailsChecked)
                {
                    ExcelWorkSheet.Cells[dataRowStart, cellColumn] = claim["BankDetails"];
                    cellColumn++;

                    Excel.Range cell2 = ExcelWorkSheet.Range[string.Format("C{0}", dataRowStart)];
                    // Bank details can span several lines, so the cell wraps text inside the
                    // width-50 column.
                    cell2.WrapText = true;
                }

                ExcelWorkSheet.Cells[dataRowStart, cellColumn] = claim["ClaimSum"];
                cellColumn++;
                // The initial claim is always 100 percent of itself.
                ExcelWorkSheet.Cells[dataRowStart, cellColumn] = 100;
                cellColumn++;

                // The amount repaid so far is ClaimSum minus ClaimRest. Example: "1500.50" and
                // "500.50" give 1000. Dots become commas before double.Parse, which uses the
                // current culture, so this expects a comma decimal separator.
                double initialClaimAmount = double.Parse(claim["ClaimSum"].ToString().Replace(".", ","));
                double claimRest = double.Parse(claim["ClaimRest"].ToString().Replace(".", ","));
                var claimRepayment = initialClaimAmount - claimRest;
                ExcelWorkSheet.Cells[dataRowStart, cellColumn] = claimRepayment;
                cellColumn++;

                // Percentages are left as Excel formulas that divide the ruble cell to their left
                // by the initial-claim cell of the same row.
                var oldRepaymentPercent = _cbStates.isBankDetailsChecked ?
                    string.Format("=F{0}/D{0}*100", dataRowStart) : // когда "Реквизиты банковского счета" заполнены
                    string.Format("=E{0}/C{0}*100", dataRowStart);  // когда "Реквизиты банковского счета" НЕ заполнены
                ExcelWorkSheet.Cells[dataRowStart, cellColumn] = oldRepaymentPercent;
                cellColumn++;

                double willBeRepaid = double.Parse(claim["WillBeRepaid"].ToString().Replace(".", ","));
                ExcelWorkSheet.Cells[dataRowStart, cellColumn] = willBeRepaid;
                cellColumn++;

                var percentWillBeRepaid = _cbStates.isBankDetailsChecked ?
                    string.Format("=H{0}/D{0}*100", dataRowStart) : // когда "Реквизиты банковского счета" заполнены
                    string.Format("=G{0}/C{0}*100", dataRowStart);  // когда "Реквизиты банковского счета" НЕ заполнены
                ExcelWorkSheet.Cells[dataRowStart, cellColumn] = percentWillBeRepaid;
                cellColumn++;

                // Total repaid is the previously repaid cell plus the will-be-repaid cell of the
                // same row.
                var totalRepayment = _cbStates.isBankDetailsChecked ?
                    string.Format("=F{0}+H{0}", dataRowStart) : // когда "Реквизиты банковского счета" заполнены
                    string.Format("=E{0}+G{0}", dataRowStart);  // когда "Реквизиты банковского счета" НЕ заполнены

                ExcelWorkSheet.Cells[dataRowStart, cellColumn] = totalRepayment;
                cellColumn++;

                var percentTotalRepayment = _cbStates.isBankDetailsChecked ?
                    string.Format("=J{0}/D{0}*100", dataRowStart) : // когда "Реквизиты банковского счета" заполнены
                    string.Format("=I{0}/C{0}*100", dataRowStart);  // когда "Реквизиты банковского счета" НЕ заполнены

                ExcelWorkSheet.Cells[dataRowStart, cellColumn] = percentTotalRepayment;

                dataRowStart++;
            }
        }

        /// <summary>
        /// The totals row follows the last claim row. Its percentages are recomputed from that
        /// row's sums rather than summed from the per-row percentages.
        /// </summary>
        private void SetFooter(int claimCount)
        {
            var totalRowIndx = claimCount + 3;
            var totalColumnIndx = _cbStates.isBankDetailsChecked ? 4 : 3;

            if (claimCount > 0)
            {
                // Example: 4 claims without bank details give totals in row 7, with =SUM(C3:C6)
                // and the percent in F7 as =E7/C7*100.
                var claimCountWithHeaderOffset = claimCount + 2; // нужно для расчета последней ячейки, т.к. в ячейке первые две строки это заголовок  

                if (_cbStates.isBankDetailsChecked)
                {
                    // The "Итого:" label is merged across all text columns, so the first total
                    // lands in the first ruble column.
                    ExcelWorkSheet.Range[string.Format("A{0}", totalRowIndx), string.Format("C{0}", totalRowIndx)].Cells.Merge(Type.Missing);
                }
                else
                {
                    ExcelWorkSheet.Range[string.Format("A{0}", totalRowIndx), string.Format("B{0}", totalRowIndx)].Cells.Merge(Type.Missing);
                }

                ExcelWorkSheet.Cells[totalRowIndx, 1] = "Итого:";
                ExcelWorkSheet.Cells[totalRowIndx, totalColumnIndx] = string.Format(_cbStates.isBankDetailsChecked ? "=SUM(D3:D{0})" : "=SUM(C3:C{0})", claimCountWithHeaderOffset);
                totalColumnIndx++;
                ExcelWorkSheet.Cells[totalRowIndx, totalColumnIndx] = 100;
                totalColumnIndx++;
                ExcelWorkSheet.Cells[totalRowIndx, totalColumnIndx] = string.Format(_cbStates.isBankDetailsChecked ? "=SUM(F3:F{0})" : "=SUM(E3:E{0})", claimCountWithHeaderOffset);
                totalColumnIndx++;
                ExcelWorkSheet.Cells[totalRowIndx, totalColumnIndx] = string.Format(_cbStates.isBankDetailsChecked ? "=F{0}/D{0}*100" : "=E{0}/C{0}*100", totalRowIndx);
                totalColumnIndx++;
                ExcelWorkSheet.Cells[totalRowIndx, totalColumnIndx] = string.Format(_cbStates.isBankDetailsChecked ? "=SUM(H3:H{0})" : "=SUM(G3:G{0})", claimCountWithHeaderOffset);
                totalColumnIndx++;
                ExcelWorkSheet.Cells[totalRowIndx, totalColumnIndx] = string.Format(_cbStates.isBankDetailsChecked ? "=H{0}/D{0}*100" : "=G{0}/C{0}*100", totalRowIndx);
                totalColumnIndx++;
                ExcelWorkSheet.Cells[totalRowIndx, totalColumnIndx] = string.Format(_cbStates.isBankDetailsChecked ? "=SUM(J3:J{0})" : "=SUM(I3:I{0})", claimCountWithHeaderOffset);
                totalColumnIndx++;
                ExcelWorkSheet.Cells[totalRowIndx, totalColumnIndx] = string.Format(_cbStates.isBankDetailsChecked ? "=J{0}/D{0}*100" : "=I{0}/C{0}*100", totalRowIndx);
            }
            else
            {
                // With no claims there are no data rows, so the totals row is row 3. Zeros are
                // written from column 3 to the last column, 10 or 11.
                int lastChartColumnIndex;
                if (_cbStates.isBankDetailsChecked)
                {
                    lastChartColumnIndex = 11;
                    ExcelWorkSheet.Range["A3", "C3"].Cells.Merge(Type.Missing);
                }
                else
                {
                    lastChartColumnIndex = 10;
                    ExcelWorkSheet.Range["A3", "B3"].Cells.Merge(Type.Missing);
                }

                // создаем пустую строку "Итого:"
                ExcelWorkSheet.Cells[3, 1] = "Итого:";
                for (var i = 3; i <= lastChartColumnIndex; i++)
                {
                    ExcelWorkSheet.Cells[3, i] = 0;
                }
            }
        }

        /// <summary>
        /// Current claims show as "тек" plus the queue, e.g. "тек 2". Queues 3 and 4 add the part,
        /// e.g. queue 3 part 2 gives "3.2". Every other queue shows just its number, e.g. "1", and
        /// the part is ignored.
        /// </summary>
        private string GetQueueText(bool isCerrent, int queue, int part)
        {
            if (isCerrent)
            {
                return string.Format("тек {0}", queue);
            }

            if (queue == 3 || queue == 4)
            {
                return string.Format("{0}.{1}", queue, part);
            }

            return string.Format("{0}", queue);
        }

        #region IDocumentEditor implements

        /// <summary>
        /// Does nothing if Excel was never created. The sheet and workbook references are dropped
        /// before quitting so their COM wrappers are no longer held. GC.Collect then lets them be
        /// finalized so the Excel process can exit.
        /// </summary>
        public void Quit()
        {
            if (_excelApp != null)
            {
                if (_excelWorkSheet != null)
                {
                    _excelWorkSheet = null;
                }

                if (_excelWorkBook != null)
                {
                    _excelWorkBook = null;
                }

                _excelApp.Quit();
                // Освобождаем память используемую COM-объектом
                if (Marshal.IsComObject(_excelApp)) Marshal.ReleaseComObject(_excelApp);
                GC.Collect();
            }
        }

        /// <summary>
        /// Saves as xlExcel8, the binary format that matches the .xls extension. The workbook must
        /// already exist, which SetDataInExcel ensures. Failures are logged and rethrown as a plain
        /// Exception carrying only the message.
        /// </summary>
        public void Save()
        {
            try
            {
                _excelWorkBook.SaveAs(TempFileName, Excel.XlFileFormat.xlExcel8, Type.Missing,
                               Type.Missing, Type.Missing, Type.Missing, Excel.XlSaveAsAccessMode.xlNoChange,
                               Type.Missing, Type.Missing, Type.Missing, Type.Missing);
            }
            catch (Exception ex)
            {
                _log.Error(string.Format("Произошла ошибки при сохранении Excel в МПТ. {0}", ex.Message));
                throw new Exception(ex.Message);
            }
        }

        /// <summary>
        /// Uses the field set when Save read TempFileName, so this must run after Save.
        /// Process.Start on a document path opens it with the program associated with .xls.
        /// </summary>
        public void Show()
        {
            try
            {
                Process.Start(_tempFileName);
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибки при открытии Excel в МПТ");
                throw new Exception(ex.Message);
            }
        }

        #endregion

        /// <summary>
        /// Entries whose DontTakeInMassRepayment flag is true are dropped; the cast requires every
        /// entry to carry that flag as a bool. Formatting runs before the data is written, so the
        /// text format of columns A and B is in place first. On any failure the error is logged and
        /// Excel is quit without rethrowing, so callers see no exception.
        /// </summary>
        public void SetDataInExcel(string dataJson)
        {
            try
            {
                // получаем все кликнутые чекбоксы
                List<Dictionary<string, object>> claimList = JsonConvert.DeserializeObject<List<Dictionary<string, object>>>(dataJson)
                                                                        .Where(pair => !(bool)pair["DontTakeInMassRepayment"])
                                                                        .ToList();

                // Форматируем строки для вывода в отчет
                foreach (var pairs in claimList)
                {
                    // The dictionaries are rewritten in place, and SetData later reads the display
                    // strings from them.
                    DefineCreditorAdditionalInfo(pairs);
                }

                // The filtered count sets the table height, the last claim row and the totals row
                // for the three layout calls.
                var claimCount = claimList.Count;

                SetCellsFormat(claimCount);
                //проставляем Шапку в соответствии с установленными чекбоксами
                SetHeader();
                //Заполняем каждую строку отчета в соответствии с установленными чекбоксами
                SetData(claimList);
                //Проставляем итоговую строку отчета по установленным чекбоксам
                SetFooter(claimCount);
            }
            catch (Exception ex)
            {
                _log.Error(string.Format("Произошла ошибки при формировании данных Excel в МПТ. {0}", ex.Message));
                Quit();
            }
        }

        /// <summary>
        /// INN is prefixed with "ИНН" when its checkbox is on, and replaced by a missing-data note
        /// when blank. When the checkbox is off it becomes an empty string, which leaves only a
        /// space on the creditor's second line. The OGRN label is "ОГРНИП" when IsCreditorPhysical
        /// is true, and that key is required whenever OGRN is present. Only string values count as
        /// present, so values of other JSON types get the note. Keys that are absent are left
        /// untouched.
        /// </summary>
        private void DefineCreditorAdditionalInfo(Dictionary<string, object> props)
        {
            if (props.ContainsKey("INN"))
            {
                props["INN"] = _cbStates.isInnChecked
                ? (!string.IsNullOrWhiteSpace(props["INN"] as string)
                    ? string.Format("ИНН {0}", props["INN"])
                    : "ИНН не хватает данных")
                : string.Empty;
            }

            if (props.ContainsKey("OGRN"))
            {
                string ogrn = (bool)props["IsCreditorPhysical"] ? "ОГРНИП" : "ОГРН";
                props["OGRN"] = _cbStates.isOgrnChecked
                ? (!string.IsNullOrWhiteSpace(props["OGRN"] as string)
                    ? string.Format("{0} {1}", ogrn, props["OGRN"])
                    : ogrn + " не хватает данных")
                : string.Empty;
            }

            if (props.ContainsKey("BankDetails"))
            {
                props["BankDetails"] = !string.IsNullOrEmpty(props["BankDetails"] as string)
                    ? props["BankDetails"]
                    : "Не хватает данных";
            }
        }

        /// <summary>
        /// Save needs the live workbook, so it runs before Quit. Quit closes this process's Excel
        /// before Show opens the saved file. Any failure is logged and Quit is called again.
        /// </summary>
        public void OpenExcel()
        {
            try
            {
                Save();
                Quit();
                Show();
            }
            catch (Exception ex)
            {
                _log.Error(string.Format("Произошла ошибки при открытии Excel в МПТ. {0}", ex.Message));
                Quit();
            }
        }
    }
}
