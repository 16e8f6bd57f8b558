/*
 * Reads deposit records from an .xlsx workbook through the Open XML SDK and returns them one page
 * at a time. ReadDepositRows gets the header layout from GetTemplate. GetTemplate either rebuilds
 * that layout from a cache keyed by file path, or scans every worksheet for the first row that
 * holds any known column caption. ReadDepositRows then counts the data rows below the header,
 * leaving out blank rows at the end, and turns the requested slice into ImportedDepositInfoRow
 * objects with ParseRow. Cell text comes from GetCellValue, and numbers and dates are parsed
 * leniently with the raw text kept alongside. The layout cache belongs to the instance, so only
 * calls on the same instance share it.
 */
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Spreadsheet;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using GARTARO.Data.CS.AnalysisOfCompletedProcedure.Model;

namespace DebtorAccountsData
{
	class ExcelFileValidator
	{
        /// <summary>
        /// Header captions the scanner looks for. A header cell must equal one of these exactly
        /// after trimming. ParseRow's switch uses the same constants to pick the target field, so
        /// changing a caption here changes both header detection and field mapping.
        /// </summary>
        private const string ClmnDebtorFIO = "ФИО должника";
        private const string ClmnCaseNumber = "Номер дела";
        private const string ClmnDebtorINN = "ИНН";
        private const string ClmnPaymentToCourt = "Оплата в суд";
        private const string ClmnDepositSum = "Сумма депозита";
        private const string ClmnDepositTransferFromCourtDate = "Дата перевода депозита с суда";
        private const string ClmnProcedureTypeName = "Процедура";
        private const string ClmnManagerFIO = "АУ";

	    /// <summary>
        /// Проверка файла.
        /// </summary>
        /// <param name="strFilePath">Путь до файла.</param>
        public void VerifyWorkbookPath(string strFilePath)
        {
            if (strFilePath == null || string.IsNullOrWhiteSpace(strFilePath))
                throw new ArgumentNullException("Путь до файла не указан.");

            if (System.IO.File.Exists(strFilePath) == false)
                throw new FileNotFoundException("Документ по заданному пути не найден.");

            // Opening the package and disposing it at once is the actual check: a file that is not
            // a valid Open XML spreadsheet makes Open throw, and the exception reaches the caller.
            // Unlike ReadDepositRows, this method does not check the extension.
            using (SpreadsheetDocument document = SpreadsheetDocument.Open(strFilePath, false))
            {
            }
        }

