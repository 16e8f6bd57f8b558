/*
 * Builds an Excel registry of outgoing mail for upload to the Russian Post site. GenerateFile
 * derives a file name, fills an in-memory DataTable through InitializeData and FillData, copies it
 * cell by cell into a hidden Excel instance through COM Interop, saves it, and then offers to show
 * the file in Explorer. The DataTable's first row holds the column names, so the sheet's first row
 * is the header. GetPaymentMethod and GetNotificationType turn enum values into the site's letter
 * codes, and an unsupported value aborts the whole file. Errors are shown to the user rather than
 * thrown, and the finally block shuts Excel down after any failure.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using System.Data;
using System.Windows.Forms;
using OBVEVO.Common;
using System.Diagnostics;
using System.IO;
using System.Globalization;
using log4net;
using Excel = Microsoft.Office.Interop.Excel;

namespace GARTARO.Data.CS.Documents.RussianPostExcel
{
    /// <summary>
    /// Класс, генерирующий реестр, для загрузки на сайт Почты России
    /// </summary>
    public class RussianPostExcelGeneration
    {
        #region Константы

        /// <summary>
        /// These are the registry's column names, and they are also the header text written to the
        /// sheet's first row. The order in which InitializeData adds them fixes the column order.
        /// </summary>
        private const string ADDRESSLINE = "ADDRESSLINE";
        private const string ADRESAT = "ADRESAT";
        private const string MASS = "MASS";
        private const string VALUE = "VALUE";
        private const string MAILTYPE = "MAILTYPE";
        private const string MAILCATEGORY = "MAILCATEGORY";
        private const string INDEXFROM = "INDEXFROM";
        private const string ENVELOPETYPE = "ENVELOPETYPE";
        private const string NOTIFICATIONTYPE = "NOTIFICATIONTYPE";
        private const string PAYMENTMETHOD = "PAYMENTMETHOD";
        private const string COMMENT = "COMMENT";
        private const string NORETURN = "NORETURN";

        #endregion

        #region Методы

        /// <summary>
        /// Failures during the Excel work end in a warning shown to owner rather than an exception
        /// reaching the caller.
        /// </summary>
        public void GenerateFile(IWin32Window owner, System.Collections.Generic.IEnumerable<RussianPostMailInfo> mailInfoList,
            string regNumStr, string caseNumber, string directoryPath)
        {
            int regNum = 0;
            // A numeric regNumStr is padded to at least three digits: "7" becomes "007", "42"
            // becomes "042", and "1234" stays as is. Text that is not an integer is used
            // unchanged.
            if (int.TryParse(regNumStr, out regNum))
            {
                regNumStr = regNum.ToString("00#", System.Globalization.CultureInfo.InvariantCulture);
            }
            // The characters @ , " : ' \ / ? * < > in caseNumber become underscores, so "12/3"
            // yields "12_3", and the date is in dd.MM.yyyy form. A null caseNumber throws here,
            // before Excel is started.
            string fileName = String.Format("{0} реестр исходящей корреспонденции № {1} от {2}.xlsx",
                regNumStr, Regex.Replace(caseNumber, @"[@,\"":'\\///?*<>]", "_"), DateTime.Now.ToString("dd.MM.yyyy"));
            string fullFilePath = Path.Combine(directoryPath, fileName);
            // A file with the same number, case and day is replaced.
            if (File.Exists(fullFilePath))
                File.Delete(fullFilePath);
            // These are declared outside try so the finally block can release whatever was created
            // before a failure.
            Excel.Application app = null;
            Excel.Workbook workBook = null;
            Excel.Worksheet sheet = null;
            try
            {
                app = new Excel.Application();
                // Excel stays hidden and its dialogs are suppressed, so nothing prompts the user
                // during the build.
                app.Visible = false;
                app.DisplayAlerts = false;
                workBook = app.Workbooks.Add(Type.Missing);
                sheet = ((Excel.Worksheet)workBook.ActiveSheet);
                sheet.Name = "Лист 1";
                sheet.Cells.Font.Size = 11;

                // Row 1 receives the DataTable's header row, and three mail items leave rowCount
                // at 4. Excel cells are 1-based while DataRow indexes are 0-based, hence i - 1.
                int rowCount = 0;
                // An unsupported payment method or notice type throws inside FillData and lands in
                // the general catch, so no file is saved.
                DataTable dtData = this.InitializeData();
                this.FillData(dtData, mailInfoList);
                foreach (DataRow dataRow in dtData.Rows)
                {
                    rowCount++;
                    for (int i = 1; i <= dtData.Columns.Count; i++)
                    {
                        sheet.Cells[rowCount, i] = dataRow[i - 1].ToString();
                    }
                }
                // The range runs from A1 to column L of the last row, covering the header and
                // every data row; an empty list gives just the header row. Weight 2 is Excel's
                // thin border.
                Excel.Range range = sheet.get_Range(sheet.Cells[1, 1], sheet.Cells[rowCount, dtData.Columns.Count]);
                range.EntireColumn.AutoFit();
                Excel.Borders border = range.Borders;
                border.LineStyle = Excel.XlLineStyle.xlContinuous;
                border.Weight = 2d;

                Excel.Range range2 = sheet.get_Range(sheet.Cells[1, 1], sheet.Cells[2, dtData.Columns.Count]);

                // Only the path and access mode are given; every other option keeps Excel's
                // defaults.
                workBook.SaveAs(fullFilePath, Type.Missing, Type.Missing,
                                Type.Missing, Type.Missing, Type.Missing,
                                Excel.XlSaveAsAccessMode.xlNoChange,
                                Type.Missing, Type.Missing, Type.Missing, Type.Missing);


                // These objects are closed and set to null here so that, on success, the finally
                // block does not close or quit them a second time.
                workBook.Close(Type.Missing, Type.Missing, Type.Missing);
                workBook = null;
                app.Quit();
                app = null;
                // The folder path goes to the clipboard, as the confirmation message tells the
                // user.
                Clipboard.SetText(directoryPath);
                // When Alert.YesNo returns true, Explorer opens the folder with the new file
                // selected through its /select switch.
                if (Alert.YesNo(owner, this.GetAlertMessage(directoryPath)))
                {
                    var psi = new ProcessStartInfo
                    {
                        FileName = "explorer.exe",
                        Arguments = String.Format("/select, \"{0}\"", fullFilePath)
                    };
                    Process.Start(psi);
                }
            }
            catch (COMException ex)
            {
                // COM failures are logged and shown. A message containing this code gets its own
                // wording, and any other COM error shows the exception text.
                if (ex.Message.ToLower().Contains("0x800ac472"))
                {
                    log.Error("Произошла ошибка при генерации Excel из-за отсутствия лицензионного ключа в Microsoft Excel.", ex);
                    Alert.Warning(owner, "Произошла ошибка при генерации Excel из-за отсутствия лицензионного ключа в Microsoft Excel.");
                }
                else
                {
                    log.Error("Произошла ошибка при генерации Excel документа для создания отправления на сайте Почты россии.", ex);
                    Alert.Warning(owner, $"Произошла ошибка при генерации Excel: \"{ex.Message}\".");
                }
            }
            catch (Exception ex)
            {
                // Non-COM exceptions, including the NotSupportedException from the code mappers,
                // are shown but not logged.
                Alert.Warning(owner, $"Произошла ошибка при генерации Excel: \"{ex.Message}\".");
            }
            finally
            {
                // After a failure the workbook is closed unsaved and Excel quit, so no hidden Excel
                // process is left running.
                sheet = null;
                if (workBook != null)
                {
                    // A COMException from Close is ignored so the Quit step below still runs.
                    try { workBook.Close(false, Type.Missing, Type.Missing); }
                    catch (COMException) { }
                }
                workBook = null;
                if (app != null)
                {
                    try { app.Quit(); }
                    catch (COMException) { }
                }
                app = null;
            }
        }

        /// <summary>
        /// Builds the prompt: the save folder, a note that the path was copied, a blank line, then
        /// the question.
        /// </summary>
        private string GetAlertMessage(string directoryPath)
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendFormat("Файл успешно сохранён в: {0}", directoryPath).AppendLine();
            sb.AppendLine("Путь скопирован в буфер обмена.").AppendLine();
            sb.Append("Открыть папку с файлом?");
            return sb.ToString();
        }

        /// <summary>
        /// Creates twelve string columns and adds, as the first row, a header whose cells repeat
        /// the column names; FillData appends its rows after it.
        /// </summary>
        private DataTable InitializeData()
        {
            DataTable dtResult = new DataTable();
            dtResult.Columns.Add(ADDRESSLINE, typeof(string));
            dtResult.Columns.Add(ADRESAT, typeof(string));
            dtResult.Columns.Add(MASS, typeof(string));
            dtResult.Columns.Add(VALUE, typeof(string));
            dtResult.Columns.Add(MAILTYPE, typeof(string));
            dtResult.Columns.Add(MAILCATEGORY, typeof(string));
            dtResult.Columns.Add(INDEXFROM, typeof(string));
            dtResult.Columns.Add(ENVELOPETYPE, typeof(string));
            dtResult.Columns.Add(NOTIFICATIONTYPE, typeof(string));
            dtResult.Columns.Add(PAYMENTMETHOD, typeof(string));
            dtResult.Columns.Add(COMMENT, typeof(string));
            dtResult.Columns.Add(NORETURN, typeof(string));

            DataRow headerRow = dtResult.NewRow();
            foreach (DataColumn dc in dtResult.Columns)
            {
                headerRow[dc.ColumnName] = dc.ColumnName;
            }
            dtResult.Rows.Add(headerRow);
            return dtResult;
        }

        /// <summary>
        /// Adds one row per item in enumeration order. Decimals use the format 0.00## with
        /// invariant culture: 12 gives "12.00", 0.5 gives "0.50" and 1.23456 gives "1.2346", always
        /// with a period as separator.
        /// </summary>
        private void FillData(DataTable dtResult, IEnumerable<RussianPostMailInfo> mailInfoList)
        {
            foreach (var mailInfo in mailInfoList)
            {
                DataRow row = dtResult.NewRow();
                row[ADDRESSLINE] = mailInfo.RecepientAddress;
                row[ADRESAT] = mailInfo.Recepient;
                row[MASS] = mailInfo.Weight.ToString(@"0.00##", CultureInfo.InvariantCulture);
                row[VALUE] = mailInfo.DeclaredAmount.ToString(@"0.00##", CultureInfo.InvariantCulture);
                // The enum's numeric value is written, not its name.
                row[MAILTYPE] = ((int)mailInfo.MailType).ToString();
                // A simple category is written as "0" and NORETURN below as "1"; an unset flag
                // leaves the cell empty.
                row[MAILCATEGORY] = mailInfo.IsSimpleCategory ? "0" : "";
                row[INDEXFROM] = mailInfo.ShippingPointIndex;
                row[ENVELOPETYPE] = mailInfo.EnvelopeType;
                row[NOTIFICATIONTYPE] = this.GetNotificationType(mailInfo.NotificationType);
                row[PAYMENTMETHOD] = this.GetPaymentMethod(mailInfo.PaymentMethod);
                row[COMMENT] = mailInfo.Comment;
                row[NORETURN] = mailInfo.IsNoReturn ? "1" : "";
                dtResult.Rows.Add(row);
            }
        }

        /// <summary>
        /// Maps each of the four supported methods to a one-letter code; any other value throws
        /// NotSupportedException, which aborts GenerateFile.
        /// </summary>
        private string GetPaymentMethod(RussianPostPaymentMethods paymentMethod)
        {
            switch (paymentMethod)
            {
                case RussianPostPaymentMethods.Stamp:
                    return "S";
                case RussianPostPaymentMethods.Franking:
                    return "F";
                case RussianPostPaymentMethods.OnlinePaymentMark:
                    return "O";
                case RussianPostPaymentMethods.Cashless:
                    return "C";
                default:
                    throw new NotSupportedException("Данные способ оплаты не поддерживается");
            }
        }

        /// <summary>
        /// WithoutNotice maps to an empty cell and each of the four notice kinds to one letter; any
        /// other value throws, as in GetPaymentMethod.
        /// </summary>
        private string GetNotificationType(RussianPostNotificationTypes notificationType)
        {
            switch (notificationType)
            {
                case RussianPostNotificationTypes.WithoutNotice:
                    return "";
                case RussianPostNotificationTypes.SimpleNotice:
                    return "S";
                case RussianPostNotificationTypes.OrderedNotice:
                    return "O";
                case RussianPostNotificationTypes.ElectronicNotice:
                    return "E";
                case RussianPostNotificationTypes.UzeuvNotice:
                    return "U";
                default:
                    throw new NotSupportedException("Данный тип уведомления не поддерживается.");
            }
        }

        #endregion

        /// <summary>
        /// Used only in the COM exception handler.
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(typeof(RussianPostExcelGeneration));
    }
}
