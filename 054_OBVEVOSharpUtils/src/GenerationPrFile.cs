/*
 * Writes a list of string rows into a new Excel workbook through COM automation and saves it under
 * a name built from a registration number, a case number and today's date. GenerationFile drives
 * the whole flow. It pads the number, replaces characters such as @ , " : ' \ / ? * < > in the
 * case number with underscores, and removes any older file at that path. It then asks
 * ExportToExcel to turn the rows into a DataTable, whose cells it copies one by one onto the
 * sheet. After formatting and saving it quits Excel, offers to open the folder in Explorer and
 * puts the folder path on the clipboard.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using System.Runtime.InteropServices;

namespace OBVEVO.SharpUtils
{
    public class GenerationPrFile
    {
        /// <summary>
        /// The owner window parents only the error message box, not the success dialog.
        /// </summary>
        public static void GenerationFile(IWin32Window owner, List<string[]> rowsText, string regNumStr, string caseNumber, string directoryPath)
        {
            // Добавляем "00" или "0" если рег. номер меньше 10 и 100 соответственно
            int regNumInt;
            if (int.TryParse(regNumStr, out regNumInt))
            {
                regNumStr = regNumInt.ToString();
                // Padding applies only when regNumStr parses as an integer, so "7" becomes "007",
                // "42" becomes "042", "123" stays as is, and "0007" is reformatted to "007". A
                // string that does not parse is used unchanged.
                if (regNumInt < 10)
                    regNumStr = "00" + regNumStr;
                else if (regNumInt < 100)
                    regNumStr = "0" + regNumStr;
            }

            // Имя для Excel-файла
            string fileExcelName = String.Format("{0} реестр исходящей корреспонденции № {1} от {2}.xlsx", regNumStr, Regex.Replace(caseNumber, "[@,\":'\\\\///?*<>]", "_"), DateTime.Now.ToString("dd.MM.yyyy"));

            // Путь для записи Excel-файла
            string filePath = Path.Combine(directoryPath, fileExcelName);

            // Проверяем существует ли файл, если да, то удаляем
            if (File.Exists(filePath))
            {
                // The name repeats for the same number, case and day, so a second export on the
                // same day replaces the first. This step runs outside the try block, so a failure
                // to delete, for example while the file is open, reaches the caller instead of the
                // message box.
                File.Delete(filePath);
            }

            Microsoft.Office.Interop.Excel.Application excelApp = null;
            Microsoft.Office.Interop.Excel.Workbook excelWorkbook = null;
            Microsoft.Office.Interop.Excel.Worksheet excelWorksheet = null;
            try
            {
                // Creates the COM object registered under this CLSID and casts it to the Excel
                // Application interface; any failure here goes to the catch block.
                excelApp = (Microsoft.Office.Interop.Excel.Application)Activator.CreateInstance(
                             Marshal.GetTypeFromCLSID(new Guid("00024500-0000-0000-C000-000000000046")));

                // Скрываем интерфейс Excel
                excelApp.Visible = false;
                // Отключаем вывод сообщений
                excelApp.DisplayAlerts = false;

                // Type.Missing lets Excel use its default template, and the new workbook's active
                // sheet is the one that gets filled.
                excelWorkbook = excelApp.Workbooks.Add(Type.Missing);
                excelWorksheet = (Microsoft.Office.Interop.Excel.Worksheet)excelWorkbook.ActiveSheet;
                excelWorksheet.Name = "Лист 1";
                excelWorksheet.Cells.Font.Size = 11;

                // Номер сроки
                int rowCount = 0;
                // Создаем таблицу
                DataTable dataTable = ExportToExcel(rowsText);
                // No header row is written: list item n lands in sheet row n, and its 19 values go
                // to columns 1 to 19 as text, one COM call per cell.
                foreach (System.Data.DataRow row in dataTable.Rows)
                {
                    // Увеличиваем номер на 1
                    rowCount += 1;
                    for (int i = 1; i <= dataTable.Columns.Count; i++)
                    {
                        // Записываем данные из таблицы
                        excelWorksheet.Cells[rowCount, i] = row[i - 1].ToString();
                    }
                }

                // Выделяем таблицу
                Microsoft.Office.Interop.Excel.Range excelCellrange = excelWorksheet.Range[excelWorksheet.Cells[1, 1], excelWorksheet.Cells[rowCount, dataTable.Columns.Count]];
                // Автоподбор ширины ячеек в соответствии с содержимым
                excelCellrange.EntireColumn.AutoFit();
                // Устанавливаем границы
                Microsoft.Office.Interop.Excel.Borders excelBorders = excelCellrange.Borders;
                // The border style and weight cover every cell of the filled block, from A1 to the
                // last written row and column.
                excelBorders.LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous;
                excelBorders.Weight = 2d;
                // Выделяем первые строки таблицы
                Microsoft.Office.Interop.Excel.Range excelHeaderRange = excelWorksheet.Range[excelWorksheet.Cells[1, 1], excelWorksheet.Cells[2, dataTable.Columns.Count]];

                // Saves to the full path with default format options; xlNoChange leaves the access
                // mode as it is.
                excelWorkbook.SaveAs(filePath, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Microsoft.Office.Interop.Excel.XlSaveAsAccessMode.xlNoChange, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
                excelWorkbook.Close(Type.Missing, Type.Missing, Type.Missing);
                // Excel quits before the dialog is shown, so the user is asked only after the file
                // is saved and closed.
                excelApp.Quit();

                // Выводим сообщение о успешной записи
                DialogResult dialogResult = MessageBox.Show("Файл успешно сохранён в: " + directoryPath + "\r\nПуть скопирован в буфер обмена.\r\n\r\nОткрыть папку с файлом?", "", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                if (dialogResult == DialogResult.Yes)
                {
                    // Открыть папку с файлом
                    Process.Start(new ProcessStartInfo
                    { 
                        FileName = "explorer.exe", 
                        Arguments = $"/select, \"{filePath}\"" 
                    });
                }
                // Runs only after the dialog is answered and Explorer, if chosen, has been
                // started, and it copies the folder path, not the file path.
                Clipboard.SetText(directoryPath);
            }
            catch (Exception ex)
            {
                MessageBox.Show(owner, ex.Message);
            }
            finally
            {
                // Only the local references are cleared here, on success and on failure alike.
                excelWorksheet = null;
                excelWorkbook = null;
                excelApp = null;
            }
        }

        /// <summary>
        /// Builds a table with 19 text columns. The column names stay in the table and are not
        /// written to the sheet.
        /// </summary>
        public static System.Data.DataTable ExportToExcel(List<string[]> rowsText)
        {
            System.Data.DataTable dataTable = new System.Data.DataTable();

            // Устанавливаем типы столбцов
            dataTable.Columns.Add("ADDRESSLINE", typeof(string));
            dataTable.Columns.Add("ADRESAT", typeof(string));
            dataTable.Columns.Add("MASS", typeof(string));
            dataTable.Columns.Add("VALUE", typeof(string));
            dataTable.Columns.Add("PAYMENT", typeof(string));
            dataTable.Columns.Add("TELADDRESS", typeof(string));
            dataTable.Columns.Add("MAILTYPE", typeof(string));
            dataTable.Columns.Add("MAILCATEGORY", typeof(string));
            dataTable.Columns.Add("INDEXFROM", typeof(string));
            dataTable.Columns.Add("VLENGTH, VWIDTH, VHEIGHT", typeof(string));
            dataTable.Columns.Add("FRAGILE", typeof(string));
            dataTable.Columns.Add("ENVELOPETYPE", typeof(string));
            dataTable.Columns.Add("NOTIFICATIONTYPE", typeof(string));
            dataTable.Columns.Add("COURIER", typeof(string));
            dataTable.Columns.Add("SMSNOTICERECIPIENT", typeof(string));
            dataTable.Columns.Add("WOMAILRANK", typeof(string));
            dataTable.Columns.Add("PAYMENTMETHOD", typeof(string));
            dataTable.Columns.Add("NOTICEPAYMENTMETHOD", typeof(string));
            dataTable.Columns.Add("COMPLETENESSCHECKING", typeof(string));
            
            foreach (var str in rowsText)
            {
                // Takes exactly the first 19 elements of each array. A shorter array throws
                // IndexOutOfRangeException, and any extra elements are ignored.
                dataTable.Rows.Add(
                    str[0], str[1], str[2], str[3], str[4], str[5], str[6], str[7], str[8], str[9], str[10], str[11], str[12], str[13], str[14], str[15], str[16], str[17], str[18]
                    );
            }

            return dataTable;
        }

        /// <summary>
        /// Holds the 21 column letters A through U.
        /// </summary>
        public static string[] worksheetCellName = { "A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", "N", "O", "P", "Q", "R", "S", "T", "U" };
    }
}
