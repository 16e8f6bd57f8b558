/*
 * Turns database and domain data into objects for display, export and storage. ReadModel fills its
 * properties from the current row of a data reader by matching column names. WorksheetReport maps
 * publications to ReportRow2 rows sorted newest first and hands columns, widths, header and path
 * to a worksheet exporter through its interface. EntityRepository loads typed data sets by one
 * Guid inside a read-committed transaction on a shared connection. SnapshotFactory builds an
 * Installment from a procedure, a debtor and a manager lookup, plus a sum of record prices.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using AmaCore;
using App.Data;
using App.Data4;
using App.Data5;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using DataSync;

namespace App.Data5
{
    /// <summary>
    /// Flat record read from one data reader row; any column that is missing or null leaves its
    /// property at the default (Guid.Empty, 0, false, null).
    /// </summary>
    public class ReadModel
    {
        private Guid _id;
        private Guid _tenantId;
        private Guid _userId;
        private Guid _sessionId;
        private int _status;
        private int _version;
        private bool _isActive;
        private decimal _amount;
        private DateTime _createdAt;
        private decimal _total;
        private string _name;
        private string _description;

        public Guid Id
        {
            get { return _id; }
            set { _id = value; }
        }
        public Guid TenantId
        {
            get { return _tenantId; }
            set { _tenantId = value; }
        }
        public Guid UserId
        {
            get { return _userId; }
            set { _userId = value; }
        }
        public Guid SessionId
        {
            get { return _sessionId; }
            set { _sessionId = value; }
        }
        public int Status
        {
            get { return _status; }
            set { _status = value; }
        }
        public int Version
        {
            get { return _version; }
            set { _version = value; }
        }
        public bool IsActive
        {
            get { return _isActive; }
            set { _isActive = value; }
        }
        public decimal Amount
        {
            get { return _amount; }
            set { _amount = value; }
        }
        public DateTime CreatedAt
        {
            get { return _createdAt; }
            set { _createdAt = value; }
        }
        public decimal Total
        {
            get { return _total; }
            set { _total = value; }
        }
        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }
        public string Description
        {
            get { return _description; }
            set { _description = value; }
        }

        /// <summary>
        /// Reads only the reader's current row and never calls Read, so the caller must position
        /// the reader first; column names are compared with case-sensitive string equality, and
        /// unmatched names are ignored.
        /// </summary>
        public ReadModel(IDataReader reader, bool withTransaction)
        {
            for (int i = 0; i < reader.FieldCount; i++)
            {
                if (!reader.IsDBNull(i))
                {
                    var name = reader.GetName(i);
                    if (name == StringTable.LocalText698()) { Id = reader.GetGuid(i); }
                    else if (name == StringTable.LocalText696()) { TenantId = reader.GetGuid(i); }
                    else if (name == StringTable.bIQ()) { UserId = reader.GetGuid(i); }
                    else if (name == StringTable.agD()) { SessionId = reader.GetGuid(i); }
                    else if (name == StringTable.LocalText702()) { Name = reader.GetString(i); }
                    else if (name == StringTable.LocalText703()) { Description = reader.GetString(i); }
                    else if (name == StringTable.CSE())
                    {
                        // Status is set only when the boxed value is a byte or a short; any other
                        // type, such as an int, leaves Status at 0. For example, a byte value of 5
                        // gives Status 5.
                        var val = reader.GetValue(i);
                        if (val is byte)
                        {
                            Status = (byte)val;
                        }
                        if (val is short)
                        {
                            Status = (short)val;
                        }
                    }
                    else if (name == StringTable.Czr())
                    {
                        // Same byte-or-short rule as Status; a value of any other type leaves
                        // Version at 0.
                        var val = reader.GetValue(i);
                        if (val is byte)
                        {
                            Version = (byte)val;
                        }
                        if (val is short)
                        {
                            Version = (short)val;
                        }
                    }
                    else if (name == StringTable.LocalText699()) { Amount = reader.GetDecimal(i); }
                    else if (name == StringTable.CzS()) { CreatedAt = reader.GetDateTime(i); }
                    else if (name == StringTable.Czs()) { Total = reader.GetDecimal(i); }
                }
            }
            // Runs after all columns are read, so any non-empty SessionId replaces the Version
            // from the row: a row with Version 1 and a session Guid ends with Version 3.
            if (SessionId != Guid.Empty)
            {
                Version = 3;
            }
            // IsActive never comes from the reader; it mirrors the constructor argument.
            IsActive = withTransaction;
        }
    }
}


namespace App.Reports
{
    /// <summary>
    /// Класс для вывода списка публикаций
    /// </summary>
    public class ReportRow2 : IRowData
    {
        private DateTime _date;
        /// <summary>
        /// String fields start empty, so a property not assigned later reads as empty rather than
        /// null.
        /// </summary>
        private string _code = string.Empty;
        private string _title = string.Empty;
        private string _address = string.Empty;
        private string _city = string.Empty;
        private string _country = string.Empty;
        private string _phone = string.Empty;
        public DateTime Date
        {
            get { return _date; }
            set { _date = value; }
        }
        public string Code
        {
            get { return _code; }
            set { _code = value; }
        }
        public string Title
        {
            get { return _title; }
            set { _title = value; }
        }
        public string Address
        {
            get { return _address; }
            set { _address = value; }
        }
        public string City
        {
            get { return _city; }
            set { _city = value; }
        }
        public string Country
        {
            get { return _country; }
            set { _country = value; }
        }
        public string Phone
        {
            get { return _phone; }
            set { _phone = value; }
        }

        /// <summary>
        /// Date is copied as is; each string property becomes empty when its paired boolean method
        /// on the publication returns true, and takes the paired member's value otherwise.
        /// </summary>
        public ReportRow2(epq.ept publication)
        {
            Date = publication.a;
            Code = publication.q() ? string.Empty : publication.G;
            Title = publication.o() ? string.Empty : publication.F;
            Address = publication.k() ? string.Empty : publication.D;
            City = publication.g() ? string.Empty : publication.B;
            Country = publication.n() ? string.Empty : publication.e;
            Phone = publication.j() ? string.Empty : publication.c;
        }

        /// <summary>
        /// Получить массив свойств, которые нужно вывести в Excel
        /// </summary>
        public object[] FirstName()
        {
            // Seven values whose order matches the seven entries of WorksheetReport's column names
            // and widths; when adding a column, change all three arrays together.
            return new object[] { Date, Code, Title, Address, City, Country, Phone };
        }
    }

    /// <summary>
    /// Класс для экспорта списка публикаций в Excel
    /// </summary>
    public class WorksheetReport : IWorksheetExporter
    {
        private string _header;
        private Guid _ownerId;
        private IEnumerable<epq.ept> _publications;
        private string _outputPath;
        private IEnumerable<IRowData> _rows;
        /// <summary>
        /// Static, so every report shares this array, and ColumnNames returns it directly, not a
        /// copy.
        /// </summary>
        private static string[] _columnNames = new string[] { StringTable.EhD(), StringTable.bDN(), StringTable.BNC(), StringTable.Ehd(), StringTable.EhE(), StringTable.Ehe(), StringTable.dKw() };
        /// <summary>
        /// Widths line up with the column names by position.
        /// </summary>
        private static double[] _columnWidths = new double[] { 18, 32, 11, 20, 30, 13, 135 };

        public string Header
        {
            get { return _header; }
        }

        public string OutputPath
        {
            get
            {
                // Computed once and cached. Under the first constructor this is the owner's
                // document folder plus a fixed subfolder, with no file name; the second
                // constructor already stores a full path that includes the file name.
                if (string.IsNullOrEmpty(_outputPath))
                {
                    return _outputPath = Path.Combine(DocumentPaths.GetFullFilePathById(_ownerId, null), StringTable.EhB());
                }
                return _outputPath;
            }
        }

        public string[] ColumnNames
        {
            get { return _columnNames; }
        }

        public double[] ColumnWidths
        {
            get { return _columnWidths; }
        }

        public IEnumerable<IRowData> Rows
        {
            get { return _rows; }
            set { _rows = value; }
        }

        public WorksheetReport(Guid courtSdOguid, IEnumerable<epq.ept> puBlications)
        {
            this._ownerId = courtSdOguid;
            this._publications = puBlications;
            // DateTime.Now is read twice, and the tick count makes the header differ between
            // instances created on the same day.
            _header = string.Format(StringTable.Ehb(), DateTime.Now.ToShortDateString(), DateTime.Now.Ticks);
        }

        public WorksheetReport(Guid courtSdOguid, IEnumerable<epq.ept> puBlications, string csVFileName, int sddToSerialNumber)
        {
            this._ownerId = courtSdOguid;
            this._publications = puBlications;
            this._outputPath = Path.Combine(Path.Combine(DocumentPaths.GetFullFilePathById(_ownerId, null), StringTable.EhB()), csVFileName);
            // Uses a different format string that takes the serial number in place of ticks.
            _header = string.Format(StringTable.EhC(), DateTime.Now.ToShortDateString(), sddToSerialNumber);
        }

        public void Write(Excel.Worksheet worksheet)
        {
        }

        public void LoadRows()
        {
            // Rows stays null until this runs, so ExportWorksheets must be called before the rows
            // are read; an empty publication set gives an empty sequence.
            List<ReportRow2> rows = new List<ReportRow2>();
            foreach (var publication in _publications)
            {
                rows.Add(new ReportRow2(publication));
            }
            // OrderByDescending is deferred, so the sort runs each time Rows is enumerated. It is
            // stable, so rows with equal dates keep their input order.
            Rows = rows.OrderByDescending(row => row.Date);
        }

        public bool WriteDateCell(Excel.Range range, object value)
        {
            // Only DateTime values are written here, returning true. Any other value returns false
            // and leaves the range untouched. The number format is applied to the entire column,
            // so each date cell applies it again to the whole column.
            if (value is DateTime)
            {
                var date = (DateTime)value;
                range.EntireColumn.NumberFormat = StringTable.Ehc();
                range.HorizontalAlignment = Excel.Constants.xlCenter;
                range.Value = date;
                return true;
            }
            return false;
        }

        public bool TryApplyHeaders(Action<string, int> beforeConversion, Excel.Worksheet worksheet)
        {
            return false;
        }

        /// <summary>
        /// The interface members forward by position as written, not by name: GetExportRows returns
        /// the column names, GetExportColumns returns the widths, and GetExportSheets returns the
        /// data rows.
        /// </summary>
        string IWorksheetExporter.GetExportName() { return Header; }
        string IWorksheetExporter.GetExportPath() { return OutputPath; }
        string[] IWorksheetExporter.GetExportRows() { return ColumnNames; }
        double[] IWorksheetExporter.GetExportColumns() { return ColumnWidths; }
        IEnumerable<IRowData> IWorksheetExporter.GetExportSheets() { return Rows; }
        void IWorksheetExporter.SetExportSheets(IEnumerable<IRowData> value) { Rows = value; }
        void IWorksheetExporter.ExportSheet(Excel.Worksheet worksheet) { Write(worksheet); }
        void IWorksheetExporter.ExportWorksheets() { LoadRows(); }
        bool IWorksheetExporter.ExportRange(Excel.Range range, object value) { return WriteDateCell(range, value); }
        bool IWorksheetExporter.ExportWithCallback(Action<string, int> beforeConversion, Excel.Worksheet worksheet) { return TryApplyHeaders(beforeConversion, worksheet); }
    }
}


namespace App.Data5
{
    /// <summary>
    /// Класс для работы с БД
    /// </summary>
    public class EntityRepository
    {
        /// <summary>
        /// This field is passed by ref to the data access objects, so they are able to reassign it.
        /// </summary>
        IDbConnection _connection;
        string _selectByIdSql = StringTable.CzT();

        string _selectByDefinitionSql = StringTable.Czt();

        public EntityRepository(IDbConnection connection)
        {
            _connection = connection;
        }

        /// <summary>
        /// Получить КУОП по идентификатору
        /// </summary>
        public DebtAccount LoadEntity(Guid value)
        {
            // Starts a read-committed transaction on the shared connection, fills a new
            // DebtAccount from one parameterized select, and commits. Any failure rolls the
            // transaction back if one was started and is rethrown as an ApplicationException with
            // the original as its inner exception.
            var ds = new DebtAccount();
            IDbTransaction transaction = null;
            try
            {
                transaction = _connection.BeginTransaction(IsolationLevel.ReadCommitted);
                ItemCommandSet daOrAsOrtA = new ItemCommandSet(ref _connection);
                daOrAsOrtA.Transaction = transaction;
                // The select command is created on the same connection and given the same
                // transaction; providers such as SqlClient reject a command that runs without the
                // pending transaction.
                daOrAsOrtA.DataAdapter.SelectCommand = _connection.CreateCommand();
                daOrAsOrtA.DataAdapter.SelectCommand.CommandText = _selectByIdSql;
                daOrAsOrtA.DataAdapter.SelectCommand.Transaction = transaction;
                // Both load methods use the same parameter name, so both SQL texts must refer to
                // it.
                DbAdapterHelper.AddParameter(daOrAsOrtA.DataAdapter.SelectCommand, StringTable.LocalText649(), value, DbType.Guid);
                daOrAsOrtA.DataAdapter.Fill(ds);
                transaction.Commit();
                return ds;
            }
            catch (Exception ex)
            {
                // When BeginTransaction itself throws, transaction is still null and the rollback
                // is skipped.
                if (transaction != null)
                {
                    transaction.Rollback();
                }
                throw new ApplicationException(StringTable.CzU(), ex);
            }
        }

        /// <summary>
        /// Получить КУоП по идентификатору определения
        /// </summary>
        public DebtorsDataSet LoadDetails(Guid value)
        {
            // Follows the same transaction, fill and wrap steps as LoadEntity, but uses the
            // definition query and returns a DebtorsDataSet. Errors get the same wrapped message.
            var ds = new DebtorsDataSet();
            IDbTransaction transaction = null;
            try
            {
                transaction = _connection.BeginTransaction(IsolationLevel.ReadCommitted);
                DebtDataAccess daOrAsOrtA = new DebtDataAccess(ref _connection);
                daOrAsOrtA.Transaction = transaction;
                daOrAsOrtA.DataAdapter.SelectCommand = _connection.CreateCommand();
                daOrAsOrtA.DataAdapter.SelectCommand.CommandText = _selectByDefinitionSql;
                daOrAsOrtA.DataAdapter.SelectCommand.Transaction = transaction;
                DbAdapterHelper.AddParameter(daOrAsOrtA.DataAdapter.SelectCommand, StringTable.LocalText649(), value, DbType.Guid);
                daOrAsOrtA.DataAdapter.Fill(ds);
                transaction.Commit();
                return ds;
            }
            catch (Exception ex)
            {
                if (transaction != null)
                {
                    transaction.Rollback();
                }
                throw new ApplicationException(StringTable.CzU(), ex);
            }
        }

    }

    public class SnapshotFactory
    {
        public static Installment CreateSnapshot(System.Guid sddUID, List<InternalDataSet.RecordRow> records, System.DateTime issuedDatePbl)
        {
            // Each lookup takes its first element by index, so an empty result throws instead of
            // returning a partial Installment.
            var pub = new Installment();

            ManagerProcedureDataSet.ManagerProcedureRow sdd = ProcedureService.LoadByIdentifier(sddUID).A[0];
            DebtorTable.DebtorRow c = DebtorRepository.LoadDebtorDefault(sdd.B).A[0];
            ManagerDataSet.ManagerRow eq = DebtorRepository2.B(sdd.A).Managers[0];

            // The reference is built from three manager columns, passed in the order 02, 04, 03.
            pub.Reference = TextUtils.FormatNameInitials(eq.Column02, eq.Column04, eq.Column03);
            pub.aiis = issuedDatePbl;
            // Only records whose Target is not null are summed, and the sign is dropped: prices
            // 100 and -250 sum to -150 and give 150. An empty list gives 0.
            pub.aiit = Math.Abs(records.Where(r => !r.IsTargetNull()).Sum(r => r.Price));
            pub.Description = c.a;
            pub.Status = RecordHelper.FindAssetType(sdd.a, null);

            // Note defaults to empty and takes the debtor's value only when IsClosed is false.
            // IsClosed is checked after every earlier assignment above.
            pub.Note = string.Empty;
            if (!pub.IsClosed)
            {
                pub.Note = c.E;
            }
            return pub;
        }

    }
}
