/*
 * Builds report tables for the document identified by a Guid. ArbitratorInsuranceReport and
 * ArbitratorInsuranceSummary each load a mail data set, pass it through TableCleaner.CleanRows and
 * fill a four-column TableWriter: one header row, then either the sorted data rows or a single
 * filler row. InsuranceDetailReport loads a procedure row, its manager row and its procedure-type
 * row in the constructor, and BuildReport then writes caption/value pairs into a two-column
 * CellGrid in a fixed order. The insurance pairs come either from a parsed policy list or from two
 * separate manager fields. In every class the constructor must run before BuildReport, and
 * BuildReport creates the Font and grid that every row helper reads. ReportLabels holds caption
 * text as string constants.
 */
using App.Appointments;
using App.Data4;
using App.Elements;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;
using Documents;
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;

namespace Reporting2
{
    /// <summary>
    /// Таблица строк документа
    /// </summary>
    [ComVisible(true)]
    public class ArbitratorInsuranceReport
    {
        /// <summary>
        /// Set only through the constructor; BuildReport passes it both to the document lookup and
        /// to TableCleaner.CleanRows.
        /// </summary>
        private Guid guid; //идентификатор для редактирования
        /// <summary>
        /// Null until BuildReport runs; every cell built afterward shares this one 10-point font
        /// instance, so the row helpers must not be called before BuildReport.
        /// </summary>
        private Font font; //пременная со шрифтом
        /// <summary>
        /// Replaced with a new TableWriter on each BuildReport call, so a second call returns a new
        /// table rather than adding to the earlier one.
        /// </summary>
        private TableWriter grid; //реультирующая таблица
        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="guid">идентификатор для редактирования</param>
        public ArbitratorInsuranceReport(Guid guid)
        {
            // Four header captions, one per column. Their order must match the cell order in
            // AddOrganizer, AddHeader1 and AddHeader2, which index these arrays by position 0 to
            // 3.
            this.Header = new[]
            {
                StringTable.CCz(),
                StringTable.@and(),
                StringTable.CcA(),
                StringTable.Cca()
            };
            // Width passed to every cell in the matching column. The array must keep four entries,
            // because the row builders read indexes 0 through 3 directly.
            this.ColumnWidth = new[]
            {
                76.25f,
                49.6f,
                233f,
                119.62f
            };
            this.Guid = guid;
        }

