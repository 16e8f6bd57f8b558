/*
 * Reads deposit report rows from spreadsheet workbooks through the Open XML SDK, and shows the
 * progress of a cancellable import in a dialog. SpreadsheetReader looks through the worksheets for
 * the first row that contains any recognized column name. It caches where that header was found
 * for each path and turns the rows after it into DepositReport objects one page at a time,
 * converting cell text to amounts and dates. ImportForm starts an ICancellableOperation on a
 * BackgroundWorker when it loads. It takes status and error messages from the worker thread,
 * writes them into a read-only log on the UI thread, and puts off closing until the work has
 * finished.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using App.Resources;
using App.Shared;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Spreadsheet;

namespace App.Messages {
    //Вспомогательный класс для анализа Эксель файлов
    internal class SpreadsheetReader {
        //Возможные найменования столбцов, по порядку которых будет осуществляться поиск
        private readonly string[] columnNames = {
            StringTable.cMv(),
            StringTable.bDo(),
            StringTable.Bwl(),
            StringTable.cMW(),
            StringTable.cMw(),
            StringTable.cMX(),
            StringTable.BNC(),
            StringTable.cp()
        };

        /// <summary>
        /// Maps a workbook path, compared as an exact string, to the worksheet, table and header
        /// row found for it, so later pages of the same file skip the header search. Entries are
        /// added only after a successful search and are never removed, so later reads of the same
        /// path reuse the first location found. Indices are stored instead of the SheetData object
        /// because each document is closed when ReadRows returns.
        /// </summary>
        private readonly Dictionary<string, SheetLocation> locationCache = new Dictionary<string, SheetLocation>();

        //Найменование колонки с ФИО должника
        private const string DebtorNameColumn = "ФИО должника";

        //Найменование колонки с № дела
        private const string CaseNumberColumn = "Номер дела";

        //Найменование колонки с ИНН
        private const string TaxIdColumn = "ИНН";

        //Найменование колонки с суммой указанной как оплата в суд
        private const string CourtPaymentColumn = "Оплата в суд";

        //Найменование колонки с суммой, отчисленной в депозит
        private const string DepositSumColumn = "Сумма депозита";

        //Найменование колонки с датой отчета
        private const string TransferDateColumn = "Дата перевода депозита с суда";

        //Найменование колонки с типом процедуры
        private const string ProcedureColumn = "Процедура";

        //Найменование колонки с арбитражным управляющим
        private const string TrusteeColumn = "АУ";

        //Проверяет доступность файла и его поддержку для выполнения анализа
        public void ValidateWorkbook(string path) {
            // A whitespace-only path is rejected with the same ArgumentNullException as null.
            if (path == null || string.IsNullOrWhiteSpace(path)) {
                throw new ArgumentNullException(StringTable.cMs());
            }
            if (!File.Exists(path)) {
                throw new FileNotFoundException(StringTable.cMT());
            }
            // Opens the file read-only and disposes it at once without reading anything, so the
            // only effect is that an exception from SpreadsheetDocument.Open, for a file that is
            // not a readable package, reaches the caller.
            using (SpreadsheetDocument document = SpreadsheetDocument.Open(path, false)) { }
        }

        //Получение информации об указанных строках соответствующего файла
        public PagedList<DepositReport> ReadRows(string path, int offset, int count) {
            // The checks run in this order: a missing file is reported as not found before its
            // extension is looked at, and offset and count are range-checked only for an existing
            // file with the expected suffix.
            if (path == null || string.IsNullOrWhiteSpace(path)) {
                throw new ArgumentNullException(StringTable.cMs());
            }
            if (!File.Exists(path)) {
                throw new FileNotFoundException(StringTable.cMT());
            }
            // The path is trimmed and lower-cased before the suffix test, so trailing spaces and
            // upper-case extensions are accepted.
            if (!path.Trim().ToLower().EndsWith(StringTable.cMt())) {
                throw new NotSupportedException(StringTable.cMU());
            }
            if (offset < 0) {
                throw new ArgumentOutOfRangeException(StringTable.cMu());
            }
            if (count < 0) {
                throw new ArgumentOutOfRangeException(StringTable.cMV());
            }
            // If no header is found, the empty result is returned with Limit, Offset and Items
            // left at their defaults.
            var result = new PagedList<DepositReport>();
            using (var document = SpreadsheetDocument.Open(path, false)) {
                var workbookPart = document.WorkbookPart;
                var match = GetHeaderMatch(path, workbookPart);
                if (match != null) {
                    // Limit receives the 1-based position of the header among the table's Row
                    // elements, and Skip(RowNumber) passes over the header and every row above it.
                    // For a header in the third Row element, data starts at the fourth.
                    result.Limit = match.RowNumber;
                    var emptyRows = new List<bool>();
                    // Rows are counted as stored Row elements. Rows absent from the XML take no
                    // position, so offset refers to stored rows, not to sheet row numbers.
                    foreach (var row in match.SheetContent.Elements<Row>().Skip(match.RowNumber)) {
                        bool isEmpty = IsRowEmpty(row, workbookPart);
                        emptyRows.Add(isEmpty);
                    }
                    // Only trailing empty rows are dropped; empty rows between data rows stay in
                    // the count. For example, 10 data rows followed by 2 blank ones give rowCount
                    // 10.
                    for (int index = emptyRows.Count - 1; index >= 0; index--) {
                        if (!emptyRows[index]) {
                            break;
                        }
                        emptyRows.RemoveAt(index);
                    }
                    int rowCount = emptyRows.Count;
                    // Offset carries the total number of data rows, not the requested offset.
                    result.Offset = rowCount;
                    // An offset equal to rowCount, or a count of zero, yields no items, and an
                    // offset beyond rowCount skips the loop. With rowCount 10, offset 8 and count
                    // 5, the loop reads positions 8 and 9 and returns two reports.
                    if (offset <= rowCount) {
                        int position = offset;
                        int taken = 0;
                        foreach (var dataRow in match.SheetContent.Elements<Row>().Skip(match.RowNumber).Skip(offset)) {
                            if (taken == count) {
                                break;
                            }
                            // Stops before the trimmed trailing blanks, which Skip still
                            // enumerates. Blank rows inside the range are still turned into
                            // reports with unset fields.
                            if (position >= rowCount) {
                                break;
                            }
                            DepositReport report = CreateReport(dataRow, workbookPart, match.HeaderMap);
                            result.Items.Add(report);
                            taken++;
                            position++;
                        }
                    }
                }
            }
            return result;
        }

        //Попытка получить информацию о файле из кэша или выполнение анализа и внесения информации об успешном анализе в кэш
        private HeaderMatch GetHeaderMatch(string path, WorkbookPart workbookPart) {
            // A failed search is not cached, so a file without a recognized header is searched
            // again on every call.
            var match = GetCachedMatch(path, workbookPart);
            if (match == null) {
                match = FindHeader(workbookPart);
                if (match != null && !locationCache.ContainsKey(path)) {
                    var newLocation = new SheetLocation();
                    newLocation.RowNumber = match.RowNumber;
                    // The cache keeps the same HeaderMap dictionary instance as the returned
                    // match, and GetCachedMatch hands that instance out again on every later hit
                    // for this path.
                    newLocation.HeaderMap = match.HeaderMap;
                    newLocation.SheetDataIndex = match.SheetDataIndex;
                    newLocation.WorksheetIndex = match.WorksheetIndex;
                    var location = newLocation;
                    locationCache.Add(path, location);
                }
            }
            return match;
        }

        //Попытка получить информацию по наименованию столбцов из кэша, если по файлу выполнялся анализ и он был успешным
        private HeaderMatch GetCachedMatch(string path, WorkbookPart workbookPart) {
            if (!locationCache.ContainsKey(path)) {
                return null;
            }
            // The stored indices are resolved against the newly opened document. If the file now
            // has fewer worksheet parts or tables, ElementAt throws ArgumentOutOfRangeException.
            var location = locationCache[path];
            // The cached entry holds the worksheet index found during analysis, so the same
            // worksheet part is used on a cache hit.
            var sheetData = workbookPart.WorksheetParts.ElementAt(location.WorksheetIndex).Worksheet.Descendants<SheetData>().ElementAt(location.SheetDataIndex);
            var match = new HeaderMatch();
            match.SheetContent = sheetData;
            // The match's WorksheetIndex is filled from the cached worksheet index.
            match.WorksheetIndex = location.WorksheetIndex;
            match.HeaderMap = location.HeaderMap;
            match.RowNumber = location.RowNumber;
            match.SheetDataIndex = location.SheetDataIndex;
            return match;
        }

        //Анализ файла на предмет наименования колонок и получения информации для дальнейшей работы с файлом
        private HeaderMatch FindHeader(WorkbookPart workbookPart) {
            // Walks worksheet parts, their tables and their rows in document order, and stops at
            // the first row where any cell's trimmed text exactly equals one of columnNames; one
            // recognized name is enough. headerMap maps column letters such as "C" to the matched
            // name, and unmatched columns are absent from it.
            var worksheetParts = workbookPart.WorksheetParts;
            var headerMap = new Dictionary<string, string>();
            SheetData foundSheetData = null;
            int rowNumber = 1;
            int sheetDataIndex = 0;
            // worksheetIndex advances only past worksheet parts without a header, so it ends as
            // the position of the matching part. A header in the second row of the third part
            // gives worksheetIndex 2, sheetDataIndex 0 and rowNumber 2.
            int worksheetIndex = 0;
            foreach (var worksheetPart in worksheetParts) {
                if (foundSheetData != null) {
                    break;
                }
                var sheetDataItems = worksheetPart.Worksheet.Elements<SheetData>();
                int currentSheetDataIndex = 0;
                foreach (var sheetData in sheetDataItems) {
                    if (foundSheetData != null) {
                        break;
                    }
                    rowNumber = 1;
                    foreach (var row in sheetData.Elements<Row>()) {
                        if (foundSheetData != null) {
                            break;
                        }
                        // Counts the cell elements present in the row; the count is used for the
                        // fallback letter only when a cell has no reference.
                        byte columnIndex = 0;
                        foreach (var cell in row.Elements<Cell>()) {
                            string text = GetCellText(workbookPart, cell) ?? StringTable.ao();
                            text = text.Trim();
                            if (!string.IsNullOrEmpty(text)) {
                                string columnName = GetColumnName(cell, columnIndex);
                                // Matching is ordinal and case-sensitive after trimming. A column
                                // already in the map keeps its first entry, and two different
                                // columns with the same header text are both mapped.
                                if (columnNames.Contains(text) && !headerMap.ContainsKey(columnName)) {
                                    headerMap.Add(columnName, text);
                                }
                            }
                            columnIndex++;
                        }
                        // headerMap gains entries only from the row being scanned before this
                        // check exits, so it never mixes cells from different rows.
                        if (headerMap.Any()) {
                            foundSheetData = sheetData;
                            sheetDataIndex = currentSheetDataIndex;
                            break;
                        }
                        // The counter is reset for each sheet data block, so rows scanned in
                        // earlier sheets do not add to the header row number of a later one.
                        rowNumber++;
                    }
                    currentSheetDataIndex++;
                }
                if (foundSheetData == null) {
                    worksheetIndex++;
                }
            }
            // Returns null when no worksheet has a recognized header, including a workbook with no
            // worksheet parts.
            if (foundSheetData != null) {
                var match = new HeaderMatch();
                match.SheetDataIndex = sheetDataIndex;
                match.WorksheetIndex = worksheetIndex;
                match.SheetContent = foundSheetData;
                match.RowNumber = rowNumber;
                match.HeaderMap = headerMap;
                return match;
            }
            return null;
        }

        //Проверяет, пуста ли строка
        private bool IsRowEmpty(Row row, WorkbookPart workbookPart) {
            // A row with no cell elements counts as empty, as does one whose cells are all blank
            // or whitespace.
            foreach (var cell in row.Elements<Cell>()) {
                if (!string.IsNullOrWhiteSpace(GetCellText(workbookPart, cell))) {
                    return false;
                }
            }
            return true;
        }

        //Выполняет формирование класса информации на основании строки Эксель-файла
        private DepositReport CreateReport(Row row, WorkbookPart workbookPart, Dictionary<string, string> headerMap) {
            // Each cell is routed by its column letter through headerMap, then by which
            // columnNames entry that column matched. Cells in unmapped columns are skipped, and
            // properties without a matching cell keep their defaults.
            var report = new DepositReport();
            byte columnIndex = 0;
            foreach (Cell cell in row.Elements<Cell>()) {
                string columnName = GetColumnName(cell, columnIndex);
                // If two columns carry the same header text, the later cell in the row overwrites
                // the value set from the earlier one.
                if (headerMap.ContainsKey(columnName)) {
                    var header = headerMap[columnName];
                    string value = GetCellText(workbookPart, cell);
                    value = value.Trim();
                    if (header == StringTable.cMv()) {
                        report.DebtorName = value;
                    } else if (header == StringTable.bDo()) {
                        report.CaseNumber = value;
                    } else if (header == StringTable.Bwl()) {
                        report.TaxId = value;
                    } else if (header == StringTable.cMW()) {
                        // The amount properties hold null when the text does not parse; this
                        // branch also keeps the trimmed text itself.
                        report.CourtPaymentAmount = ParseAmount(value);
                        report.CourtPayment = value;
                    } else if (header == StringTable.cMw()) {
                        report.DepositAmount = ParseAmount(value);
                        report.ProcedureName = value;
                    } else if (header == StringTable.cMX()) {
                        // For numeric cells the value arrives here as a raw serial number, which
                        // the OLE Automation fallback in ParseDate handles.
                        report.TransferDate = ParseDate(value);
                        report.Trustee = value;
                    } else if (header == StringTable.BNC()) {
                        report.Status = value;
                    } else if (header == StringTable.cp()) {
                        report.Comment = value;
                    }
                }
                columnIndex++;
            }
            return report;
        }

        //Попытка получить сумму из строкового представления
        private double? ParseAmount(string text) {
            // Null input and unparseable text both give null rather than zero, so a missing amount
            // stays distinct from 0.
            if (text == null) {
                return default;
            }
            // StringTable.d() is replaced with StringTable.ao() and StringTable.Pf() with
            // StringTable.BJ(). These are the same strings CreateAmountCulture uses as group and
            // decimal separators, so the text matches that culture before parsing.
            string normalized = text.Trim().Replace(StringTable.d(), StringTable.ao()).Replace(StringTable.Pf(), StringTable.BJ());
            var amount = 0.0;
            // NumberStyles.Currency allows surrounding whitespace, a sign, parentheses, group and
            // decimal separators and a currency symbol. A new culture is built on every call.
            if (double.TryParse(normalized, NumberStyles.Currency, CreateAmountCulture(), out amount)) {
                return amount;
            }
            return default;
        }

        //Формирование локализации для преобразования денежных значений
        private CultureInfo CreateAmountCulture() {
            // Starts from the invariant culture's name with user overrides allowed, and gives the
            // currency and number settings the same separators. A single group size of 0 means
            // digits are not grouped.
            var culture = new CultureInfo(CultureInfo.InvariantCulture.Name, true);
            culture.NumberFormat.CurrencyGroupSeparator = StringTable.ao();
            culture.NumberFormat.CurrencyGroupSizes = new int[] {
                0
            };
            culture.NumberFormat.CurrencyDecimalSeparator = StringTable.BJ();
            culture.NumberFormat.NumberGroupSeparator = StringTable.ao();
            culture.NumberFormat.NumberGroupSizes = new int[] {
                0
            };
            culture.NumberFormat.NumberDecimalSeparator = StringTable.BJ();
            return culture;
        }

        //Попытка сформировать дату из строкового представления
        private DateTime? ParseDate(string text) {
            if (text == null) {
                return default;
            }
            // Each format is tried as an exact invariant-culture parse; a general invariant-culture
            // parse follows for text matching none of them.
            string[] formats = { StringTable.ci(), StringTable.cMx(), StringTable.LocalText510() };
            foreach (string format in formats) {
                var date = default(DateTime);
                if (DateTime.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.None, out date)) {
                    return date;
                }
            }
            if (DateTime.TryParse(text, CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime parsedDate)) {
                return parsedDate;
            }

            // The last fallback reads numeric text, parsed with the current culture, as an OLE
            // Automation day count. This is how numeric cells in a date column arrive from
            // GetCellText; a value such as 45000 becomes the date that many days after the OLE
            // base date.
            if (!double.TryParse(text, out double oaDate)) {
                return default;
            }
            try {
                return DateTime.FromOADate(oaDate);
            } catch (ArgumentException) {
                return default;
            }
        }

        //Получение строкового значения ячейки Эксель файла
        private string GetCellText(WorkbookPart workbookPart, Cell cell) {
            // Returns an empty string for a null cell, for an untyped cell without text, and for
            // data types not handled below.
            if (cell == null) {
                return string.Empty;
            }
            // Untyped and plain string cells return their CellValue text, falling back to the
            // cell's whole inner text.
            if (cell.DataType == null || cell.DataType.Value == CellValues.String) {
                if (cell.CellValue != null && cell.CellValue.Text != null) {
                    return cell.CellValue.Text;
                }
                return cell.InnerText ?? string.Empty;
            }
            switch (cell.DataType.Value) {
                case CellValues.Date: {
                        // Date cells are normalized to the format StringTable.ci(), the first
                        // exact format ParseDate tries, so the text parses again in CreateReport.
                        var date = ParseDate(cell.InnerText);
                        if (date.HasValue) {
                            return date.Value.ToString(StringTable.ci());
                        }
                        return string.Empty;
                    }
                case CellValues.Boolean:
                case CellValues.Number:
                    // Numbers and booleans come back as their stored raw text, so dates saved as
                    // numeric cells arrive as serial numbers.
                    return cell.InnerText ?? string.Empty;
                case CellValues.SharedString: {
                        var text = cell.InnerText;
                        // Shared-string cells hold an index into the workbook's shared string
                        // table, and the item's InnerText joins all of its text, so rich-text runs
                        // are concatenated. A non-numeric index or a missing table gives an empty
                        // string, while an index past the end of the table makes ElementAt throw.
                        var sharedStrings = workbookPart.GetPartsOfType<SharedStringTablePart>().FirstOrDefault();
                        if (sharedStrings != null) {
                            int stringIndex = -1;
                            if (int.TryParse(text, out stringIndex)) {
                                return sharedStrings.SharedStringTable.ElementAt(stringIndex).InnerText;
                            }
                        }
                        return string.Empty;
                    }
                default:
                    return string.Empty;
            }
        }

        //Получения индекса ячейки на основании детализированного индекса
        private string GetColumnName(Cell cell, byte columnIndex) {
            // Prefers the letters of the cell's own reference, and falls back to a letter derived
            // from the cell's position in the row only when the reference is missing.
            string columnName = GetColumnReference(cell);
            if (string.IsNullOrEmpty(columnName)) {
                columnName = GetColumnLetter(columnIndex);
            }
            return columnName;
        }

        //Выполняет получение названия индекса ячейки на основании детализированного индекса
        private string GetColumnReference(Cell cell) {
            if (cell == null || cell.CellReference == null) {
                return string.Empty;
            }
            var builder = new StringBuilder();
            // Copies characters up to the first digit, so "AB12" yields "AB".
            string reference = cell.CellReference.InnerText;
            for (int index = 0; index < reference.Length; index++) {
                char symbol = reference[index];
                if (char.IsDigit(symbol)) {
                    break;
                }
                builder.Append(symbol);
            }
            return builder.ToString();
        }

        //Получение названия индекса ячейки на основании индекса
        private string GetColumnLetter(byte columnIndex) {
            // Takes the low byte of 65 plus the index as a single character, so index 0 gives "A",
            // 2 gives "C" and 26 gives "[".
            char letter = (char)BitConverter.GetBytes(65 + columnIndex)[0];
            return letter.ToString();
        }

        //Описывает файл
        private class SheetLocation {
            //Внутренний номер листа Эксель файла в рамках книги
            public int SheetDataIndex { get; set; }

            //Исходный номер листа Эксель файла
            public int WorksheetIndex { get; set; }

            //Внутренний номер строки Эксель файла в рамках приложения
            public int RowNumber { get; set; }

            //Индексы колонок связанных названий для анализируемого файла
            public Dictionary<string, string> HeaderMap { get; set; } = new Dictionary<string, string>();
        }

        //Описывает данные об анализе Эксель-файла
        private class HeaderMatch {
            //Индекс таблицы в файле
            public int SheetDataIndex { get; set; }

            //Индекс листа в книге
            public int WorksheetIndex { get; set; }

            //Таблица в файле
            public SheetData SheetContent { get; set; }

            //Собрание индексов столбцов для разово анализа в процессе заполнения информации в объекты
            public Dictionary<string, string> HeaderMap { get; set; } = new Dictionary<string, string>();

            //Номер строки, с которой начинаются данные
            public int RowNumber { get; set; }
        }
    }

    //Формы обратной связи с пользователем
    internal sealed class ImportForm : System.Windows.Forms.Form {
        /// <summary>
        /// Handlers are registered with the operation before the controls exist. ShowStatus and
        /// AppendLog drop messages until the window handle is created, so early messages are not
        /// written. The worker is started only from OnFormLoad.
        /// </summary>
        public ImportForm(ICancellableOperation operation) {
            this.operation = operation;
            this.operation.StatusChanged(ShowStatus);
            this.operation.ErrorRaised(AppendLog);
            cancellation = new System.Threading.CancellationTokenSource();
            worker = new System.ComponentModel.BackgroundWorker();
            worker.DoWork += OnDoWork;
            worker.RunWorkerCompleted += OnWorkCompleted;
            InitializeComponent();
        }

        //После завершения процедуры сохранения отчетов, освобождаем форму
        private void OnWorkCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e) {
            // Runs on the UI thread after Execute returns. The button text set in OnFormLoad is
            // switched back, and any close that OnFormClosing put off is carried out now; IsBusy
            // is already false here, so this Close is not cancelled again.
            closeButton.Text = StringTable.bv();
            if (closeRequested) {
                Close();
            }
        }

        //Во время процедуры сохранения отчетов, делаем доступным процесс сохранения в других потоках
        private void OnDoWork(object sender, System.ComponentModel.DoWorkEventArgs e) {
            // Runs on the worker thread. The operation receives the token source itself and must
            // check it for cancellation to take effect.
            operation.Execute(cancellation);
        }

        //Вывод ошибки в журнал на форме
        public void AppendLog(string message) {
            // Messages that arrive before the handle exists or after disposal are dropped. Invoke
            // is synchronous, so the calling worker thread waits until the line has been written
            // on the UI thread.
            if (!IsReady()) {
                return;
            }
            if (InvokeRequired) {
                Invoke(new System.Action(() => {
                    WriteError(message);
                }));
            } else {
                WriteError(message);
            }
        }

        //Вывод ошибки в журнал на форме
        private void WriteError(string message) {
            // A separator is added before every entry except the first, so the log never starts
            // with one.
            if (logTextBox.Text.Length > 0) {
                logTextBox.AppendText(StringTable.CachedString745());
            }
            var line = new StringBuilder();
            line.Append(DateTime.Now.ToString(StringTable.c()));
            line.Append(StringTable.CachedString927());
            line.Append(message ?? string.Empty);
            // Setting SelectionColor before AppendText colors only the appended error line;
            // restoring ForeColor afterwards keeps later status lines in the default color.
            logTextBox.SelectionColor = System.Drawing.Color.Red;
            logTextBox.AppendText(line.ToString());
            logTextBox.SelectionColor = logTextBox.ForeColor;
            logTextBox.ScrollToCaret();
        }

        //Вывод информации в журнал на форме
        public void ShowStatus(string status) {
            if (!IsReady()) {
                return;
            }
            if (InvokeRequired) {
                Invoke(new System.Action(() => {
                    WriteStatus(status);
                }));
            } else {
                WriteStatus(status);
            }
        }

        //Вывод информации в журнал на форме
        private void WriteStatus(string status) {
            // Uses the same layout as WriteError (separator, timestamp,
            // StringTable.CachedString927() and message) but in the default color.
            if (logTextBox.Text.Length > 0) {
                logTextBox.AppendText(StringTable.CachedString745());
            }
            logTextBox.AppendText(DateTime.Now.ToString(StringTable.c()));
            logTextBox.AppendText(StringTable.CachedString927());
            logTextBox.AppendText(status ?? string.Empty);
            logTextBox.ScrollToCaret();
        }

        //Необходимо отключать закрытие формы и отработку горячих клавиш во время работы процесса сохранения отчетов
        public void SetBusy(bool enabled) {
            // Uses the same thread marshalling as AppendLog. Passing false hides the control box
            // and disables the close button, and true restores both.
            if (!IsReady()) {
                return;
            }
            if (InvokeRequired) {
                Invoke(new System.Action(() => {
                    ApplyBusy(enabled);
                }));
            } else {
                ApplyBusy(enabled);
            }
        }

        //Необходимо отключать закрытие формы и отработку горячих клавиш во время работы процесса сохранения отчетов
        private void ApplyBusy(bool enabled) {
            ControlBox = enabled;
            closeButton.Enabled = enabled;
        }

        //Проверяет готовность формы к работе
        private bool IsReady() {
            // All three conditions must hold before writing to the log, since Invoke needs a live
            // window handle.
            if (Disposing) {
                return false;
            }
            if (IsDisposed) {
                return false;
            }
            if (!IsHandleCreated) {
                return false;
            }
            return true;
        }

        //Отменяем ход процесса
        private void OnCloseClick(object sender, EventArgs e) {
            CancelOrClose();
        }

        //Если процесс запущен, не закрываем форму
        private void OnFormClosing(object sender, FormClosingEventArgs e) {
            // While the worker runs, closing is refused and remembered; OnWorkCompleted closes the
            // form once Execute returns.
            if (worker.IsBusy) {
                e.Cancel = true;
                closeRequested = true;
            }
        }

        //Запускаем процесс сохранения отчетов, как только форма будет загружена
        private void OnFormLoad(object sender, EventArgs e) {
            // The button text changes for the duration of the work, and RunWorkerAsync runs
            // OnDoWork on a thread-pool thread.
            closeButton.Text = StringTable.CachedString792();
            worker.RunWorkerAsync();
        }

        //Нажатие горячих клавиш
        private void OnKeyDown(object sender, KeyEventArgs e) {
            // KeyPreview, set in InitializeComponent, lets the form see Escape before the focused
            // control does.
            if (e.KeyCode == Keys.Escape) {
                CancelOrClose();
            }
        }

        //Отменяем ход процесса
        private void CancelOrClose() {
            // While busy, cancellation is only requested. Setting DialogResult on a modal form
            // starts a close, which OnFormClosing cancels and records, so the form closes in
            // OnWorkCompleted after the operation stops. When idle, the form closes at once.
            if (worker.IsBusy) {
                closeRequested = true;
                cancellation.Cancel();
                DialogResult = DialogResult.Cancel;
                return;
            }
            Close();
        }

        protected override void Dispose(bool disposing) {
            // The token source and worker are disposed, and the handlers are passed to
            // StatusChanged2 and ErrorRaised2, on every call regardless of disposing; only
            // components depends on that flag.
            cancellation.Dispose();
            worker.Dispose();
            operation.StatusChanged2(ShowStatus);
            operation.ErrorRaised2(AppendLog);
            if (disposing && components != null) components.Dispose();
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds a log box that fills the window and a close button anchored bottom-right whose
        /// DialogResult is OK. The KeyPreview setting and the Load, FormClosing and KeyDown
        /// handlers wired here drive the start, cancel and close logic above.
        /// </summary>
        private void InitializeComponent() {
            closeButton = new System.Windows.Forms.Button();
            logTextBox = new System.Windows.Forms.RichTextBox();
            SuspendLayout();
            closeButton.Anchor =
                ((System.Windows.Forms.AnchorStyles) ((System.Windows.Forms.AnchorStyles.Bottom |
                                                       System.Windows.Forms.AnchorStyles.Right)));
            closeButton.DialogResult = System.Windows.Forms.DialogResult.OK;
            closeButton.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Regular,
                                                System.Drawing.GraphicsUnit.Point, 204);
            closeButton.Location = new System.Drawing.Point(567, 337);
            closeButton.Name = StringTable.CachedString793();
            closeButton.Size = new System.Drawing.Size(128, 23);
            closeButton.TabIndex = 8;
            closeButton.Text = StringTable.bv();
            closeButton.UseVisualStyleBackColor = true;
            closeButton.Click += OnCloseClick;
            logTextBox.Anchor =
                ((System.Windows.Forms.AnchorStyles) ((System.Windows.Forms.AnchorStyles.Top |
                                                       System.Windows.Forms.AnchorStyles.Bottom |
                                                       System.Windows.Forms.AnchorStyles.Left |
                                                       System.Windows.Forms.AnchorStyles.Right)));
            logTextBox.BackColor = System.Drawing.SystemColors.Control;
            logTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
            logTextBox.DetectUrls = false;
            logTextBox.Font = new System.Drawing.Font(StringTable.bs(), 11.25f, System.Drawing.FontStyle.Regular,
                                                System.Drawing.GraphicsUnit.Point, 204);
            logTextBox.Location = new System.Drawing.Point(13, 13);
            logTextBox.Name = StringTable.bx();
            logTextBox.ReadOnly = true;
            logTextBox.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.ForcedVertical;
            logTextBox.Size = new System.Drawing.Size(682, 318);
            logTextBox.TabIndex = 9;
            logTextBox.Text = StringTable.ao();
            AutoScaleDimensions = new System.Drawing.SizeF(96f, 96f);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            ClientSize = new System.Drawing.Size(707, 370);
            Controls.Add(logTextBox);
            Controls.Add(closeButton);
            KeyPreview = true;
            MaximizeBox = false;
            MinimizeBox = false;
            MinimumSize = new System.Drawing.Size(723, 409);
            Name = StringTable.cMY();
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            Text = StringTable.cMy();
            FormClosing += OnFormClosing;
            Load += OnFormLoad;
            KeyDown += OnKeyDown;
            ResumeLayout(false);
        }

        /// <summary>
        /// Used from the worker thread in OnDoWork and from the UI thread in the constructor and
        /// Dispose.
        /// </summary>
        private ICancellableOperation operation;
        private System.Threading.CancellationTokenSource cancellation;
        private System.ComponentModel.BackgroundWorker worker;
        /// <summary>
        /// Set by a close attempt while the worker is busy and read in OnWorkCompleted; nothing
        /// resets it.
        /// </summary>
        private bool closeRequested;
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Button closeButton;
        private System.Windows.Forms.RichTextBox logTextBox;
    }
}
