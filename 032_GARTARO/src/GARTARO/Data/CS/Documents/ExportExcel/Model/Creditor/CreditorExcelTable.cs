/*
 * Builds a creditor list spreadsheet through Excel interop. The constructor takes a procedure id
 * and creditor models. PrepeData keeps one model per ContactId, orders them by Number and stores
 * them in Rows, and TableFilling then writes one worksheet row per creditor under the header row.
 * The two Convert helpers turn empty text and default dates into the shared "not enough data"
 * phrase, and passport and birthday cells are filled only for physical persons. FileName and
 * FolderPath are computed on first read and cached, and PrepeData has to run before TableFilling,
 * which reads Rows.
 */
using System;
using OBVEVO.Data.CS;
using System.Collections.Generic;
using static OBVEVO.Data.ContactDS;
using OBVEVO.Data.BO;
using System.Linq;
using System.Text;

namespace GARTARO.Data.CS.Documents.ExportExcel.Model.Creditor
{

    public class CreditorExcelTable : IExportExcelTable
    {
        public string FileName
        {
            get
            {
                // The tick count makes the name differ between instances created at different
                // moments; the name is then cached, so every later read on the same instance
                // returns the same file name.
                if (string.IsNullOrEmpty(this.fileName))
                    this.fileName = string.Format("Список_кредиторов_{0}.xlsx", DateTime.Now.Ticks);

                return this.fileName;
            }
        }

        private string fileName = string.Empty;

        /// <summary>
        /// Thirteen headers whose order matches the order in which TableFilling writes cells;
        /// columnWidth below holds one width per header at the same index.
        /// </summary>
        private static readonly string[] columnNames = new[] { "№", "Кредитор", "№ Кредитора", "Дата включения в реестр", "ИНН", "ОГРН/ОГРНИП", "Дата рождения", "Паспортные данные", "Банковские реквизиты", "Адрес регистрации", "Адрес для почтовых уведомлений", "Контактный телефон, e-mail", "Руководитель" };
        public string[] ColumnNames { get { return CreditorExcelTable.columnNames; } }

        /// <summary>
        /// Widths line up index for index with columnNames, so adding a column means adding to both
        /// arrays and adding a matching block in TableFilling.
        /// </summary>
        private static readonly double[] columnWidth = new double[] { 5, 50, 10, 15, 15, 15, 15, 25, 25, 40, 40, 35, 40 };
        public double[] ColumnWidth { get { return CreditorExcelTable.columnWidth; } }
        private readonly Guid manProcId;
        /// <summary>
        /// Кредиторы
        /// </summary>
        private readonly IEnumerable<CreditorRowExcelModel> creditors;

        /// <summary>
        /// Shared placeholder written in place of empty strings, default dates and passport data
        /// that is missing entirely.
        /// </summary>
        private const string notEnoughData = "Не хватает данных";

        /// <summary>
        /// Строки
        /// </summary>
        public IEnumerable<IExportExcelRow> Rows { get => rows; set => rows = value; }
        private IEnumerable<IExportExcelRow> rows;

        public string FolderPath
        {
            get
            {
                if (!string.IsNullOrEmpty(this.folderPath))
                    return this.folderPath;

                // Built from the procedure folder for manProcId plus a fixed subfolder on first
                // read, stored in folderPath and returned by the same assignment expression; later
                // reads return the cached path.
                return this.folderPath = System.IO.Path.Combine(FileStorageBO.GetProcedureFolderPath(manProcId), "Реестр кредиторов");
            }
        }
        private string folderPath;

        /// <summary>
        /// Only stores its arguments; the creditors sequence is not enumerated until PrepeData
        /// runs.
        /// </summary>
        public CreditorExcelTable(Guid manProcId, IEnumerable<CreditorRowExcelModel> creditors)
        {
            this.manProcId = manProcId;
            this.creditors = creditors;
        }