        /// <summary>
        /// Загрузить из файла записи.
        /// </summary>
        /// <param name="strFilePath">Путь до файла.</param>
        /// <param name="offset">Отступ.</param>
        /// <param name="count">Количество элементов для загрузки.</param>
        /// <returns></returns>
        public DataAccess.PagedResult<ImportedDepositInfoRow> ReadDepositRows(string strFilePath, int offset, int count)
        {
            if (strFilePath == null || string.IsNullOrWhiteSpace(strFilePath))
                throw new ArgumentNullException("Путь до файла не указан.");

            if (System.IO.File.Exists(strFilePath) == false)
                throw new FileNotFoundException("Документ по заданному пути не найден.");

            // The extension test ignores case and surrounding spaces, so "Data.XLSX" is accepted.
            if (strFilePath.Trim().ToLower().EndsWith(".xlsx") == false)
                throw new NotSupportedException("Поддерживаются только документы с расширением .xlsx.");

            // A negative offset or count is rejected. A count of zero is allowed: it breaks out
            // before parsing anything, giving a page with no rows but with TotalCount filled in.
            if (offset < 0)
                throw new ArgumentOutOfRangeException("Значение отступа должно быть больше либо равно нулю.");

            if (count < 0)
                throw new ArgumentOutOfRangeException("Значение количества элементов, для загрузки, должно быть больше либо равно нулю.");

            DataAccess.PagedResult<ImportedDepositInfoRow> loadedParams = new DataAccess.PagedResult<ImportedDepositInfoRow>();

            using (SpreadsheetDocument document = SpreadsheetDocument.Open(strFilePath, false))
            {
                WorkbookPart workbookPart = document.WorkbookPart;

                // A null template means no worksheet has a row with any known caption. The method
                // then returns the new result without setting TotalCount, HeaderRowIndex or any
                // data.
                var template = GetTemplate(strFilePath, workbookPart);

                if (template != null)
                {
                    loadedParams.HeaderRowIndex = template.HeaderRowIndex;

                    var isEmptyRowFlags = new List<bool>();

                    // HeaderRowIndex is the 1-based position of the header among the sheet's Row
                    // elements, so skipping that many leaves exactly the rows below it. For
                    // example, a header in the third Row element gives 3, and data starts at the
                    // fourth. Positions are counted by element, not by the row numbers in cell
                    // references.
                    foreach (var row in template.SheetData.Elements<Row>().Skip(template.HeaderRowIndex))
                    {
                        var isEmptyRow = IsEmptyRow(row, workbookPart);
                        isEmptyRowFlags.Add(isEmptyRow);
                    }

                    // Only blank rows at the end are dropped, walking back until the first
                    // non-blank one; blank rows between data rows stay counted. Example: flags
                    // [false, true, false, true, true] shrink to three entries, so TotalCount is 3
                    // and the inner blank row is still returned as an empty record.
                    for (int index = isEmptyRowFlags.Count - 1; index >= 0; index--)
                    {
                        if (isEmptyRowFlags[index] == false)
                            break;

                        isEmptyRowFlags.RemoveAt(index);
                    }

                    var rowsCount = isEmptyRowFlags.Count;

                    loadedParams.TotalCount = rowsCount;

                    // An offset beyond the counted rows leaves Data empty. An offset equal to
                    // rowsCount enters the loop, but the i < rowsCount test stops it on the first
                    // row.
                    if (offset <= rowsCount)
                    {
                        // i tracks the absolute position among data rows, and k1 counts the rows
                        // taken. Example: with rowsCount 10, offset 8 and count 5, positions 8 and
                        // 9 are returned and the loop stops when i reaches 10, so the trailing
                        // blank rows are never parsed.
                        int i = offset;
                        int k1 = 0;

                        foreach (var row in template.SheetData.Elements<Row>().
                            Skip(template.HeaderRowIndex).

                            Skip(offset))
                        {
                            if (k1 == count)
                                break;

                            if (i < rowsCount)
                            {
                                var rowData = ParseRow(row, workbookPart,
                                        template.ColNameByColumnLetterId);

                                loadedParams.Data.Add(rowData);

                                k1++;
                                i++;
                            }
                            else
                            {
                                break;
                            }
                        }
                    }
                }
            }

            return loadedParams;
        }
        /// <summary>
        /// Получить шаблон для файла.
        /// </summary>
        /// <param name="strFilePath"></param>
        /// <param name="workbookPart"></param>
        /// <returns></returns>
        private SheetLocation GetTemplate(string strFilePath, WorkbookPart workbookPart)
        {
            // A cached layout for the same path is tried first, and the workbook is scanned only
            // on a miss. A successful scan is stored under the path exactly as given, so two
            // different spellings of a path to one file get separate entries.
            SheetLocation templateParams = GetCachedTemplate(strFilePath, workbookPart);

            if (templateParams == null)
            {
                templateParams = FindTemplateByHeader(workbookPart);

                if (templateParams != null && fileTemplatesInfo.ContainsKey(strFilePath) == false)
                {
                    // The cache entry keeps only indexes and the column map, not the SheetData
                    // element. That element belongs to a document that is disposed when
                    // ReadDepositRows returns.
                    SheetCacheEntry fileTemplate = new SheetCacheEntry();

                    fileTemplate.HeaderRowIndex = templateParams.HeaderRowIndex;
                    fileTemplate.ColNameByColumnLetterId = templateParams.ColNameByColumnLetterId;
                    fileTemplate.SheetIndex = templateParams.SheetIndex;
                    fileTemplate.WorkSheetIndex = templateParams.WorkSheetIndex;

                    fileTemplatesInfo.Add(strFilePath, fileTemplate);
                }
            }


            return templateParams;
        }
        /// <summary>
        /// Получить шаблон, ранее сформированный, для файла.
        /// </summary>
        /// <param name="strFilePath"></param>
        /// <param name="workbookPart"></param>
        /// <returns></returns>
        private SheetLocation GetCachedTemplate(string strFilePath, WorkbookPart workbookPart)
        {
            if (fileTemplatesInfo.ContainsKey(strFilePath) == false)
                return null;

            var fileTemplate = fileTemplatesInfo[strFilePath];

            // SheetData is looked up again by index in the workbook that is open now, so the
            // returned location points into live elements. This depends on the workbook still
            // having the same parts in the same order as when its layout was cached.
            var sheetData = workbookPart.WorksheetParts.ElementAt(fileTemplate.WorkSheetIndex).Worksheet.Descendants<SheetData>().ElementAt(fileTemplate.SheetIndex);

            var templateParams = new SheetLocation
            {
                SheetData = sheetData,
                WorkSheetIndex = fileTemplate.SheetIndex,
                ColNameByColumnLetterId = fileTemplate.ColNameByColumnLetterId,
                HeaderRowIndex = fileTemplate.HeaderRowIndex,
                SheetIndex = fileTemplate.SheetIndex,
            };

            return templateParams;
        }
        /// <summary>
        /// Получить шаблон для файла на основе заголовка.
        /// </summary>
        /// <param name="workbookPart"></param>
        /// <returns></returns>
        private SheetLocation FindTemplateByHeader(WorkbookPart workbookPart)
        {
            var workSheetParts = workbookPart.WorksheetParts;

            Dictionary<string, string> colNameByColumnLetterId = new Dictionary<string, string>();
            SheetData targetSheetData = null;
            // headerRowIndex counts Row elements from 1 within the current SheetData and is reset
            // for each one. When the loops end, it holds the position of the header row that was
            // found.
            int headerRowIndex = 1, dataRowStartIndex = 0, worksheetIndex = 0;

            foreach (var worksheetPart in workSheetParts)
            {
                // These checks unwind the nested loops once a header has been found.
                // worksheetIndex is still incremented after the inner break, which is why the
                // result uses worksheetIndex minus one.
                if (targetSheetData != null)
                {
                    break;
                }

                var sheetDatas = worksheetPart.Worksheet.Elements<SheetData>();

                int sheetDataIndex = 0;

                foreach (var sheetData in sheetDatas)
                {
                    if (targetSheetData != null)
                    {
                        break;
                    }

                    headerRowIndex = 1;

                    foreach (var row in sheetData.Elements<Row>())
                    {
                        if (targetSheetData != null)
                        {
                            break;
                        }

                        byte colIndex = 0;

                        foreach (var cell in row.Elements<Cell>())
                        {
                            string cellValue = GetCellValue(workbookPart, cell) ?? "";
                            cellValue = cellValue.Trim();

                            if (string.IsNullOrEmpty(cellValue) == false)
                            {
                                string columnLetterId = GetColumnLetterId(cell, colIndex);

                                // A cell counts only if its trimmed text equals a known caption.
                                // The first caption per column letter is kept, so a repeated
                                // letter keeps its earlier caption. Unknown captions in the header
                                // row are ignored, and their columns are never read.
                                if (knownColNames.Contains(cellValue) && colNameByColumnLetterId.ContainsKey(columnLetterId) == false)
                                {
                                    colNameByColumnLetterId.Add(columnLetterId, cellValue);
                                }
                            }

                            colIndex++;
                        }

                        // The first row with at least one known caption becomes the header, even
                        // if it has only one. The search stops here, so the map holds entries from
                        // this row alone.
                        if (colNameByColumnLetterId.Any())
                        {
                            targetSheetData = sheetData;
                            dataRowStartIndex = sheetDataIndex;
                            break;
                        }

                        headerRowIndex++;
                    }

                    sheetDataIndex++;
                }

                worksheetIndex++;
            }

            // If no row in any sheet matched, the result is null.
            var result = targetSheetData != null
                ? new SheetLocation
                {
                    SheetIndex = dataRowStartIndex,
                    WorkSheetIndex = worksheetIndex - 1,
                    SheetData = targetSheetData,
                    HeaderRowIndex = headerRowIndex,
                    ColNameByColumnLetterId = colNameByColumnLetterId
                }
                : null;

            return result;
        }

