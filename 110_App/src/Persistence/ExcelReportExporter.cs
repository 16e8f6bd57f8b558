/*
 * Exports postal items to a new Excel workbook through COM automation and offers to open the
 * result. The file is named after the appeal number, the debtor and the current time.
 * ExportToExcel builds a DataTable with CreateTable, whose first row repeats the column names, and
 * fills it with one row per PostalItem in FillTable. It copies every row cell by cell into the
 * first worksheet, then formats, saves and quits Excel. GetPaymentMethodText and GetCategoryText
 * turn enum values into cell text and throw NotSupportedException for other values; this surfaces
 * through the general catch as a warning.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using AmaCore;
using App.Data5;
using App.Resources;
using log4net;

namespace Persistence
{
    public class ExcelReportExporter
    {
        private const string AddressLineColumn = "ADDRESSLINE";

        private const string Recepient = "ADRESAT";

        private const string MassColumn = "MASS";

        private const string TrekNomerColumn = "VALUE";

        private const string MailType = "MAILTYPE";

        private const string Category = "MAILCATEGORY";

        private const string IndexFrom = "INDEXFROM";

        private const string EnvelopeType = "ENVELOPETYPE";

        private const string NotificationType = "NOTIFICATIONTYPE";

        private const string PaymentMethod = "PAYMENTMETHOD";

        private const string CommentColumn = "COMMENT";

        private const string NoReturnColumn = "NORETURN";

        private static ILog Logger = LogManager.GetLogger(typeof(ExcelReportExporter));

        public void ExportToExcel(IWin32Window parent, IEnumerable<PostalItem> addressListRecords, string appealNumber, string debtorName, string directory)
        {
            // When appealNumber parses as an int, it is re-rendered with the format
            // StringTable.CZY() in the invariant culture. Otherwise the text is used unchanged.
            var validArbitrationAppealNumber = 0;

            if (int.TryParse(appealNumber, out validArbitrationAppealNumber))
            {
                appealNumber = validArbitrationAppealNumber.ToString(StringTable.CZY(), CultureInfo.InvariantCulture);
            }

            // Parts of the debtor name that match the StringTable.BNe() pattern are replaced with
            // StringTable.x(). The cleaned name goes into the file name together with the current
            // local time, formatted by StringTable.ci().
            var fileName = string.Format(
                StringTable.CZy(),
                appealNumber,
                Regex.Replace(debtorName, StringTable.BNe(), StringTable.x()),
                DateTime.Now.ToString(StringTable.ci()));

            var path = Path.Combine(directory, fileName);

            // Если в каталоге имеется одноименный файл, то сначала его удаляем
            if (File.Exists(path))
                File.Delete(path);

            Excel.Application excelApp = null;
            Excel.Workbook workbook = null;
            Excel.Worksheet sheet = null;
            try
            {
                // Excel runs hidden with alerts disabled, so no Excel dialog waits for input
                // during the export.
                excelApp = new Excel.ApplicationClass { Visible = false, DisplayAlerts = false };

                workbook = excelApp.Workbooks.Add(Type.Missing);

                sheet = (Excel.Worksheet)workbook.ActiveSheet;
                sheet.Name = StringTable.BmY();
                sheet.Cells.Font.Size = 11;

                var rowCount = 0;
                var dataTable = this.CreateTable();
                this.FillTable(dataTable, addressListRecords);

                // The header row from CreateTable is written too, so it lands in sheet row 1 and
                // the records start at row 2. Excel columns are 1-based, hence row[i - 1].
                foreach (System.Data.DataRow row in dataTable.Rows)
                {
                    ++rowCount;
                    for (var i = 1; i <= dataTable.Columns.Count; i++)
                    {
                        sheet.Cells[rowCount, i] = row[i - 1].ToString();
                    }
                }

                // rowCount is at least 1 because of the header row, so the range is valid even
                // with no records. With 3 records it spans rows 1–4 across all 12 columns.
                var range = sheet.Range[sheet.Cells[1, 1], sheet.Cells[rowCount, dataTable.Columns.Count]];
                range.EntireColumn.AutoFit();

                var borders = range.Borders;
                borders.LineStyle = Excel.XlLineStyle.xlContinuous;
                borders.Weight = 2d;

                _ = sheet.Range[sheet.Cells[1, 1], sheet.Cells[2, dataTable.Columns.Count]];

                // Excel is closed and quit after saving and before the user is asked anything.
                workbook.SaveAs(path, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Excel.XlSaveAsAccessMode.xlNoChange, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
                workbook.Close(Type.Missing, Type.Missing, Type.Missing);
                excelApp.Quit();

                // The directory text is put on the clipboard. The user may then choose to launch
                // StringTable.BNG() with the file path inserted into StringTable.BNg().
                Clipboard.SetText(directory);

                if (MessageDisplay.ConfirmYesNo(parent, BuildOpenFolderMessage(directory)))
                {
                    Process.Start(new ProcessStartInfo { FileName = StringTable.BNG(), Arguments = string.Format(StringTable.BNg(), path) });
                }
            }
            catch (System.Runtime.InteropServices.COMException exc)
            {
                // COM errors whose lower-cased message contains StringTable.CZZ() get a fixed
                // warning, while other COM errors show their own message. Both kinds are logged.
                if (exc.Message.ToLower().Contains(StringTable.CZZ()))
                {
                    Logger.Error(StringTable.CZz(), exc);
                    MessageDisplay.ShowWarning(parent, StringTable.CZz());
                }
                else
                {
                    Logger.Error(StringTable.CzA(), exc);
                    MessageDisplay.ShowWarning(parent, string.Format(StringTable.Cza(), exc.Message));
                }
            }
            catch (Exception exc)
            {
                // Non-COM failures, such as NotSupportedException from the text mappers, are shown
                // to the user but not logged.
                MessageDisplay.ShowWarning(parent, string.Format(StringTable.Cza(), exc.Message));
            }
            finally
            {
                // Only the local references to the COM objects are cleared here.
                sheet = null;
                workbook = null;
                excelApp = null;
            }
        }

        /// <summary>
        /// Builds the open-folder prompt: the path formatted into StringTable.CzB(), followed by
        /// two fixed lines from StringTable.
        /// </summary>
        private string BuildOpenFolderMessage(string path)
        {
            var message = new System.Text.StringBuilder();
            message.AppendFormat(StringTable.CzB(), path).AppendLine();
            message.AppendLine(StringTable.Czb()).AppendLine();
            message.Append(StringTable.CzC());

            return message.ToString();
        }

        /// <summary>
        /// Creates twelve string columns named by StringTable. The first row stores each column's
        /// name as its value, so the header is exported like a data row. FillTable must use the
        /// same names as keys.
        /// </summary>
        private System.Data.DataTable CreateTable()
        {
            var dataTable = new System.Data.DataTable();
            _ = dataTable.Columns.Add(StringTable.Czc(), typeof(string));
            _ = dataTable.Columns.Add(StringTable.CzD(), typeof(string));
            _ = dataTable.Columns.Add(StringTable.Czd(), typeof(string));
            _ = dataTable.Columns.Add(StringTable.CzE(), typeof(string));
            _ = dataTable.Columns.Add(StringTable.Cze(), typeof(string));
            _ = dataTable.Columns.Add(StringTable.CzF(), typeof(string));
            _ = dataTable.Columns.Add(StringTable.Czf(), typeof(string));
            _ = dataTable.Columns.Add(StringTable.CzG(), typeof(string));
            _ = dataTable.Columns.Add(StringTable.Czg(), typeof(string));
            _ = dataTable.Columns.Add(StringTable.CzH(), typeof(string));
            _ = dataTable.Columns.Add(StringTable.Czh(), typeof(string));
            _ = dataTable.Columns.Add(StringTable.CzI(), typeof(string));

            var row = dataTable.NewRow();
            foreach (System.Data.DataColumn column in dataTable.Columns)
            {
                row[column.ColumnName] = column.ColumnName;
            }

            dataTable.Rows.Add(row);

            return dataTable;
        }

        /// <summary>
        /// Each record becomes one row, keyed by the same column names. Mass and Value use
        /// StringTable.Czi() in the invariant culture, and MailType is written as its numeric
        /// value.
        /// </summary>
        private void FillTable(System.Data.DataTable dataTable, IEnumerable<PostalItem> addressList)
        {
            foreach (var record in addressList)
            {
                var row = dataTable.NewRow();
                row[StringTable.Czc()] = record.Recipient;
                row[StringTable.CzD()] = record.Address;
                row[StringTable.Czd()] = record.Mass.ToString(StringTable.Czi(), CultureInfo.InvariantCulture);
                row[StringTable.CzE()] = record.Value.ToString(StringTable.Czi(), CultureInfo.InvariantCulture);
                row[StringTable.Cze()] = ((int)record.MailType).ToString();
                // IsRegistered and NoReturn write a fixed StringTable text when true and
                // StringTable.ao() when false.
                row[StringTable.CzF()] = record.IsRegistered ? StringTable.LocalText511() : StringTable.ao();
                row[StringTable.Czf()] = record.EnvelopeType;
                row[StringTable.CzG()] = record.NotificationText;
                // MailCategory is rendered by GetPaymentMethodText and NotificationType by
                // GetCategoryText. An unmapped value throws and stops the whole export.
                row[StringTable.Czg()] = this.GetPaymentMethodText(record.MailCategory);
                row[StringTable.CzH()] = this.GetCategoryText(record.NotificationType);
                row[StringTable.Czh()] = record.IndexFrom;
                row[StringTable.CzI()] = record.NoReturn == true ? StringTable.aGo() : StringTable.ao();

                dataTable.Rows.Add(row);
            }
        }

        /// <summary>
        /// Four Column2 values have text. First and B share their strings with ExcelStatus.a and
        /// ExcelStatus.Saving in GetPaymentMethodText.
        /// </summary>
        private string GetCategoryText(Column2 category)
        {
            switch (category)
            {
                case Column2.First:
                    return StringTable.CzJ();
                case Column2.Second:
                    return StringTable.CachedString1033();
                case Column2.B:
                    return StringTable.Czj();
                case Column2.Fourth:
                    return StringTable.CachedString963();
                default:
                    throw new NotSupportedException(StringTable.CzK());
            }
        }

        /// <summary>
        /// ExcelStatus.Idle maps to StringTable.ao(), the same text used for false flags. Any value
        /// beyond the five listed cases throws.
        /// </summary>
        private string GetPaymentMethodText(ExcelStatus paymentMethod)
        {
            switch (paymentMethod)
            {
                case ExcelStatus.Idle:
                    return StringTable.ao();
                case ExcelStatus.a:
                    return StringTable.CzJ();
                case ExcelStatus.Saving:
                    return StringTable.Czj();
                case ExcelStatus.Saved:
                    return StringTable.Uy();
                case ExcelStatus.Failed:
                    return StringTable.Czk();
                default:
                    throw new NotSupportedException(StringTable.CzL());
            }
        }
    }
}