        public bool ApplyCellFormatAndSetValue(Microsoft.Office.Interop.Excel.Range formatRange, object excelRow)
        {
            return false;
        }

        /// <summary>
        /// Keeps the first model seen for each ContactId and drops later duplicates, then sorts the
        /// rest by Number; models for contacts A, B, A with numbers 3, 1, 2 yield B (1) and then A
        /// (3), because the second A is dropped.
        /// </summary>
        public void PrepeData()
        {
            Dictionary<Guid, CreditorRowExcelModel> dicCreds = new Dictionary<Guid, CreditorRowExcelModel>();
            foreach (var item in this.creditors)
            {
                if (!dicCreds.ContainsKey(item.ContactId))
                    dicCreds.Add(item.ContactId, item);
            }

            // OrderBy is deferred, so the sort runs when TableFilling enumerates Rows.
            this.Rows = dicCreds.Select(x => x.Value).OrderBy(x => x.Number);
        }

        /// <summary>
        /// Writes nothing, because this table has no totals row.
        /// </summary>
        public void SetFooter(Microsoft.Office.Interop.Excel.Worksheet workSheet)
        {
        }

        /// <summary>
        /// Requires Rows to be filled, which PrepeData does. Each row is cast to
        /// CreditorRowExcelModel, so any other IExportExcelRow type would throw
        /// InvalidCastException. The method always returns true.
        /// </summary>
        public bool TableFilling(Action<string, int> TraceProgress, Microsoft.Office.Interop.Excel.Worksheet workSheet)
        {
            // Row 1 holds the headers, so only that row is made bold, across all thirteen columns.
            workSheet.Range[workSheet.Cells[1, 1], workSheet.Cells[1, CreditorExcelTable.columnNames.Length]].Font.Bold = true;

            // Starts at the header row and is incremented before each write, so the first creditor
            // lands on row 2; after the loop it holds the last written row.
            var currentRowPos = 1;

            foreach (CreditorRowExcelModel excelRow in this.Rows)
            {
                // Column cursor: each block below writes one cell and then advances it, so the
                // order of the blocks must match columnNames.
                int col = 1;
                currentRowPos++;

                var rangeNumber = workSheet.Range[workSheet.Cells[currentRowPos, col], workSheet.Cells[currentRowPos, col]];
                rangeNumber.Merge();
                rangeNumber.VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignBottom;
                rangeNumber.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignRight;
                // A running ordinal rather than the creditor's own number: row 2 shows 1 and row 3
                // shows 2.
                rangeNumber.Value = currentRowPos - 1;

                col++;

                var rangeName = workSheet.Range[workSheet.Cells[currentRowPos, col], workSheet.Cells[currentRowPos, col]];
                rangeName.Merge();
                rangeName.VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignBottom;
                rangeName.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft;
                rangeName.Value = excelRow.Name;

                col++;

                var rangeClaimNumber = workSheet.Range[workSheet.Cells[currentRowPos, col], workSheet.Cells[currentRowPos, col]];
                rangeClaimNumber.Merge();
                rangeClaimNumber.VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignBottom;
                rangeClaimNumber.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignRight;
                // The creditor's Number, which is also the sort key set by PrepeData.
                rangeClaimNumber.Value = excelRow.Number;

                col++;

                var rangeClaimDate = workSheet.Range[workSheet.Cells[currentRowPos, col], workSheet.Cells[currentRowPos, col]];
                rangeClaimDate.Merge();
                // The date format is applied to the whole column again on every row, but the value
                // written is a string from ConvertTypeAndSetDeafultNotation: either a short date
                // or the placeholder.
                rangeClaimDate.EntireColumn.NumberFormat = "DD/MM/YYYY";
                rangeClaimDate.VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignBottom;
                rangeClaimDate.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft;
                rangeClaimDate.Value = this.ConvertTypeAndSetDeafultNotation(excelRow.DateIn);

                col++;

                var rangeINN = workSheet.Range[workSheet.Cells[currentRowPos, col], workSheet.Cells[currentRowPos, col]];
                rangeINN.Merge();
                // Text format keeps long identifiers as typed instead of letting Excel turn them
                // into numbers.
                rangeINN.EntireColumn.NumberFormat = "@";
                rangeINN.VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignBottom;
                rangeINN.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft;
                rangeINN.Value = this.ConvertStringOrSetDefaultNotation(excelRow.INN);

                col++;

                var rangeOGRN = workSheet.Range[workSheet.Cells[currentRowPos, col], workSheet.Cells[currentRowPos, col]];
                rangeOGRN.Merge();
                rangeOGRN.EntireColumn.NumberFormat = "@";
                rangeOGRN.VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignBottom;
                rangeOGRN.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft;
                rangeOGRN.Value = this.ConvertStringOrSetDefaultNotation(excelRow.OGRN);

                col++;

                var rangeBirthday = workSheet.Range[workSheet.Cells[currentRowPos, col], workSheet.Cells[currentRowPos, col]];
                rangeBirthday.Merge();
                rangeBirthday.EntireColumn.NumberFormat = "DD/MM/YYYY";
                rangeBirthday.VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignBottom;
                rangeBirthday.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignRight;
                // Legal entities get an empty cell instead of the placeholder, while a physical
                // person with a default birthday gets the placeholder.
                rangeBirthday.Value = excelRow.IsPhysical ? this.ConvertTypeAndSetDeafultNotation(excelRow.Birthday) : string.Empty;

                col++;

                var rangePassport = workSheet.Range[workSheet.Cells[currentRowPos, col], workSheet.Cells[currentRowPos, col]];
                rangePassport.Merge();
                rangePassport.VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignBottom;
                rangePassport.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft;
                // Same split as the birthday: empty for legal entities, and for physical persons
                // the text or placeholder from GetCreditorPassport.
                rangePassport.Value = excelRow.IsPhysical ? GetCreditorPassport(excelRow) : string.Empty;

                col++;

                var rangeBankDetails = workSheet.Range[workSheet.Cells[currentRowPos, col], workSheet.Cells[currentRowPos, col]];
                rangeBankDetails.Merge();
                rangeBankDetails.VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignBottom;
                rangeBankDetails.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft;
                rangeBankDetails.Value = this.ConvertStringOrSetDefaultNotation(excelRow.BankDetails);

                col++;

                var rangeReg = workSheet.Range[workSheet.Cells[currentRowPos, col], workSheet.Cells[currentRowPos, col]];
                rangeReg.Merge();
                rangeReg.VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignBottom;
                rangeReg.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft;
                rangeReg.Value = this.ConvertStringOrSetDefaultNotation(excelRow.RegistrationAddres);

                col++;

                var rangeMail = workSheet.Range[workSheet.Cells[currentRowPos, col], workSheet.Cells[currentRowPos, col]];
                rangeMail.Merge();
                rangeMail.VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignBottom;
                rangeMail.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft;
                rangeMail.Value = this.ConvertStringOrSetDefaultNotation(excelRow.MailAddres);

                col++;

                var rangePhone = workSheet.Range[workSheet.Cells[currentRowPos, col], workSheet.Cells[currentRowPos, col]];
                rangePhone.Merge();
                rangePhone.VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignBottom;
                rangePhone.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft;
                // Unlike the other text columns, a missing phone and email give an empty cell
                // rather than the placeholder.
                rangePhone.Value = this.GetContactPhoneAndEmail(excelRow);

                col++;

                var rangeDirector = workSheet.Range[workSheet.Cells[currentRowPos, col], workSheet.Cells[currentRowPos, col]];
                rangeDirector.Merge();
                rangeDirector.VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignBottom;
                rangeDirector.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft;
                // Written as is, with no placeholder for an empty value.
                rangeDirector.Value = excelRow.Director;
            }

            // Progress jumps straight to 90, because no per-row progress is reported in this
            // table.
            TraceProgress.Invoke("Размечаем границы", 90);
            // Covers the header and every creditor row; with no creditors currentRowPos is still
            // 1, so only the header row gets AutoFit and borders.
            var range = workSheet.Range[workSheet.Cells[1, 1], workSheet.Cells[currentRowPos, CreditorExcelTable.columnNames.Length]];
            range.EntireColumn.AutoFit();
            var range2 = range.Borders;
            range2.LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous;
            range2.Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin;
            // Font size and wrapping apply to every cell on the sheet, not only to the table.
            workSheet.Cells.Font.Size = 11;
            workSheet.Cells.WrapText = true;

            return true;
        }