        /// <summary>
        /// Проверка строки на пустоту.
        /// </summary>
        /// <param name="row"></param>
        /// <param name="workbookPart"></param>
        /// <returns></returns>
        private bool IsEmptyRow(Row row, WorkbookPart workbookPart)
        {
            // A row is blank when every cell's text is null, empty or whitespace; a row with no
            // cells is blank as well.
            foreach (var cell in row.Elements<Cell>())
            {
                string cellValue = GetCellValue(workbookPart, cell);

                if (string.IsNullOrWhiteSpace(cellValue) == false)
                    return false;
            }

            return true;

        }

        /// <summary>
        /// Парсинг строки с информацией по депозиту
        /// согласно информации в заголовке файла.
        /// </summary>
        /// <param name="row">Строка с данными.</param>
        /// <param name="workbookPart"></param>
        /// <param name="colNameByColumnLetterId">Информация по заголовку.</param>
        /// <returns></returns>
        private ImportedDepositInfoRow ParseRow(Row row, WorkbookPart workbookPart,
            Dictionary<string, string> colNameByColumnLetterId)
        {
            ImportedDepositInfoRow rowData = new ImportedDepositInfoRow();

            byte colIndex = 0;

            foreach (var cell in row.Elements<Cell>())
            {
                // Cells are matched to captions by column letter, taken from the cell reference
                // or, when that is missing, from the cell's position in the row. Fields whose
                // column is absent from the row keep their default values.
                string columnLetterId = GetColumnLetterId(cell, colIndex);

                if (colNameByColumnLetterId.ContainsKey(columnLetterId))
                {
                    var colName = colNameByColumnLetterId[columnLetterId];
                    string val = GetCellValue(workbookPart, cell);
                    val = val.Trim();

                    switch (colName)
                    {
                        case ClmnDebtorFIO:
                            rowData.DebtorFIO = val;
                            break;

                        case ClmnCaseNumber:
                            rowData.CaseNumber = val;
                            break;

                        case ClmnDebtorINN:
                            rowData.DebtorINN = val;
                            break;

                        // Number and date columns store both the parsed value and the trimmed raw
                        // text. The parsed value is null when parsing fails, so an unreadable
                        // entry is still visible through its raw text.
                        case ClmnPaymentToCourt:
                            rowData.PaymentToCourt = ToNullableDouble(val);
                            rowData.PaymentToCourtRaw = val;
                            break;

                        case ClmnDepositSum:
                            rowData.DepositSum = ToNullableDouble(val);
                            rowData.DepositSumRaw = val;
                            break;

                        case ClmnDepositTransferFromCourtDate:
                            rowData.DepositTransferFromCourtDate = ToNullableDateTime(val);
                            rowData.DepositTransferFromCourtDateRaw = val;
                            break;

                        case ClmnProcedureTypeName:
                            rowData.ProcedureTypeName = val;
                            break;

                        case ClmnManagerFIO:
                            rowData.ManagerFIO = val;
                            break;
                    }
                }

                colIndex++;
            }

            return rowData;
        }
        /// <summary>
        /// Получить дробный тип данных из заданной строки.
        /// </summary>
        /// <param name="val"></param>
        /// <returns></returns>
        private double? ToNullableDouble(string val)
        {
            if (val == null) return null;

            // Spaces are removed and commas become dots before parsing, so "1 234,56" becomes
            // "1234.56" and parses as 1234.56. Text that still does not parse gives null.
            var dub = val.Trim().Replace(" ", "").Replace(",", ".");

            double result = 0;
            CultureInfo ci = CreateReaderCulture();

            // NumberStyles.Currency accepts a sign, parentheses for negatives and a currency
            // symbol, so "(15.5)" parses as -15.5.
            if (double.TryParse(dub,
                NumberStyles.Currency, ci, out result))
                return result;

            return null;
        }
        /// <summary>
        /// Builds a fresh, writable copy of the invariant culture on each call. For both number and
        /// currency formats it uses "." as the decimal separator and no group separator, and a
        /// group size of 0 means digits are not grouped. After the normalisation in
        /// ToNullableDouble, only a dot can act as the decimal point.
        /// </summary>
        private CultureInfo CreateReaderCulture()
        {
            CultureInfo readerLocale = new CultureInfo(
                CultureInfo.InvariantCulture.Name, true);
            readerLocale.NumberFormat.CurrencyGroupSeparator = "";
            int[] currGroupSizes = { 0 };
            readerLocale.NumberFormat.CurrencyGroupSizes = currGroupSizes;
            readerLocale.NumberFormat.CurrencyDecimalSeparator = ".";

            readerLocale.NumberFormat.NumberGroupSeparator = "";
            int[] numnGroupSizes = { 0 };
            readerLocale.NumberFormat.NumberGroupSizes = numnGroupSizes;
            readerLocale.NumberFormat.NumberDecimalSeparator = ".";

            CultureInfo ci = readerLocale;

            return ci;

        }
        /// <summary>
        /// Получить тип даты и времени из заданной строки.
        /// </summary>
        /// <param name="val"></param>
        /// <returns></returns>
        private DateTime? ToNullableDateTime(string val)
        {
            if (val == null) return null;

            // Three exact formats are tried first, in this order. Next comes a general
            // invariant-culture parse. Last, a plain number is read as an OLE Automation date, the
            // serial form Excel uses for dates in number-typed cells. Any failure gives null,
            // including a serial outside the range FromOADate accepts.
            string[] formats = { "dd.MM.yyyy", "dd-MM-yyyy", 
                "yyyy-MM-dd" };

            foreach (var format in formats)
            {
                DateTime dt = new DateTime();

                if (DateTime.TryParseExact(val, format, CultureInfo.InvariantCulture, DateTimeStyles.None, out dt))
                    return dt;
            }

            DateTime parsed;

            if (DateTime.TryParse(val, CultureInfo.InvariantCulture, DateTimeStyles.None, out parsed))
                return parsed;

            double d;

            // Unlike the earlier steps, this parse uses the current culture.
            if (double.TryParse(val, out d))
            {
                try
                {
                    return DateTime.FromOADate(d);
                }
                catch (ArgumentException)
                {
                    return null;
                }
            }

            return null;
        }
        /// <summary>
        /// Получить значение ячейки.
        /// </summary>
        /// <param name="workbookPart"></param>
        /// <param name="cell"></param>
        /// <returns></returns>
        private string GetCellValue(WorkbookPart workbookPart, Cell cell)
        {
            if (cell == null)
            {
                return String.Empty;
            }
            // A cell with no type, or with the String type used for formula results, returns its
            // stored text directly. When there is no CellValue element, it falls back to
            // InnerText.
            if (cell.DataType == null || cell.DataType.Value == CellValues.String) // проверяем строковое или без типа
            {
                if (cell.CellValue != null && cell.CellValue.Text != null)
                {
                    return cell.CellValue.Text;
                }
                else
                {
                    return cell.InnerText ?? string.Empty;
                }
            }
            switch (cell.DataType.Value) //проверяем какой тип записан в ячейке
            {
                // shared string = строковый
                case CellValues.SharedString:
                    // For shared strings the cell holds a number that indexes the workbook's
                    // shared string table. A non-numeric value or a missing table gives an empty
                    // string.
                    string val = cell.InnerText;
                    SharedStringTablePart sstpart = workbookPart.GetPartsOfType<SharedStringTablePart>().FirstOrDefault();

                    if (sstpart != null)
                    {
                        int ssid = -1;

                        if (int.TryParse(val, out ssid))
                        {
                            return sstpart.SharedStringTable.ElementAt(ssid).InnerText;
                        }

                    }

                    return string.Empty;

                case CellValues.Date:
                    // Date-typed cells are turned into dd.MM.yyyy text, which ToNullableDateTime
                    // later parses back with its first format.
                    var dat = ToNullableDateTime(cell.InnerText);

                    if (dat.HasValue)
                    {
                        return dat.Value.ToString("dd.MM.yyyy");
                    }

                    return string.Empty;
                // Boolean data type
                case CellValues.Boolean:
                // Number
                case CellValues.Number:
                    // Booleans and numbers come back as the raw stored text, such as "1" for true
                    // or "1234.5" in invariant notation; ToNullableDouble reads that text with its
                    // dot separator.
                    return cell.InnerText ?? String.Empty;
                // Error
                case CellValues.Error:
                    // Error cells yield an empty string.
                    break;
                // InLine Strings
                case CellValues.InlineString:
                    return cell.InlineString != null ? (cell.InlineString.InnerText ?? string.Empty) : string.Empty;
                // default
                default:
                    break;
            }

            return string.Empty;
        }
        /// <summary>
        /// Занчение ячейки для заголовка.
        /// </summary>
        /// <param name="cell"></param>
        /// <param name="colIndex"></param>
        /// <returns></returns>
        private string GetColumnLetterId(Cell cell, byte colIndex)
        {
            // The letters from the cell reference are preferred. The positional fallback counts
            // only the cells present in the row, so it matches the sheet's columns only when no
            // earlier cell is left out.
            string columnLetterId = GetColumnName(cell);

            if (string.IsNullOrEmpty(columnLetterId))
            {
                columnLetterId = GetColumnNameByIndex(colIndex);
            }

            return columnLetterId;
        }
        /// <summary>
        /// Получить наименование столбца Excel для заданной ячейки.
        /// </summary>
        /// <param name="cell"></param>
        /// <returns></returns>
        private string GetColumnName(Cell cell)
        {
            if (cell == null || cell.CellReference == null)
                return string.Empty;

            // receives "AB" cell refence name
            StringBuilder sb = new StringBuilder();
            var value = cell.CellReference.InnerText;

            // Takes the characters up to the first digit, so "AB12" gives "AB". A missing
            // reference gives an empty string, which makes GetColumnLetterId fall back to the
            // cell's position.
            for (int i = 0; i < value.Length; i++)
            {
                char chr = value[i];

                if (char.IsDigit(chr))
                {
                    break;
                }

                sb.Append(chr);
            }

            return sb.ToString();
        }
        /// <summary>
        /// Adds the index to the code of 'A' and keeps the low byte, so 0 gives "A" and 2 gives
        /// "C".
        /// </summary>
        private string GetColumnNameByIndex(byte c)
        {
            var bits = BitConverter.GetBytes(((byte)'A') + c);

            var str = ((char)bits[0]).ToString();

            return str;
        }
        #region Для чтения файла.