        /// <summary>
        /// Идентификатор для редактирования
        /// </summary>
        private Guid Guid
        {
            get
            {
                return this.guid;
            }
            set
            {
                this.guid = value;
            }
        }
        /// <summary>
        /// Класс для работы с шрифтом
        /// </summary>
        private Font Font
        {
            get
            {
                return this.font;
            }
            set
            {
                this.font = value;
            }
        }
        /// <summary>
        /// Результирующая таблица
        /// </summary>
        private TableWriter Grid
        {
            get
            {
                return this.grid;
            }
            set
            {
                this.grid = value;
            }
        }
        /// <summary>
        /// Заголовки верхней строки таблицы
        /// </summary>
        private readonly string[] Header;
        /// <summary>
        /// Ширина каждой колонки
        /// </summary>
        private readonly float[] ColumnWidth;
        /// <summary>
        /// Выводит результирующую таблицу
        /// </summary>
        public TableWriter BuildReport()
        {
            // Created before any row is added, since each TextCell receives this.Font when it is
            // constructed.
            this.Font = new Font(StringTable.RL(), 10f);
            this.Grid = new TableWriter();
            // Set to 4, the same count as the Header and ColumnWidth entries.
            this.Grid.RowCount = 4;
            // Loads the data set for this Guid, passing null as the second argument.
            IncomingMailDataSet biddingsplots = DocumentRepository.GetDocumentsWithConnection(this.Guid, null);
            TableCleaner miscellaneous = new TableCleaner();
            DataTable dataTable = biddingsplots.IncomingMailTable;
            // Runs before the header is added and before the emptiness check and sort below.
            miscellaneous.CleanRows(ref dataTable, this.Guid);
            // The header row is always added first, so the finished table has at least two rows:
            // the header plus either the data rows or the single filler row.
            this.AddHeader1();
            if (biddingsplots.IncomingMailTable.Any())
            {
                // Sorts newest first by ReceivedOn, and a null date counts as DateTime.MinValue so
                // undated rows go last. Within one date, rows are ordered by Size descending, and
                // a null Size counts as long.MaxValue so it comes first. Example: rows (day 2,
                // size 10), (no date, size 3) and (day 2, no size) come out as (day 2, no size),
                // (day 2, 10), (no date, 3).
                List<IncomingMailDataSet.IncomingMailRow> list = TypedTableBaseExtensions.OrderByDescending(biddingsplots.IncomingMailTable, x => !x.IsReceivedOnNull() ? x.ReceivedOn : DateTime.MinValue).ThenByDescending(x => x.IsSizeNull() ? long.MaxValue : x.Size).ToList();
                this.AddOrganizer(list);
            }
            else
            {
                // Reached when the table has no rows, so the table still gets one body row under
                // the header.
                this.AddEmptyTableString();
            }
            return this.Grid;
        }
        /// <summary>
        /// Метод формирует пустую строку без значимых параметров 
        /// </summary>
        private void AddEmptyTableString()
        {
            // Delegates to AddHeader2, which builds the filler row.
            this.AddHeader2();
        }
        /// <summary>
        /// Метод формирует все строки таблицы
        /// </summary>
        /// <param name="clarifications">список строк</param>
        private void AddOrganizer(List<IncomingMailDataSet.IncomingMailRow> clarifications)
        {
            // Walks the list in order, so the body rows keep the newest-first order set in
            // BuildReport.
            List<IncomingMailDataSet.IncomingMailRow>.Enumerator enumerator = clarifications.GetEnumerator();
            while (enumerator.MoveNext())
            {
                IncomingMailDataSet.IncomingMailRow current = enumerator.Current;
                this.AddOrganizer(current);
            }
        }
        /// <summary>
        /// Методы последовательного добавления строк в таблицу
        /// </summary>
        /// <param name="biddingsplots">строка данных</param>
        private void AddOrganizer(IncomingMailDataSet.IncomingMailRow biddingsplots)
        {
            // Always builds exactly four cells in column order. A null field becomes the
            // StringTable.ao() text, so each row stays aligned with the four header cells.
            List<TextCell> list = new List<TextCell>();
            if (!biddingsplots.IsReceivedOnNull())
            {
                // The date is formatted with the StringTable.ci() format string, the same one
                // InsuranceDetailReport uses for policy dates.
                list.Add(new TextCell(biddingsplots.ReceivedOn.ToString(StringTable.ci()), this.Font, 0, 0, ContentAlignment.TopLeft, true, false, 0, this.ColumnWidth[0], CellKind.Default));
            }
            else
            {
                list.Add(new TextCell(StringTable.ao(), this.Font, 0, 0, ContentAlignment.TopLeft, true, false, 0, this.ColumnWidth[0], CellKind.Default));
            }
            if (!biddingsplots.IsSubjectNull())
            {
                list.Add(new TextCell(biddingsplots.Subject, this.Font, 0, 0, ContentAlignment.TopLeft, true, false, 0, this.ColumnWidth[1], CellKind.Default));
            }
            else
            {
                list.Add(new TextCell(StringTable.ao(), this.Font, 0, 0, ContentAlignment.TopLeft, true, false, 0, this.ColumnWidth[1], CellKind.Default));
            }
            if (!biddingsplots.IsBodyNull())
            {
                list.Add(new TextCell(biddingsplots.Body, this.Font, 0, 0, ContentAlignment.TopLeft, true, false, 0, this.ColumnWidth[2], CellKind.Default));
            }
            else
            {
                list.Add(new TextCell(StringTable.ao(), this.Font, 0, 0, ContentAlignment.TopLeft, true, false, 0, this.ColumnWidth[2], CellKind.Default));
            }
            if (!biddingsplots.IsSenderNull())
            {
                list.Add(new TextCell(biddingsplots.Sender, this.Font, 0, 0, ContentAlignment.TopLeft, true, false, 0, this.ColumnWidth[3], CellKind.Default));
            }
            else
            {
                list.Add(new TextCell(StringTable.ao(), this.Font, 0, 0, ContentAlignment.TopLeft, true, false, 0, this.ColumnWidth[3], CellKind.Default));
            }
            // Appends the row after the header and any earlier data rows.
            this.Grid.Rows.Add(list);
        }
        /// <summary>
        /// Пустая строка в случае если таблица не существует
        /// </summary>
        private void AddHeader2()
        {
            // Every cell gets the StringTable.ao() text, the same text used for null fields in
            // AddOrganizer; only the column widths differ from cell to cell.
            List<TextCell> item = new List<TextCell>
            {
                new TextCell(StringTable.ao(), this.Font, 0, 0, ContentAlignment.TopLeft, true, false, 0, this.ColumnWidth[0], CellKind.Default),
                new TextCell(StringTable.ao(), this.Font, 0, 0, ContentAlignment.TopLeft, true, false, 0, this.ColumnWidth[1], CellKind.Default),
                new TextCell(StringTable.ao(), this.Font, 0, 0, ContentAlignment.TopLeft, true, false, 0, this.ColumnWidth[2], CellKind.Default),
                new TextCell(StringTable.ao(), this.Font, 0, 0, ContentAlignment.TopLeft, true, false, 0, this.ColumnWidth[3], CellKind.Default)
            };
            this.Grid.Rows.Add(item);
        }
        /// <summary>
        /// Методы формирования "шапки" таблицы
        /// </summary>
        private void AddHeader1()
        {
            // Header cells pass 1 where data cells pass 0 and are centred at the top instead of
            // left-aligned. Otherwise they use the same font, flags and widths as body cells.
            List<TextCell> item = new List<TextCell>
            {
                new TextCell(this.Header[0], this.Font, 1, 0, ContentAlignment.TopCenter, true, false, 0, this.ColumnWidth[0], CellKind.Default),
                new TextCell(this.Header[1], this.Font, 1, 0, ContentAlignment.TopCenter, true, false, 0, this.ColumnWidth[1], CellKind.Default),
                new TextCell(this.Header[2], this.Font, 1, 0, ContentAlignment.TopCenter, true, false, 0, this.ColumnWidth[2], CellKind.Default),
                new TextCell(this.Header[3], this.Font, 1, 0, ContentAlignment.TopCenter, true, false, 0, this.ColumnWidth[3], CellKind.Default)
            };
            this.Grid.Rows.Add(item);
        }
    }
    /// <summary>
    /// Таблица строк документа
    /// </summary>
    [ComVisible(true)]
    public class ArbitratorInsuranceSummary
    {
        /// <summary>
        /// Same role as in ArbitratorInsuranceReport; here it keys the RecordRepository3 lookup and
        /// the CleanRows call.
        /// </summary>
        private Guid guid; //идентификатор для редактирования
        private Font font; //пременная со шрифтом
        private TableWriter grid; //реультирующая таблица
        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="guid">идентификатор для редактирования</param>
        public ArbitratorInsuranceSummary(Guid guid)
        {
            // Differs from ArbitratorInsuranceReport only in the first and third captions. The
            // widths are identical, so the two tables line up column for column.
            this.Header = new[]
            {
                StringTable.CcB(),
                StringTable.@and(),
                StringTable.BwH(),
                StringTable.Cca()
            };
            this.ColumnWidth = new[]
            {
                76.25f,
                49.6f,
                233f,
                119.62f
            };
            this.Guid = guid;
        }
        /// <summary>
        /// Идентификатор для редактирования
        /// </summary>
        private Guid Guid
        {
            get
            {
                return this.guid;
            }
            set
            {
                this.guid = value;
            }
        }
        /// <summary>
        /// Класс для работы с шрифтом
        /// </summary>
        private Font Font
        {
            get
            {
                return this.font;
            }
            set
            {
                this.font = value;
            }
        }
        /// <summary>
        /// Результирующая таблица
        /// </summary>
        private TableWriter Grid
        {
            get
            {
                return this.grid;
            }
            set
            {
                this.grid = value;
            }
        }
        /// <summary>
        /// Заголовки верхней строки таблицы
        /// </summary>
        private readonly string[] Header;
        /// <summary>
        /// Ширина каждой колонки
        /// </summary>
        private readonly float[] ColumnWidth;
        /// <summary>
        /// Выводит результирующую таблицу
        /// </summary>
        public TableWriter BuildReport()
        {
            this.Font = new Font(StringTable.RL(), 10f);
            this.Grid = new TableWriter();
            this.Grid.RowCount = 4;
            // Loads a MailOutDataSet for this Guid through RecordRepository3, passing null as the
            // second argument.
            MailOutDataSet auctionparticipants = RecordRepository3.LoadByGuidOn(this.Guid, null);
            TableCleaner miscellaneous = new TableCleaner();
            DataTable dataTable = auctionparticipants.MailOutTable;
            miscellaneous.CleanRows(ref dataTable, this.Guid);
            this.AddHeader1();
            if (auctionparticipants.MailOutTable.Any())
            {
                // Same ordering rule as the other report, but keyed on CreatedOn instead of
                // ReceivedOn: undated rows go last, and within a date a null Size comes first.
                List<MailOutDataSet.MailOutRow> list = TypedTableBaseExtensions.OrderByDescending(auctionparticipants.MailOutTable, x => !x.IsCreatedOnNull() ? x.CreatedOn : DateTime.MinValue).ThenByDescending(x => x.IsSizeNull() ? long.MaxValue : x.Size).ToList();
                this.AddOrganizer(list);
            }
            else
            {
                this.AddEmptyTableString();
            }
            return this.Grid;
        }
        /// <summary>
        /// Метод формирует пустую строку без значимых параметров 
        /// </summary>
        private void AddEmptyTableString()
        {
            this.AddHeader2();
        }
        /// <summary>
        /// Метод формирует все строки таблицы
        /// </summary>
        /// <param name="clarifications">список строк</param>
        private void AddOrganizer(List<MailOutDataSet.MailOutRow> clarifications)
        {
            List<MailOutDataSet.MailOutRow>.Enumerator enumerator = clarifications.GetEnumerator();
            while (enumerator.MoveNext())
            {
                MailOutDataSet.MailOutRow current = enumerator.Current;
                this.AddOrganizer(current);
            }
        }
        /// <summary>
        /// Методы последовательного добавления строк в таблицу
        /// </summary>
        /// <param name="biddingsplots">строка данных</param>
        private void AddOrganizer(MailOutDataSet.MailOutRow biddingsplots)
        {
            List<TextCell> list = new List<TextCell>();
            if (!biddingsplots.IsCreatedOnNull())
            {
                // CreatedOn fills the first column here where the other report uses ReceivedOn;
                // the rest of the row is built the same way.
                list.Add(new TextCell(biddingsplots.CreatedOn.ToString(StringTable.ci()), this.Font, 0, 0, ContentAlignment.TopLeft, true, false, 0, this.ColumnWidth[0], CellKind.Default));
            }
            else
            {
                list.Add(new TextCell(StringTable.ao(), this.Font, 0, 0, ContentAlignment.TopLeft, true, false, 0, this.ColumnWidth[0], CellKind.Default));
            }
            if (!biddingsplots.IsSubjectNull())
            {
                list.Add(new TextCell(biddingsplots.Subject, this.Font, 0, 0, ContentAlignment.TopLeft, true, false, 0, this.ColumnWidth[1], CellKind.Default));
            }
            else
            {
                list.Add(new TextCell(StringTable.ao(), this.Font, 0, 0, ContentAlignment.TopLeft, true, false, 0, this.ColumnWidth[1], CellKind.Default));
            }
            if (!biddingsplots.IsBodyNull())
            {
                list.Add(new TextCell(biddingsplots.Body, this.Font, 0, 0, ContentAlignment.TopLeft, true, false, 0, this.ColumnWidth[2], CellKind.Default));
            }
            else
            {
                list.Add(new TextCell(StringTable.ao(), this.Font, 0, 0, ContentAlignment.TopLeft, true, false, 0, this.ColumnWidth[2], CellKind.Default));
            }
            if (!biddingsplots.IsSenderNull())
            {
                list.Add(new TextCell(biddingsplots.Sender, this.Font, 0, 0, ContentAlignment.TopLeft, true, false, 0, this.ColumnWidth[3], CellKind.Default));
            }
            else
            {
                list.Add(new TextCell(StringTable.ao(), this.Font, 0, 0, ContentAlignment.TopLeft, true, false, 0, this.ColumnWidth[3], CellKind.Default));
            }
            this.Grid.Rows.Add(list);
        }
        /// <summary>
        /// Пустая строка в случае если таблица не существует
        /// </summary>
        private void AddHeader2()
        {
            // Filler row for an empty table, with the StringTable.ao() text in all four columns.
            List<TextCell> item = new List<TextCell>
            {
                new TextCell(StringTable.ao(), this.Font, 0, 0, ContentAlignment.TopLeft, true, false, 0, this.ColumnWidth[0], CellKind.Default),
                new TextCell(StringTable.ao(), this.Font, 0, 0, ContentAlignment.TopLeft, true, false, 0, this.ColumnWidth[1], CellKind.Default),
                new TextCell(StringTable.ao(), this.Font, 0, 0, ContentAlignment.TopLeft, true, false, 0, this.ColumnWidth[2], CellKind.Default),
                new TextCell(StringTable.ao(), this.Font, 0, 0, ContentAlignment.TopLeft, true, false, 0, this.ColumnWidth[3], CellKind.Default)
            };
            this.Grid.Rows.Add(item);
        }
        /// <summary>
        /// Методы формирования "шапки" таблицы
        /// </summary>
        private void AddHeader1()
        {
            List<TextCell> item = new List<TextCell>
            {
                new TextCell(this.Header[0], this.Font, 1, 0, ContentAlignment.TopCenter, true, false, 0, this.ColumnWidth[0], CellKind.Default),
                new TextCell(this.Header[1], this.Font, 1, 0, ContentAlignment.TopCenter, true, false, 0, this.ColumnWidth[1], CellKind.Default),
                new TextCell(this.Header[2], this.Font, 1, 0, ContentAlignment.TopCenter, true, false, 0, this.ColumnWidth[2], CellKind.Default),
                new TextCell(this.Header[3], this.Font, 1, 0, ContentAlignment.TopCenter, true, false, 0, this.ColumnWidth[3], CellKind.Default)
            };
            this.Grid.Rows.Add(item);
        }
    }
    /// <summary>
    /// Таблица сведений об арбитражном управляющем
    /// </summary>
    [ComVisible(true)]
    public class InsuranceDetailReport
    {
        /// <summary>
        /// Loaded once in the constructor; BuildReport and AddInsurance read its text and date
        /// fields.
        /// </summary>
        private ManagerProcedureDataSet.ManagerProcedureRow procedure; //строка процедуры
        /// <summary>
        /// Supplies the captions' values in BuildReport and the insurance fields read in
        /// AddInsurance.
        /// </summary>
        private ManagerDataSet.ManagerRow manager; //строка управляющего
        /// <summary>
        /// IsSpecialStatus reads either NewProcedureTypeId or ProcedureTypeId from this record.
        /// </summary>
        private RecordSet2.ProcedureTypeRecord procedureType; //строка типа процедуры
        private Font font; //переменная со шрифтом
        /// <summary>
        /// Unlike the mail reports, each row here holds two cells: a caption and a value.
        /// </summary>
        private CellGrid grid; //результирующая таблица
        /// <summary>
        /// Holds only the row most recently built by AddRow. After the call it refers to the same
        /// list already added to Grid, so changing it afterward would alter that row.
        /// </summary>
        private List<TextCell> currentRow;
        /// <summary>
        /// Строка процедуры
        /// </summary>
        private ManagerProcedureDataSet.ManagerProcedureRow Procedure
        {
            get
            {
                return this.procedure;
            }
            set
            {
                this.procedure = value;
            }
        }
        /// <summary>
        /// Строка управляющего
        /// </summary>
        private ManagerDataSet.ManagerRow Manager
        {
            get
            {
                return this.manager;
            }
            set
            {
                this.manager = value;
            }
        }
        private RecordSet2.ProcedureTypeRecord ProcedureType
        {
            get
            {
                return this.procedureType;
            }
            set
            {
                this.procedureType = value;
            }
        }
        /// <summary>
        /// Переменная со шрифтом
        /// </summary>
        private Font Font
        {
            get
            {
                return this.font;
            }
            set
            {
                this.font = value;
            }
        }
        /// <summary>
        /// Результирующая таблица
        /// </summary>
        private CellGrid Grid
        {
            get
            {
                return this.grid;
            }
            set
            {
                this.grid = value;
            }
        }
        private List<TextCell> CurrentRow
        {
            get
            {
                return this.currentRow;
            }
            set
            {
                this.currentRow = value;
            }
        }
        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="guid">идентификатор процедуры</param>
        public InsuranceDetailReport(Guid guid)
        {
            // Each lookup takes the first row of its result, so the constructor relies on each
            // query returning at least one row. The manager and procedure-type lookups use IDs
            // read from the procedure row, so this line must run first.
            this.Procedure = ProcedureService.LoadByIdentifier(guid).ManagerProcedures[0];
            this.Manager = RecordQueries.LoadByIdInTransaction(this.Procedure.ManagerId, null, null).Managers[0];
            // The procedure type is looked up through the procedure's DebtorId, not through the
            // procedure's own ID.
            this.ProcedureType = DebtorRepository2.LoadById(this.Procedure.DebtorId).ProcedureTypes[0];
        }
        /// <summary>
        /// Формирует результирующую таблицу
        /// </summary>
        /// <returns></returns>
        public CellGrid BuildReport()
        {
            // A fresh font and grid are made on each call; AddRow reads both, so no row may be
            // added before this.
            this.Font = new Font(StringTable.RL(), 10f);
            this.Grid = new CellGrid();
            // Set to 2, matching the caption and value cells that AddRow builds.
            this.Grid.RowCount = 2;
            // Fixed row order: two manager rows, the insurance block, two optional procedure rows,
            // then one more manager row. Column16 and Column17 are used as they are, while the
            // later values pass through ValueOrDefault.
            this.AddRow(StringTable.Ccb(), this.Manager.Column16);
            this.AddRow(StringTable.CcC(), this.Manager.Column17);
            this.AddInsurance();
            // The two procedure rows are skipped when IsSpecialStatus finds one of its two special
            // types.
            if (!this.IsSpecialStatus())
            {
                this.AddRow(StringTable.Ccc(), this.ValueOrDefault(this.Procedure.TextValue4));
                this.AddRow(StringTable.CcD(), this.ValueOrDefault(this.Procedure.TextValue3));
            }
            this.AddRow(StringTable.Ccd(), this.ValueOrDefault(this.Manager.Column25));
            return this.Grid;
        }
        /// <summary>
        /// Проверяет, относится ли тип процедуры к особым видам
        /// </summary>
        public bool IsSpecialStatus()
        {
            bool result;
            // When HasNewProcedureType is set, only NewProcedureTypeId is compared; otherwise
            // ProcedureTypeId is. The result is true when the chosen ID equals the GUID of
            // OwnershipType2.Exempt or of OwnershipType2.Limited.
            if (this.ProcedureType.HasNewProcedureType)
            {
                result = (this.ProcedureType.NewProcedureTypeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Exempt) || this.ProcedureType.NewProcedureTypeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Limited));
            }
            else
            {
                result = (this.ProcedureType.ProcedureTypeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Exempt) || this.ProcedureType.ProcedureTypeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Limited));
            }
            return result;
        }
        /// <summary>
        /// Adds one two-cell row, with the caption at the top left and the value vertically centred
        /// at the left. Width 0f is passed instead of a column width.
        /// </summary>
        private void AddRow(string caption, string value)
        {
            this.CurrentRow = new List<TextCell>();
            this.CurrentRow.Add(new TextCell(caption, this.Font, 0, 0, ContentAlignment.TopLeft, true, false, 0, 0f, CellKind.Default));
            this.CurrentRow.Add(new TextCell(value, this.Font, 0, 0, ContentAlignment.MiddleLeft, true, false, 0, 0f, CellKind.Default));
            this.Grid.Rows.Add(this.CurrentRow);
        }
        /// <summary>
        /// Отображает договоры страхования, действующие в период процедуры,
        /// либо сведения о страховании из строки управляющего.
        /// </summary>
        private void AddInsurance()
        {
            // Manager's policy list text. An empty value sends control to the else branch, which
            // reads two separate manager fields instead of parsed policies.
            string str = RecordHelper.GetRowString(this.Manager, StringTable.brx(), RecordHelper.ValueFormat.Text);
            // Four procedure dates define the window a policy must cover. rangeEnd and rangeStart
            // start from the first and third dates and may be overridden below.
            DateTime rangeEnd = RecordHelper.GetRowDate(this.Procedure, StringTable.vm());
            DateTime dateTime = RecordHelper.GetRowDate(this.Procedure, StringTable.vM());
            DateTime rangeStart = RecordHelper.GetRowDate(this.Procedure, StringTable.vo());
            DateTime dateTime2 = RecordHelper.GetRowDate(this.Procedure, StringTable.aoj());
            string format = StringTable.CcE();
            // Stays true only while no insurance row has been written; if it is still true at the
            // end, the two fallback rows are added.
            bool flag = true;
            if (!string.IsNullOrEmpty(str))
            {
                // A dateTime other than DateTime.MinValue replaces the default rangeEnd.
                if (DateTime.Compare(dateTime, DateTime.MinValue) != 0)
                {
                    rangeEnd = dateTime;
                }
                // A later dateTime2 replaces rangeStart, so the window starts at the later of the
                // two dates.
                if (DateTime.Compare(dateTime2, rangeStart) > 0)
                {
                    rangeStart = dateTime2;
                }
                // Keeps policies that start on or before rangeStart, end on or after rangeEnd and
                // have both dates set, so they cover the whole window; sorted by end date, then
                // start date. Example: for a window from day 10 to day 20, a policy from day 1 to
                // day 30 passes, while one from day 12 to day 30 fails because it starts after day
                // 10.
                IEnumerable<OBVEVO.Domain.Manager.DataInsurance> enumerable = from a in OBVEVO.Domain.Manager.DataInsurance.GetList(str)
                                                                               where DateTime.Compare(a.StartDate, rangeStart) <= 0 & DateTime.Compare(a.EndDate, rangeEnd) >= 0 & DateTime.Compare(a.EndDate, DateTime.MinValue) != 0 & DateTime.Compare(a.StartDate, DateTime.MinValue) != 0
                                                                               orderby a.EndDate, a.StartDate
                                                                               select a;
                List<OBVEVO.Domain.Manager.DataInsurance> list = enumerable.ToList<OBVEVO.Domain.Manager.DataInsurance>();
                // This second list is built from the full policy list, not from the filtered one.
                // It holds policies whose start or end date is DateTime.MinValue, i.e. undated
                // ones. Such a policy is kept out of the first list, so it is printed only
                // once.
                List<OBVEVO.Domain.Manager.DataInsurance> list2 = (from a in OBVEVO.Domain.Manager.DataInsurance.GetList(str)
                                                                    where DateTime.Compare(a.EndDate, DateTime.MinValue) == 0 | DateTime.Compare(a.StartDate, DateTime.MinValue) == 0
                                                                    select a).ToList<OBVEVO.Domain.Manager.DataInsurance>();
                int count = list.Count;
                int count2 = list2.Count;
                if (count > 0)
                {
                    List<OBVEVO.Domain.Manager.DataInsurance>.Enumerator enumerator = list.GetEnumerator();
                    while (enumerator.MoveNext())
                    {
                        OBVEVO.Domain.Manager.DataInsurance current = enumerator.Current;
                        // Applies the same coverage test as the query, so each policy in list
                        // passes. Each one adds a name row and a row built from the CcE format.
                        if (DateTime.Compare(rangeStart, current.StartDate) >= 0 & DateTime.Compare(rangeEnd, current.EndDate) <= 0)
                        {
                            this.AddRow(StringTable.Cce(), current.Name);
                            // The format receives three arguments: the policy number, then the
                            // start and end dates formatted with StringTable.ci().
                            this.AddRow(StringTable.CcF(), string.Format(format, current.Number, current.StartDate.ToString(StringTable.ci()), current.EndDate.ToString(StringTable.ci())));
                            flag = false;
                        }
                    }
                }
                if (count2 > 0)
                {
                    // Undated policies get a number row without dates, since at least one of their
                    // dates is DateTime.MinValue.
                    foreach (OBVEVO.Domain.Manager.DataInsurance current in list2)
                    {
                        this.AddRow(StringTable.Cce(), current.Name);
                        this.AddRow(StringTable.CcF(), current.Number);
                        flag = false;
                    }
                }
            }
            else
            {
                // Used only when the policy list text is empty. The block is skipped when both
                // fields are empty; otherwise an empty field is shown through ValueOrDefault.
                string insurerName = RecordHelper.GetRowString(this.Manager, StringTable.bSA(), RecordHelper.ValueFormat.Text);
                string policyText = RecordHelper.GetRowString(this.Manager, StringTable.bSa(), RecordHelper.ValueFormat.Text);
                if (string.IsNullOrEmpty(insurerName) && string.IsNullOrEmpty(policyText))
                {
                    // Returning here also skips the fallback rows, so no insurance rows appear at
                    // all.
                    return;
                }
                this.AddRow(StringTable.Cce(), this.ValueOrDefault(insurerName));
                this.AddRow(StringTable.CcF(), this.ValueOrDefault(policyText));
                // Returning here skips the flag check, which applies only to the policy-list
                // branch.
                return;
            }
            // Reached only from the policy-list branch when no policy passed the coverage test and
            // none was undated; both rows then show the StringTable.aGL() text.
            if (flag)
            {
                this.AddRow(StringTable.Cce(), StringTable.aGL());
                this.AddRow(StringTable.CcF(), StringTable.aGL());
            }
        }
        /// <summary>
        /// Maps null or empty text to StringTable.aGL(), the same text the fallback insurance rows
        /// use; any other string is returned unchanged.
        /// </summary>
        private string ValueOrDefault(string text)
        {
            string result;
            if (string.IsNullOrEmpty(text))
            {
                result = StringTable.aGL();
            }
            else
            {
                result = text;
            }
            return result;
        }
    }
    /// <summary>
    /// Константы
    /// </summary>
    [ComVisible(true)]
    public sealed class ReportLabels
    {
        /// <summary>
        /// Наименование саморегулируемой организации арбитражных управляющих, членом которой является арбитражный управляющий
        /// </summary>
        public const string SroNameLabel = "Наименование саморегулируемой организации арбитражных управляющих, членом которой является арбитражный управляющий";
        /// <summary>
        /// Номер и дата регистрации в едином государственном реестре саморегулируемых организаций арбитражных управляющих
        /// </summary>
        public const string RegistrationLabel = "Номер и дата регистрации в едином государственном реестре саморегулируемых организаций арбитражных управляющих";
        /// <summary>
        /// Наименование страховой организации, с которой заключен договор о страховании ответственности арбитражного управляющего
        /// </summary>
        public const string InsurerNameLabel = "Наименование страховой организации, с которой заключен договор о страховании ответственности арбитражного управляющего";
        /// <summary>
        /// Номер договора страхования, дата его заключения и срок действия
        /// </summary>
        public const string PolicyNumberLabel = "Номер договора страхования, дата его заключения и срок действия";
        /// <summary>
        /// Наименование страховой организации, с которой заключен договор о дополнительном страховании ответственности арбитражного управляющего на случай причинения убытков
        /// </summary>
        public const string AdditionalInsurerLabel = "Наименование страховой организации, с которой заключен договор о дополнительном страховании ответственности арбитражного управляющего на случай причинения убытков";
        /// <summary>
        /// Номер договора дополнительного страхования, дата его заключения и срок действия
        /// </summary>
        public const string AdditionalPolicyLabel = "Номер договора дополнительного страхования, дата его заключения и срок действия";
        /// <summary>
        /// Like every member of this class it is a const, so its value is copied into code that
        /// reads it at compile time, and changing it means rebuilding that code.
        /// </summary>
        public const string CorrespondenceAddressLabel = "Адрес для направления корреспонденции арбитражному управляющему";
    }
}