        /// <summary>
        /// Each value that is present ends with a line break, so a phone and an email give two
        /// lines plus a trailing newline. If both are empty the result is an empty string, and a
        /// null creditor gives null.
        /// </summary>
        private string GetContactPhoneAndEmail(CreditorRowExcelModel creditor)
        {
            if (creditor == null)
                return null;

            StringBuilder sBuilder = new StringBuilder();

            if (!string.IsNullOrEmpty(creditor.Phone))
                sBuilder.AppendLine(creditor.Phone);
            if (!string.IsNullOrEmpty(creditor.Email))
                sBuilder.AppendLine(creditor.Email);

            return sBuilder.ToString();
        }

        /// <summary>
        /// Получает паспортные проанные кредитора строкой
        /// </summary>
        /// <param name="creditor"> Кредитор </param>
        /// <returns> Паспортные данные </returns>
        private string GetCreditorPassport(CreditorRowExcelModel creditor)
        {
            if (creditor == null)
                return null;

            if (!creditor.IsPhysical)
                return null;
            // Если кредитор не инициализирован параметры пасспорт данных не будут определены
            if (string.IsNullOrWhiteSpace(creditor.PassportNumber) && string.IsNullOrWhiteSpace(creditor.PassportSeries) &&
                string.IsNullOrWhiteSpace(creditor.PassportIssuer) && creditor.PassportDate == new DateTime())
                return notEnoughData;

            // Series, number and issuer are appended only when present, and the date counts only
            // toward the emptiness test above, not the text; series AA and number 123 with no
            // issuer produce "Паспорт AA 123".
            var resBuilder = new StringBuilder("Паспорт");
            if (!string.IsNullOrWhiteSpace(creditor.PassportSeries))
                resBuilder.Append(" " + creditor.PassportSeries);
            if (!string.IsNullOrWhiteSpace(creditor.PassportNumber))
                resBuilder.Append(" " + creditor.PassportNumber);
            if (!string.IsNullOrWhiteSpace(creditor.PassportIssuer))
                resBuilder.Append(", выдан " + creditor.PassportIssuer + " ");

            return resBuilder.ToString();
        }

        /// <summary>
        /// Преобразует строку, если она инициализирована или подставляет формулировку поумолчанию
        /// </summary>
        /// <param name="value">Строка инициализиции</param>
        private string ConvertStringOrSetDefaultNotation(string value)
        {
            // Only null and empty count as missing, so a whitespace-only string is returned
            // unchanged.
            if (string.IsNullOrEmpty(value))
                return CreditorExcelTable.notEnoughData;
            else
                return value;
        }

        /// <summary>
        /// Преобразует дату в строковый вид, если она инициализирована или подставляет формулировку поумолчанию
        /// </summary>
        /// <param name="date"> Дата </param>
        /// <returns> Дата в строковом представлении </returns>
        private string ConvertTypeAndSetDeafultNotation(DateTime date)
        {
            // new DateTime() equals default(DateTime) and marks a missing date; any other date is
            // formatted with the current culture's short date pattern.
            if (date == new DateTime())
                return CreditorExcelTable.notEnoughData;
            else
                return date.ToShortDateString();
        }
    }
}