        private readonly string[] knownColNames = new string[] { ClmnDebtorFIO, ClmnCaseNumber, ClmnManagerFIO,
                ClmnPaymentToCourt, ClmnDebtorINN, ClmnDepositSum, ClmnDepositTransferFromCourtDate, ClmnProcedureTypeName};
        /// <summary>
        /// Layouts cached per file path for this instance. Entries are only ever added, and only
        /// after a successful scan.
        /// </summary>
        private readonly Dictionary<string, SheetCacheEntry> fileTemplatesInfo =
            new Dictionary<string, SheetCacheEntry>();

        /// <summary>
        /// Cached form of a layout: indexes and the column map only, with no document elements, so
        /// it can outlive the document it was read from.
        /// </summary>
        private class SheetCacheEntry
        {
            #region 

            public int SheetIndex { get; set; }

            public int WorkSheetIndex { get; set; }

            public int HeaderRowIndex { get; set; }

            public Dictionary<string, string> ColNameByColumnLetterId { get; set; } = new Dictionary<string, string>();

            #endregion
        }

        /// <summary>
        /// Информация по шаблону файла.
        /// </summary>
        private class SheetLocation
        {
            #region 
            /// <summary>
            /// Индекс блока данных на вкладке.
            /// </summary>
            public int SheetIndex { get; set; }
            /// <summary>
            /// Индекс вкладки, что содержит данные.
            /// </summary>
            public int WorkSheetIndex { get; set; }
            /// <summary>
            /// The data block inside the document that is currently open; it is valid only while
            /// that document stays open.
            /// </summary>
            public SheetData SheetData { get; set; }
            /// <summary>
            /// Индекс строки заголовка.
            /// </summary>
            public int HeaderRowIndex { get; set; }
            /// <summary>
            /// Наименования столбцов и их идентификаторов, например: A, B, C..
            /// </summary>
            public Dictionary<string, string> ColNameByColumnLetterId { get; set; } = new Dictionary<string, string>();

            #endregion
        }
        #endregion
    }
}
