/*
 * Builds an Excel report from a JSON list of records through Excel COM interop, saves it as a
 * temporary legacy .xls file and opens that file with the shell. ImportJson deserializes the
 * records, drops those flagged as legal entities and rewrites their INN, OGRN and bank-name fields
 * according to the checkbox flags. It then fills the sheet in a fixed order: widths and formats,
 * two heading rows, one row per record from row 3, then a closing row. The Excel instance,
 * workbook and worksheet are created lazily and shared by every step until Clear quits Excel.
 * ExportAndOpen runs Start, Clear and Stop: save, release Excel, open the file.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using Excel = Microsoft.Office.Interop.Excel;
using GARTARO.Domain;
using App.Appointments;
using App.Resources;
using log4net;
using System.IO;
using System.Globalization;
using Newtonsoft.Json;

namespace App.Elements
{
    /// <summary>
    /// Implements IStateControl's Start, Stop and Clear; an instance holds at most one Excel
    /// instance at a time, and ImportJson must build the workbook before Start saves it.
    /// </summary>
    public class SheetReportExporter : IStateControl
    {
        /// <summary>
        /// Shared by all instances; caught failures are logged here before being rethrown or
        /// swallowed.
        /// </summary>
        protected static ILog logger = LogManager.GetLogger(StaticText.LoggerName);

        /// <summary>
        /// Flags read at each use: bank details choose the 11- or 10-column layout, and the INN and
        /// OGRN flags decide whether those identifiers appear in the name cell.
        /// </summary>
        CheckBoxStates _checkBoxStates;

        #region constructor
        public SheetReportExporter(CheckBoxStates checkBoxStates)
        {
            _checkBoxStates = checkBoxStates;

        }
        #endregion

        #region properties
        /// <summary>
        /// Null until the first SetDocument read and again after Clear; the workbook and worksheet
        /// below hang off this instance.
        /// </summary>
        Excel.Application _applicationExcel;
        /// <summary>
        /// Добавление коллекции страниц в документ
        /// </summary>
        Excel.Workbook _workbook;

        /// <summary>
        /// Cached active sheet of _workbook, so every write in the fill methods targets the same
        /// sheet.
        /// </summary>
        Excel.Worksheet _worksheet;

        /// <summary>
        /// Пытаемся инициализировать отчет документа
        /// </summary>
        Excel.Application SetDocument
        {
            get
            {
                try
                {
                    // A second read reuses the running instance; after Clear has nulled it, a read
                    // starts a new one.
                    if (_applicationExcel == null)
                    {
                        _applicationExcel = new Excel.Application();
                    }
                    return _applicationExcel;
                }
                catch (Exception ex)
                {
                    // Creating the COM object fails when Excel cannot be started; the error is
                    // logged and rewrapped so callers get an ApplicationException with the
                    // original as its inner exception.
                    logger.Error(string.Format(WaitPrinting.ProgramInitializationError, ex.Message));
                    throw new ApplicationException(AppMessages.ApplicationInitializationEmptyExcel, ex);
                }
            }
        }


        Excel.Workbook SetWorkBooks
        {
            get
            {
                if (_workbook == null)
                {
                    // Adds a new blank workbook; reading this first starts Excel through
                    // SetDocument.
                    _workbook = this.SetDocument.Workbooks.Add();
                }
                return _workbook;
            }
        }

        Excel.Worksheet SetWorksheet
        {
            get
            {
                if (_worksheet == null)
                {
                    // The new workbook's active sheet is the only sheet the report writes to.
                    _worksheet = (Excel.Worksheet)this.SetWorkBooks.ActiveSheet;

                }
                return _worksheet;
            }
        }

        /// <summary>
        /// Set once by GetTempFilePath and never reset by Clear, so Stop can still open the file
        /// after Excel has been released.
        /// </summary>
        string _nameTempFile;

        /// <summary>
        /// Путь к временному excel файлу
        /// </summary>
        public string GetTempFilePath
        {
            get
            {
                if (string.IsNullOrEmpty(_nameTempFile))
                {
                    // Path.GetTempFileName creates a uniquely named empty file in the temp folder;
                    // only its folder and base name are reused, with the extension swapped for
                    // XLXExtension, so the report gets a unique name.
                    string tempFile = Path.GetTempFileName();
                    _nameTempFile = Path.Combine(Path.GetDirectoryName(tempFile), Path.GetFileNameWithoutExtension(tempFile) + StaticText.XLXExtension);
                }
                return _nameTempFile;
            }
        }
        #endregion

        #region methods
        /// <summary>
        /// Добавление заголовков таблицы
        /// </summary>
        void SetColumnHeaders(int count)
        {
            // Name of the last column in the current layout, used as the right edge of the
            // formatted ranges; the widths below end at RequisitesColumnName with bank details and
            // at AcademicColumnName without.
            string checkBox = _checkBoxStates.isBankDetailsChecked ? Settings.RequisitesColumnName : Settings.AcademicColumnName;
            
            // count + 3 is the closing row: two heading rows, then count record rows from row 3.
            // With 5 records the borders run down to row 8.
            string rangeNumbers = string.Format(Settings.RangeNumberFormat, checkBox, count + 3);
            SetWorksheet.Range[Settings.Number, rangeNumbers].Borders.Color = (Color.Black);
            SetWorksheet.Range[Settings.Number, checkBox + Settings.RaingeTotal].NumberFormat = (Settings.AutoSum);
            SetWorksheet.Range[Settings.Number, checkBox + Settings.RaingeTotal].HorizontalAlignment = (Excel.Constants.xlCenter);
            SetWorksheet.Range[Settings.Number, checkBox + Settings.RaingeTotal].VerticalAlignment = (Excel.Constants.xlCenter);
            SetWorksheet.Range[Settings.Number, checkBox + Settings.RaingeTotal].Font.Bold =(true);

            // Each range is rebuilt from its own format string with the closing row, so the number
            // format, right alignment and LegalEntityFormula format reach every record row and the
            // closing row.
            rangeNumbers = string.Format(Settings.RangeRowHederNumber, (count + 3));
            SetWorksheet.Range[Settings.Header, rangeNumbers].NumberFormat = (Settings.AutoSum);

            rangeNumbers = string.Format(Settings.RangeRowNumber, (count + 3));
            SetWorksheet.Range[Settings.Header, rangeNumbers].HorizontalAlignment = (Excel.Constants.xlRight);

            rangeNumbers = string.Format(Settings.RangeNumberFormat, checkBox, count + 3);
            SetWorksheet.Range[Settings.LegallName, rangeNumbers].NumberFormat = (Settings.LegalEntityFormula);

            // Bank details insert a 50-wide third column; the later widths keep the same
            // alternating 20/10 pattern shifted one column right, giving 11 columns instead of 10.
            if (_checkBoxStates.isBankDetailsChecked)
            {
                SetWorksheet.Columns[Settings.FirstColumnName].ColumnWidth = 10;
                SetWorksheet.Columns[Settings.SecondColumnName].ColumnWidth = 50;
                SetWorksheet.Columns[StringTable.CachedString963()].ColumnWidth = 50;
                SetWorksheet.Columns[StringTable.CachedString961()].ColumnWidth = 20;
                SetWorksheet.Columns[Settings.FifthColumnName].ColumnWidth = 10;
                SetWorksheet.Columns[StringTable.CachedString1033()].ColumnWidth = 20;
                SetWorksheet.Columns[Settings.SeventhColumnName].ColumnWidth = 10;
                SetWorksheet.Columns[Settings.EighthColumnName].ColumnWidth = 20;
                SetWorksheet.Columns[StringTable.CachedString971()].ColumnWidth = 10;
                SetWorksheet.Columns[Settings.AcademicColumnName].ColumnWidth = 20;
                SetWorksheet.Columns[Settings.RequisitesColumnName].ColumnWidth = 10;
            }

            else
            {
                SetWorksheet.Columns[Settings.FirstColumnName].ColumnWidth = 10;
                SetWorksheet.Columns[Settings.SecondColumnName].ColumnWidth = 50;
                SetWorksheet.Columns[StringTable.CachedString963()].ColumnWidth = 20;
                SetWorksheet.Columns[StringTable.CachedString961()].ColumnWidth = 10;
                SetWorksheet.Columns[Settings.FifthColumnName].ColumnWidth = 20;
                SetWorksheet.Columns[StringTable.CachedString1033()].ColumnWidth = 10;
                SetWorksheet.Columns[Settings.SeventhColumnName].ColumnWidth = 20;
                SetWorksheet.Columns[Settings.EighthColumnName].ColumnWidth = 10;
                SetWorksheet.Columns[StringTable.CachedString971()].ColumnWidth = 20;
                SetWorksheet.Columns[Settings.AcademicColumnName].ColumnWidth = 10;
            }
        }

        /// <summary>
        /// Организация объединения ячеек
        /// </summary>
        void SetCellMerge()
        {
            // Row 1 holds the merged group headings and row 2 the sub-headings; record rows start
            // at row 3, which AddlinesToExcelSheet relies on.
            SetWorksheet.Range[Settings.Number, Settings.HeaderEnd].Merge();
            SetWorksheet.Range[Settings.Number, Settings.HeaderEnd].Select();
            SetWorksheet.Cells[1, 1] = Settings.Msgvz19;

            SetWorksheet.Range[Settings.RoweBegin, Settings.RoweEnd].Merge();
            SetWorksheet.Cells[1, 2] = Settings.CuratorLT;

            // With bank details an extra merged heading takes column 3, so the group headings go
            // to columns 4, 6, 8 and 10 and the row 2 sub-headings fill columns 4 to 11.
            if (_checkBoxStates.isBankDetailsChecked)
            {
                SetWorksheet.Range[Settings.HederBegin, Settings.HederEnd].Merge();
                SetWorksheet.Cells[1, 3] = Settings.BankName;

                SetWorksheet.Range[Settings.ActualFormatBegin, Settings.ActualFormatEnd].Merge();
                SetWorksheet.Cells[1, 4] = Settings.CommonFormat1C;

                SetWorksheet.Range[Settings.BankBegin, Settings.BankEnd].Merge();
                SetWorksheet.Cells[1, 6] = Settings.Description;

                SetWorksheet.Range[Settings.PaymentDescriptionFirst, Settings.PaymentDescriptionLast].Merge();
                SetWorksheet.Cells[1, 8] = Settings.OperationDescription;

                SetWorksheet.Range[Settings.BankDetailsBegin, Settings.BankDetailsEnd].Merge();
                SetWorksheet.Cells[1, 10] = Settings.PaymentScope;

                // Each heading group spans two columns, labelled in row 2 as a BankBic column
                // followed by a StringTable.CachedString950 column.
                SetWorksheet.Cells[2, 4] = Settings.BankBic;
                SetWorksheet.Cells[2, 5] = StringTable.CachedString950();
                SetWorksheet.Cells[2, 6] = Settings.BankBic;
                SetWorksheet.Cells[2, 7] = StringTable.CachedString950();
                SetWorksheet.Cells[2, 8] = Settings.BankBic;
                SetWorksheet.Cells[2, 9] = StringTable.CachedString950();
                SetWorksheet.Cells[2, 10] = Settings.BankBic;
                SetWorksheet.Cells[2, 11] = StringTable.CachedString950();
            }
            else
            {
                // Without bank details the same range constants are paired one step apart and the
                // headings land one column left, in 3, 5, 7 and 9, with sub-headings in columns 3
                // to 10.
                SetWorksheet.Range[Settings.HederBegin, Settings.ActualFormatBegin].Merge();
                SetWorksheet.Cells[1, 3] = Settings.CommonFormat1C;

                SetWorksheet.Range[Settings.ActualFormatEnd, Settings.BankBegin].Merge();
                SetWorksheet.Cells[1, 5] = Settings.Description;

                SetWorksheet.Range[Settings.BankEnd, Settings.PaymentDescriptionFirst].Merge();
                SetWorksheet.Cells[1, 7] = Settings.OperationDescription;

                SetWorksheet.Range[Settings.PaymentDescriptionLast, Settings.BankDetailsBegin].Merge();
                SetWorksheet.Cells[1, 9] = Settings.PaymentScope;

                SetWorksheet.Cells[2, 3] = Settings.BankBic;
                SetWorksheet.Cells[2, 4] = StringTable.CachedString950();
                SetWorksheet.Cells[2, 5] = Settings.BankBic;
                SetWorksheet.Cells[2, 6] = StringTable.CachedString950();
                SetWorksheet.Cells[2, 7] = Settings.BankBic;
                SetWorksheet.Cells[2, 8] = StringTable.CachedString950();
                SetWorksheet.Cells[2, 9] = Settings.BankBic;
                SetWorksheet.Cells[2, 10] = StringTable.CachedString950();
            }
        }

        /// <summary>
        /// Отображение строк в документу
        /// </summary>
        void AddlinesToExcelSheet(List<Dictionary<string, object>> dictionaries)
        {
            // Row 3 is the first row under the two heading rows; each record takes one row and the
            // counter moves on at the end of the loop.
            int rowIndex = 3;
            foreach(Dictionary<string, object> dictionary in dictionaries)
            {
                int columnIndex = 1;
                // These three fields must exist in every record: a missing key, null or
                // non-numeric text makes the cast or int.Parse throw, which ImportJson catches.
                bool isRecord = (bool)dictionary[StaticText.IsVisitorRecord];
                int realRow = int.Parse(dictionary[StaticText.RowsSimilarRecord].ToString());
                int realColumn = int.Parse(dictionary[StaticText.LinkingRecordColumn].ToString());
                string formula = this.ParserLinkCell(isRecord, realRow, realColumn);

                SetWorksheet.Cells[rowIndex, columnIndex] = formula;
                columnIndex++;

                Excel.Range rangeHeaderCopy = SetWorksheet.Range[string.Format(Settings.RangeRowHederNumber, rowIndex), Type.Missing];
                // Name, line break, then the INN and OGRN strings prepared by
                // UnpackDictionaryStrings, which are empty when their flags are off; null values
                // become empty strings here.
                string cellText = dictionary[StaticText.NameOrganization]?.ToString() + Environment.NewLine + dictionary[StaticText.TaxPayerIdentificationNumber]?.ToString() + " " + dictionary[StaticText.StateRegistrationNumberMainBranch]?.ToString();
                string name = dictionary[StaticText.NameOrganization] as string;

                SetWorksheet.Cells[rowIndex, columnIndex] = cellText;
                columnIndex++;

                // Greys the text from position name.Length + 1, the line break, onward so the
                // identifier line stands apart from the name; a null or non-string name leaves
                // name null and this Length access throws.
                rangeHeaderCopy.Characters[name.Length + 1, cellText.Length].Font.Color = (Color.Gray);

                // Only the bank-details layout has the bank-name column, so every later value in
                // the row lands one column further right, matching the heading shift in
                // SetCellMerge.
                if (_checkBoxStates.isBankDetailsChecked)
                {
                    SetWorksheet.Cells[rowIndex, columnIndex] = dictionary[StaticText.BankName];
                    columnIndex++;
                    SetWorksheet.Range[string.Format(Settings.RangeBankDetailsFormat, rowIndex), Type.Missing].WrapText = true;
                }

                SetWorksheet.Cells[rowIndex, columnIndex] = dictionary[StaticText.BankIndex];
                columnIndex++;

                // Constant 100 in the column after BankIndex; the closing row writes the same
                // constant in the same column.
                SetWorksheet.Cells[rowIndex, columnIndex] = 100;
                columnIndex++;

                // Values may arrive with a comma as the decimal mark; swapping it for a dot lets
                // double.Parse read them, e.g. "12,5" becomes 12.5. It parses with the
                // invariant culture, so the dot is read as the decimal mark whatever the
                // machine's culture.
                double bankIndex = double.Parse(dictionary[StaticText.BankIndex].ToString().Replace(AppointmentSymbol.Comma, AppointmentSymbol.Dot), CultureInfo.InvariantCulture);
                double indexFinalCost = double.Parse(dictionary[StaticText.FinalCostIndex].ToString().Replace(AppointmentSymbol.Comma, AppointmentSymbol.Dot), CultureInfo.InvariantCulture);

                // Written as a number, e.g. BankIndex "120,5" and FinalCostIndex "20" give 100.5.
                double sum = bankIndex - indexFinalCost;
                SetWorksheet.Cells[rowIndex, columnIndex] = sum;
                columnIndex++;


                // Formula columns take rowIndex so each formula refers to its own row; the
                // bank-details flag picks which Settings format is used in each of these columns.
                SetWorksheet.Cells[rowIndex, columnIndex] = string.Format(_checkBoxStates.isBankDetailsChecked ? Settings.IndexPerson : Settings.IndexEducationalOrganization, rowIndex);
                columnIndex++;

                // Parsed like the values above, so a comma decimal mark is accepted.
                double totalIndex = double.Parse(dictionary[StaticText.TotalIndex].ToString().Replace(AppointmentSymbol.Comma, AppointmentSymbol.Dot), CultureInfo.InvariantCulture);
                SetWorksheet.Cells[rowIndex, columnIndex] = totalIndex;
                columnIndex++;

                SetWorksheet.Cells[rowIndex, columnIndex] = string.Format(_checkBoxStates.isBankDetailsChecked ? Settings.TotalIndex : Settings.PersonNumber, rowIndex);
                columnIndex++;

                SetWorksheet.Cells[rowIndex, columnIndex] = string.Format(_checkBoxStates.isBankDetailsChecked ? Settings.AccountNumberIndex : Settings.IndexEducationalPoints, rowIndex);
                columnIndex++;

                SetWorksheet.Cells[rowIndex, columnIndex] = string.Format(_checkBoxStates.isBankDetailsChecked ? Settings.NamesOfPayments : Settings.NamePersonPayment, rowIndex);

                rowIndex++;
            }
        }

        /// <summary>
        /// Формирование отчета
        /// </summary>
        void AddlinesToExcelSheet(int countGroupedRows)
        {
            // Closing row sits directly below the last record row. With 5 records countRow is 8
            // and IndexPayments is 7, so formats given IndexPayments point at the last record row
            // and those given countRow at the closing row itself.
            int countRow = countGroupedRows + 3;
            // First value column: 4 when the bank-name column exists, 3 otherwise, mirroring the
            // record rows.
            int requisiteIndex = _checkBoxStates.isBankDetailsChecked ? 4 : 3;

            if(countGroupedRows > 0)
            {
                int IndexPayments = countGroupedRows + 2;

                if (_checkBoxStates.isBankDetailsChecked)
                {
                    // Merges the label cells at the start of the row, over a wider range when the
                    // bank-name column is present; RetractMark then goes in column 1.
                    SetWorksheet.Range[string.Format(Settings.RangeRowNumber, countRow), string.Format(Settings.RangeBankDetailsFormat, countRow)].Merge();
                }
                else
                {
                    SetWorksheet.Range[string.Format(Settings.RangeRowNumber, countRow), string.Format(Settings.RangeRowHederNumber, countRow)].Merge();
                }
                SetWorksheet.Cells[countRow, 1] = Settings.RetractMark;
                SetWorksheet.Cells[countRow, requisiteIndex] = string.Format(_checkBoxStates.isBankDetailsChecked ? Settings.AccountIndexSum : Settings.PersonalAccountIndex, IndexPayments);
                requisiteIndex++;

                // Same constant 100 that each record row writes in this column.
                SetWorksheet.Cells[countRow, requisiteIndex] = 100;
                requisiteIndex++;

                SetWorksheet.Cells[countRow, requisiteIndex] = string.Format(_checkBoxStates.isBankDetailsChecked ? Settings.IndexSum : Settings.PersonalAccountNumberSum, IndexPayments);
                requisiteIndex++;
                

                SetWorksheet.Cells[countRow, requisiteIndex] = string.Format(_checkBoxStates.isBankDetailsChecked ? Settings.IndexPerson : Settings.IndexEducationalOrganization, countRow);
                requisiteIndex++;

                SetWorksheet.Cells[countRow, requisiteIndex] = string.Format(_checkBoxStates.isBankDetailsChecked ? Settings.TotalIndexSum : Settings.PersonNumberSum, IndexPayments);
                requisiteIndex++;

                SetWorksheet.Cells[countRow, requisiteIndex] = string.Format(_checkBoxStates.isBankDetailsChecked ? Settings.TotalIndex : Settings.PersonNumber, countRow);
                requisiteIndex++;

                SetWorksheet.Cells[countRow, requisiteIndex] = string.Format(_checkBoxStates.isBankDetailsChecked ? Settings.CalculationAccounts : Settings.EducationalPointsData, IndexPayments);
                requisiteIndex++;

                SetWorksheet.Cells[countRow, requisiteIndex] = string.Format(_checkBoxStates.isBankDetailsChecked ? Settings.NamesOfPayments : Settings.NamePersonPayment, countRow);
            }

            else
            {
                // No records: row 3 becomes a single zero row, with the label cells merged and
                // zeros from column 3 to the last column, 11 with bank details or 10 without.
                int columnRange;

                if (_checkBoxStates.isBankDetailsChecked)
                {
                    columnRange = 11;
                    SetWorksheet.Range[Settings.Header, Settings.LegallName].Merge();
                }

                else
                {
                    columnRange = 10;
                    SetWorksheet.Range[Settings.Header, Settings.NoDataRangeEnd].Merge();
                }
                SetWorksheet.Cells[3, 1] = Settings.RetractMark;

                for (int i = 3; i <= columnRange; i++)
                {
                    SetWorksheet.Cells[3, i] = 0;
                }
            }
        }

        /// <summary>
        /// Формула привязки к ячейе
        /// </summary>
        string ParserLinkCell(bool isRecord, int realRow, int realColumn)
        {
            // isRecord is tested first, so a visitor record always links by row through
            // CellFormat; otherwise rows 3 and 4 use CellSeach with row and column, and any other
            // row uses the StringTable format with the row alone.
            if (isRecord)
                return string.Format(Settings.CellFormat, realRow);
            if(realRow == 3 || realRow == 4)
            {
                return string.Format(Settings.CellSeach, realRow, realColumn);
            }

            return string.Format(StringTable.CachedString784(), realRow);
        }

        public void Clear()
        {
            // Does nothing if Excel was never started or is already released, so a second call has
            // no effect.
            if (_applicationExcel != null)
            {
                // Only the managed references are dropped; the next property read creates a fresh
                // workbook and sheet.
                if (_worksheet != null)
                {
                    _worksheet = null;
                }
                if (_workbook != null)
                {
                    _workbook = null;
                }

                // Quits Excel, releases the COM reference and forces a collection so the Excel
                // process can end; the temp file path stays set for Stop.
                _applicationExcel.Quit();

                System.Runtime.InteropServices.Marshal.ReleaseComObject(_applicationExcel);
                _applicationExcel = null;
                GC.Collect();
            }
        }

        /// <summary>
        /// Создаем временную excel страницу
        /// </summary>
        public void Start()
        {
            try
            {
                // Saves in xlExcel8, the legacy .xls format; this reads _workbook directly, so
                // ImportJson must have built it first, and it is normally the first read of
                // GetTempFilePath, which fixes the name Stop opens.
                _workbook.SaveAs(GetTempFilePath, Excel.XlFileFormat.xlExcel8, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing, Excel.XlSaveAsAccessMode.xlNoChange, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing);
            }
            catch (Exception ex)
            {
                logger.Error(string.Format(WaitPrinting.ProgramDocumentSaveMessage, ex.Message));

                // ExportAndOpen catches this, so Clear and Stop do not run after a failed save.
                throw new Exception(ex.Message);
            }
        }

        /// <summary>
        /// Открытие Excel
        /// </summary>
        public void Stop()
        {
            try
            {
                // Opens the saved file with the program the shell associates with its extension;
                // _nameTempFile is only set once GetTempFilePath has been read, normally by Start.
                Process.Start(_nameTempFile);
            }
            catch (Exception ex)
            {
                logger.Error(WaitPrinting.ProgramDocumentOutputError);
                throw new Exception(ex.Message);
            }
        }

        /// <summary>
        /// Печатаем документ jSON
        /// </summary>
        public void ImportJson(string espp)
        {
            // Records flagged IsLegalEntity are dropped before anything is written; each record
            // needs that key holding a JSON boolean, or the cast throws and the whole import
            // stops.
            try
            {
                //Десериализация json объекта
                List<Dictionary<string, object>> result = JsonConvert.DeserializeObject<List<Dictionary<string, object>>>(espp).Where(x => !(bool)x[StaticText.IsLegalEntity]).ToList();

                //Выполняем модификацию строк после десериализации
                foreach (Dictionary<string, object> strDictionary in result)
                {
                    UnpackDictionaryStrings(strDictionary);
                }
                // Record count after filtering; it fixes the closing row (count + 3) for the
                // formats and chooses between the summary row and the zero row.
                int insertPosition = result.Count;

                // Order matters: formats and widths first, then headings in rows 1 and 2, record
                // rows from row 3, then the closing row, whose formulas refer to the rows above.
                SetColumnHeaders(insertPosition);
                SetCellMerge();
                AddlinesToExcelSheet(result);
                AddlinesToExcelSheet(insertPosition);

            }
            catch (Exception ex)
            {
                // Errors are logged and Excel released instead of rethrown, so the caller is not
                // told the import failed.
                logger.Error(string.Format(WaitPrinting.ProgramPrintingErrorDocument, ex.Message));

                this.Clear();
            }
        }

        /// <summary>
        /// Модификация строки полей источника ЕСПП
        /// </summary>
        void UnpackDictionaryStrings(Dictionary<string, object> dictionary)
        {
            // Rewrites the fields in place before AddlinesToExcelSheet reads them; each field is
            // handled only if its key is present.
            if (dictionary.ContainsKey(StaticText.TaxPayerIdentificationNumber) == true)
            {
                // Flag off gives an empty string; flag on gives the StaticText.INN format around a
                // non-blank value, or InnAsEmptyString when the value is blank or not a string,
                // such as a JSON number.
                dictionary[StaticText.TaxPayerIdentificationNumber] = _checkBoxStates.isInnChecked ? (!string.IsNullOrWhiteSpace(dictionary[StaticText.TaxPayerIdentificationNumber] as string) ? (string.Format(StaticText.INN, dictionary[StaticText.TaxPayerIdentificationNumber])) : StaticText.InnAsEmptyString) : string.Empty;
            }

            if (dictionary.ContainsKey(StaticText.StateRegistrationNumberMainBranch) == true)
            {
                // OGRNIP prefix for individual entrepreneurs, otherwise OGRN;
                // IsIndividualEntrepreneur must be present as a boolean whenever the OGRN key is.
                string opgrn = ((bool)dictionary[StaticText.IsIndividualEntrepreneur] == true ? StaticText.OGRNIP : StaticText.OGRN);
                // Same three outcomes as the INN: empty when the flag is off, prefix plus value
                // when filled, prefix plus OgrnWhitespace when blank.
                dictionary[StaticText.StateRegistrationNumberMainBranch] = _checkBoxStates.isOgrnChecked ? (!string.IsNullOrWhiteSpace(dictionary[StaticText.StateRegistrationNumberMainBranch] as string) ? (string.Format(StaticText.OGRNorOGRNIP, opgrn, dictionary[StaticText.StateRegistrationNumberMainBranch])) : (opgrn + StaticText.OgrnWhitespace)) : string.Empty;
            }

            if (dictionary.ContainsKey(StaticText.BankName) == true)
            {
                // A null, empty or non-string bank name becomes BankNameNA, so the bank column
                // never shows a blank.
                dictionary[StaticText.BankName] = !string.IsNullOrEmpty(dictionary[StaticText.BankName] as string) ? dictionary[StaticText.BankName] : StaticText.BankNameNA;
            }
        }

        /// <summary>
        /// ЕСПП создание отчета
        /// </summary>
        public void ExportAndOpen()
        {
            try
            {
                // Save, then close this Excel instance, then open the saved file; if Start throws,
                // Clear and Stop are skipped and the catch's Clear releases Excel.
                Start();
                Clear();
                Stop();
            }
            catch (Exception ex)
            {
                // Stop failures land here too, and then Clear does nothing because Excel was
                // already released before Stop ran.
                logger.Error(String.Format(WaitPrinting.ProgramPrintingEsppErrorMessage, ex.Message));
                this.Clear();
            }
        }
        #endregion
    }
}
