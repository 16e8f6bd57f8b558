/*
 * Builds an Excel workbook from an IExportExcelTable on a background thread, saves it and opens
 * it, reporting progress through the inherited ProcArgs. Make calls the table's PrepeData and then
 * MakeExcel. MakeExcel writes the header row, then either lets the table fill the sheet or, when
 * TableFilling returns false, writes rows through SendTable, adds the footer and borders, then
 * sets widths, saves and quits Excel. The rowCount and posForRow fields are shared by MakeExcel,
 * SendTable and the progress math for one run.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Excel = Microsoft.Office.Interop.Excel;

namespace GARTARO.Data.CS.Documents.ExportExcel
{
    public class ExportExcelController : OBVEVO.Common.CS.Sys.ThreadProc
    {
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(ExportExcelController));

        private readonly IWin32Window owner;
        private readonly IExportExcelTable excelTable;

        /// <summary>
        /// Last sheet row written: 1 after the header, then raised by SendTable; it also bounds the
        /// bordered range.
        /// </summary>
        private int rowCount;
        /// <summary>
        /// Progress points per row, which spreads the 50 points between 40 and 90 over the data
        /// rows plus the header.
        /// </summary>
        private double posForRow;

        public ExportExcelController(IWin32Window owner, IExportExcelTable excelTable)
        {
            this.owner = owner;
            this.excelTable = excelTable;
        }

        /// <summary>
        /// Runs on the worker thread and is also passed to TableFilling as the table's progress
        /// callback; positions are measured against the Count of 100.
        /// </summary>
        private void SetProgress(string message, int position)
        {
            ProcArgs.Position = position;
            ProcArgs.Message = message;
        }

        private void MakeExcel()
        {
            SetProgress("Подготовливаем Excel", 20);
            Excel.Application excelApp = null;
            Excel.Workbook wb = null;
            Excel.Worksheet ws = null;
            try
            {
                excelApp = new Excel.ApplicationClass
                {
                    Visible = false,
                    DisplayAlerts = false
                };
                wb = excelApp.Workbooks.Add(Type.Missing);
                ws = (Excel.Worksheet)wb.ActiveSheet;
                ws.Name = "Лист 1";

                SetProgress("Подготавливаем таблицу Excel", 30);
                rowCount = 1;
                // With 9 rows this is 50 / 10 = 5, so GetPosProgress gives 45 after the header and
                // 90 after the last row (rowCount 10). Count() walks Rows here, and SendTable
                // walks it again.
                posForRow = ((double)50) / (excelTable.Rows.Count() + 1);
                // Названия колонок
                for (int column = 1; column <= excelTable.ColumnNames.Length; column++)
                {
                    Excel.Range range = ws.Cells[rowCount, column];
                    range.Value2 = excelTable.ColumnNames[column - 1];
                    range.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter;
                    range.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter;
                }

                SetProgress("Заполняем Excel данными", GetPosProgress(posForRow, rowCount));
                // True means the table wrote its own content, so SendTable, SetFooter and the
                // borders are skipped and rowCount stays 1; widths and saving still run.
                if (!excelTable.TableFilling(SetProgress, ws))
                {
                    SendTable(ws);

                    excelTable.SetFooter(ws);

                    SetProgress("Размечаем границы", 90);
                    // Covers the header and SendTable's rows only, since SetFooter cannot change
                    // rowCount.
                    Excel.Range mrange = ws.get_Range(ws.Cells[1, 1], ws.Cells[rowCount, excelTable.ColumnNames.Length]);
                    mrange.EntireColumn.AutoFit();
                    // Границы таблицы
                    Excel.Borders brs = mrange.Borders;
                    brs.LineStyle = Excel.XlLineStyle.xlContinuous;
                    brs.Weight = 2.0D;
                    ws.Cells.Font.Size = 11;
                    ws.Cells.WrapText = true;
                }
                // Runs after AutoFit so the table's non-zero widths replace the fitted ones.
                SetColumnWidths(ws);

                SetProgress("Создаем и сохраняем документ", 95);
                Directory.CreateDirectory(excelTable.FolderPath);
                string res = Path.Combine(excelTable.FolderPath, excelTable.FileName);
                wb.SaveAs(res, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Excel.XlSaveAsAccessMode.xlExclusive, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
                wb.Close(Type.Missing, Type.Missing, Type.Missing);
                // Nulling after the close and quit keeps the finally block from doing them twice.
                wb = null;
                excelApp.Quit();
                excelApp = null;

                SetProgress("Открываем документ", 100);
                Process.Start(res);

                ProcArgs.State = OBVEVO.Common.CS.Sys.State.EndProcess;
            }
            catch (System.Runtime.InteropServices.COMException ex)
            {
                // Only a COM message containing this code gets an info alert and ErrorProcess;
                // other COM errors are rethrown to Make's catch after the finally block has
                // released Excel.
                if (ex.Message.ToLower().Contains("0x800ac472"))
                {
                    log.Error("Произошла ошибка при генерации Excel из-за отсутствия лицензионного ключа в Microsoft Excel.", ex);
                    OBVEVO.Common.Alert.Info(owner, "Произошла ошибка при генерации Excel из-за отсутствия лицензионного ключа в Microsoft Excel.");
                    ProcArgs.State = OBVEVO.Common.CS.Sys.State.ErrorProcess;
                }
                else
                {
                    log.Error("Произошла ошибка при генерации Excel", ex);
                    throw new Exception("Произошла ошибка при генерации Excel", ex);
                }
            }
            catch (Exception ex)
            {
                log.Error("Произошла ошибка при генерации Excel", ex);
                OBVEVO.Common.Alert.Error("Произошла ошибка при генерации Excel", ex);
                ProcArgs.State = OBVEVO.Common.CS.Sys.State.ErrorProcess;
            }
            finally
            {
                // A workbook or application still referenced here was not released on the normal
                // path, so it is closed without saving and quit, ignoring COM errors.
                ws = null;
                if (wb != null)
                {
                    try { wb.Close(false, Type.Missing, Type.Missing); }
                    catch (System.Runtime.InteropServices.COMException) { }
                }
                wb = null;
                if (excelApp != null)
                {
                    try { excelApp.Quit(); }
                    catch (System.Runtime.InteropServices.COMException) { }
                }
                excelApp = null;
            }
        }

        private void SetColumnWidths(Excel.Worksheet ws)
        {
            for (int i = 0; i < excelTable.ColumnWidth.Length; i++)
            {
                double w = excelTable.ColumnWidth[i];
                // A width of 0 keeps the auto-fitted width.
                if (w != 0)
                    ((Excel.Range)ws.Columns[i + 1]).ColumnWidth = w;
            }
        }

        private void SendTable(Excel.Worksheet ws)
        {
            foreach (IExportExcelRow row in excelTable.Rows)
            {
                // Raised before writing, so the first data row lands on sheet row 2.
                rowCount++;
                for (int j = 1; j <= row.GetExcelRow().Length; j++)
                {
                    object excelRow = row.GetExcelRow()[j - 1];
                    Excel.Range range = ((Excel.Range)ws.Cells[rowCount, j]);
                    // The table gets the first chance at each cell; the default handler writes it
                    // only on false.
                    if (!excelTable.ApplyCellFormatAndSetValue(range, excelRow))
                        ApplyDefaultCellFormatAndSetValue(range, excelRow);
                }
                SetProgress("Заполняем Excel данными", GetPosProgress(posForRow, rowCount));
            }
        }

        /// <summary>
        /// Picks the format by the value's runtime type; date and decimal formats go on the whole
        /// column, so every cell in it shares the last one set.
        /// </summary>
        public static void ApplyDefaultCellFormatAndSetValue(Excel.Range formatRange, object excelRow)
        {
            if (excelRow is DateTime)
            {
                var dateTime = ((DateTime)excelRow);
                formatRange.EntireColumn.NumberFormat = "DD/MM/YYYY";
                formatRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter;
                formatRange.Value = dateTime;
            }
            else if (excelRow is decimal)
            {
                var decimalValue = ((decimal)excelRow);
                formatRange.EntireColumn.NumberFormat = "#,0.00";
                formatRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignRight;
                formatRange.Value = decimalValue;
            }
            else if (excelRow is string)
            {
                var stringValue = excelRow as string;
                formatRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft;
                formatRange.Value = stringValue;
            }
            else
            {
                // Other types, such as int or Guid, are written as ToString text with alignment
                // unchanged.
                formatRange.Value = excelRow.ToString();
            }
        }

        public static int GetPosProgress(double posForRow, int rowCount)
        {
            return 40 + (int)(rowCount * posForRow);
        }

        private void Make()
        {
            try
            {
                SetProgress("Формируем данные", 10);
                // Runs before MakeExcel, so if it throws no Excel instance exists yet; the
                // exception is caught below.
                excelTable.PrepeData();

                MakeExcel();
            }
            catch (Exception ex)
            {
                log.Error("Произошла ошибка при экспорте делопроизводства в Excel", ex);
                OBVEVO.Common.Alert.Error("Произошла ошибка при экспорте делопроизводства в Excel", ex);
                ProcArgs.State = OBVEVO.Common.CS.Sys.State.ErrorProcess;
            }
        }

        public void StartGeneratingProcess()
        {
            Thread thread = new Thread(Make);
            thread.IsBackground = true;
            // State and Count are set before the thread starts, so observers see a started process
            // on a 0–100 scale before the first SetProgress.
            ProcArgs.State = OBVEVO.Common.CS.Sys.State.StartProcess;
            ProcArgs.Count = 100;
            thread.Start();
        }
    }
}
