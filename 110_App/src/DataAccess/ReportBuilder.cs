/*
 * Builds text grids for printed reports and reads and writes print object rows through a
 * RelationAdapter on the shared DbConnectionManager.Connection. BuildLayout picks one of six
 * builders by comparing a layout Guid with the RecordHelper layout Guids. Each builder turns a
 * ReportRecord into rows of TextCell lists. Where a builder shows the fallback value, a non-empty
 * OverrideText on the ManagerProcedureRow replaces it. Each data method makes a new adapter and
 * wraps any exception in DataAccessException. Insert, update and delete each run one command
 * inside their own read-committed transaction and roll it back on failure.
 */
namespace DataAccess;

#region

using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using App.Appointments;
using App.Data;
using App.Data4;
using App.Resources;
using AmaCore;
using CreditorRegistry;
using DataSync;
using log4net;
using Microsoft.VisualBasic.CompilerServices;
using OBVEVO.Domain.Declension;
using ManagerProcedureRow = CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow;

#endregion

/// <summary>
/// ComVisible(true) lets COM clients see this public class, but all of its members are static, so
/// they are reached as static calls, not through an instance.
/// </summary>
[ComVisible(true)]
public class ReportBuilder
{
    /// <summary>
    /// Logger shared by the class; only LoadDataSetById writes to it.
    /// </summary>
    private static readonly ILog Log = LogFactory.GetLogger();

    /// <summary>
    /// Fills a new PrintObjectDataSet using the adapter's SecondaryCommand, with no parameters. Any
    /// failure, including opening the adapter, comes back as a DataAccessException.
    /// </summary>
    public static PrintObjectDataSet LoadDataSet()
    {
        try
        {
            var adapter = new RelationAdapter(ref DbConnectionManager.Connection);
            var dataSet = new PrintObjectDataSet();
            // The data adapter's select command is switched to SecondaryCommand before Fill.
            // LoadDataSetById instead uses the SelectCommand declared on AdapterBase, so the two
            // loaders run different queries through the same adapter type.
            adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
            adapter.DataAdapter.Fill(dataSet);
            return dataSet;
        }
        catch (Exception ex)
        {
            // Records the exception in the Visual Basic runtime's error state before rethrowing.
            // Every catch block in this class does this, so keep the call if the wrapping changes.
            ProjectData.SetProjectError(ex);
            var error = ex;
            // The original exception is passed along with the localized message, so callers see
            // one exception type for every load failure.
            throw new DataAccessException(StringTable.LoadDataSetError(), error);
        }
    }

    /// <summary>
    /// Returns the grid built for the matching layout. For example, a layoutId equal to the Compact
    /// Guid runs BuildCompactLayout. The Hidden Guid returns null, and an unknown Guid returns the
    /// empty CellGrid made above, which has no rows. Callers must therefore handle both null and an
    /// empty grid.
    /// </summary>
    public static CellGrid BuildLayout(Guid layoutId, ReportRecord record, ManagerProcedureRow row)
    {
        var grid = new CellGrid();
        var guid = layoutId;
        // The Guids are tested in order and the first match wins. If two layout kinds ever mapped
        // to the same Guid, the earlier branch would always be taken.
        if (guid == RecordHelper.GetEnumGuid(RecordHelper.LayoutKind.Standard))
            grid = BuildStandardLayout(record, row);
        else if (guid == RecordHelper.GetEnumGuid(RecordHelper.LayoutKind.Compact))
            grid = BuildCompactLayout(record, row);
        else if (guid == RecordHelper.GetEnumGuid(RecordHelper.LayoutKind.Titled))
            grid = BuildTitledLayout(record, row);
        else if (guid == RecordHelper.GetEnumGuid(RecordHelper.LayoutKind.Centered))
            grid = BuildCenteredLayout(record, row);
        else if (guid == RecordHelper.GetEnumGuid(RecordHelper.LayoutKind.Detailed))
            grid = BuildDetailedLayout(record, row);
        else if (guid == RecordHelper.GetEnumGuid(RecordHelper.LayoutKind.Full))
            grid = BuildFullLayout(record, row);
        else if (guid == RecordHelper.GetEnumGuid(RecordHelper.LayoutKind.Hidden))
            return null;
        return grid;
    }

    /// <summary>
    /// Builds two rows with one cell each in 9.5-point type, both aligned middle-left. The first
    /// row holds the name line and the second holds the organisation line.
    /// </summary>
    public static CellGrid BuildStandardLayout(ReportRecord record, ManagerProcedureRow row)
    {
        var font = new Font(StringTable.ReportFontName(), 9.5f);
        var grid = new CellGrid();
        var firstRow = new List<TextCell>();
        // The name line joins the GetDocumentText result for record.Gender in the nominative with
        // Surname and FirstName, each separated by StringTable.NameSeparator.
        firstRow.Add(new TextCell(
            FoundationTextBuilder.GetDocumentText(record.Gender, Padezh.Nominative, true, true, true) +
            StringTable.NameSeparator() + record.Surname + StringTable.NameSeparator() + record.FirstName, font, 0, 0,
            ContentAlignment.MiddleLeft, true, false));
        grid.Rows.Add(firstRow);
        var secondRow = new List<TextCell>();
        var text = string.Empty;
        // Operators.CompareString with false compares in binary mode, and Visual Basic treats a
        // null string as empty. A null or empty Division therefore adds nothing, while "X" adds
        // DivisionPrefix + "X".
        if (Operators.CompareString(record.Division, string.Empty, false) != 0)
            text = StringTable.DivisionPrefix() + record.Division;
        var fallback = record.FallbackValue;
        // row must not be null here. Example: FallbackValue "A" with OverrideText "B" prints "B";
        // with OverrideText null or "" it prints "A".
        if (!string.IsNullOrEmpty(row.OverrideText))
            fallback = row.OverrideText;
        // The organisation line is Company, DepartmentPrefix, Department, the optional division
        // text, FallbackPrefix and the chosen fallback value, in that order.
        secondRow.Add(new TextCell(
            record.Company + StringTable.DepartmentPrefix() + record.Department + text +
            StringTable.FallbackPrefix() + fallback,
            font, 0, 0, ContentAlignment.MiddleLeft, false, false));
        grid.Rows.Add(secondRow);
        // RowCount takes the first row's cell count, which is 1 in this layout, even though the
        // grid holds two rows.
        grid.RowCount = firstRow.Count;
        return grid;
    }

    /// <summary>
    /// Puts the name line and the organisation line side by side in one row: the name is
    /// left-aligned and the organisation line is right-aligned.
    /// </summary>
    public static CellGrid BuildCompactLayout(ReportRecord record, ManagerProcedureRow row)
    {
        var font = new Font(StringTable.ReportFontName(), 9.5f);
        var grid = new CellGrid();
        var firstRow = new List<TextCell>();
        firstRow.Add(new TextCell(
            FoundationTextBuilder.GetDocumentText(record.Gender, Padezh.Nominative, true, true, true) +
            StringTable.NameSeparator() + record.Surname + StringTable.NameSeparator() + record.FirstName, font, 1, 0,
            ContentAlignment.MiddleLeft, false, false));
        var text = string.Empty;
        if (Operators.CompareString(record.Division, string.Empty, false) != 0)
            text = StringTable.DivisionPrefix() + record.Division;
        var fallback = record.FallbackValue;
        if (!string.IsNullOrEmpty(row.OverrideText))
            fallback = row.OverrideText;
        firstRow.Add(new TextCell(
            record.Company + StringTable.DepartmentPrefix() + record.Department + text +
            StringTable.FallbackPrefix() + fallback,
            font, 0, 0, ContentAlignment.MiddleRight, false, false));
        grid.Rows.Add(firstRow);
        // The single row has two cells, so RowCount becomes 2.
        grid.RowCount = firstRow.Count;
        return grid;
    }

    public static CellGrid BuildTitledLayout(ReportRecord record, ManagerProcedureRow row)
    {
        // Uses 19-point type for the two name rows and 12-point type for the organisation row,
        // giving three single-cell rows in total.
        var font2 = new Font(StringTable.ReportFontName(), 19f);
        var font3 = new Font(StringTable.ReportFontName(), 12f);
        var grid = new CellGrid();
        var firstRow = new List<TextCell>();
        // TitledNameFormat gets the GetDocumentText result as argument 0 and Surname as argument
        // 1. FirstName gets a row of its own below.
        firstRow.Add(new TextCell(
            string.Format(StringTable.TitledNameFormat(),
                FoundationTextBuilder.GetDocumentText(record.Gender, Padezh.Nominative, true, true, true),
                record.Surname), font2, 1, 0, ContentAlignment.MiddleLeft, false, false));
        grid.Rows.Add(firstRow);
        var item = new List<TextCell>();
        item.Add(new TextCell(
            record.FirstName, font2, 1, 0, ContentAlignment.MiddleLeft, false, false));
        grid.Rows.Add(item);
        var item2 = new List<TextCell>();
        var text = string.Empty;
        if (Operators.CompareString(record.Division, string.Empty, false) != 0)
            text = StringTable.DivisionPrefix() + record.Division;
        var fallback = record.FallbackValue;
        if (!string.IsNullOrEmpty(row.OverrideText))
            fallback = row.OverrideText;
        item2.Add(new TextCell(
            record.Company + StringTable.DepartmentPrefix() + record.Department + text +
            StringTable.FallbackPrefix() + fallback,
            font3, 1, 0, ContentAlignment.MiddleLeft, true, false));
        grid.Rows.Add(item2);
        // Every row here has one cell, so RowCount is 1 for this three-row grid.
        grid.RowCount = firstRow.Count;
        return grid;
    }

    /// <summary>
    /// Builds four centered single-cell rows. The first three use 14-point type: the
    /// GetDocumentText result alone, then Surname, then FirstName. The organisation line follows in
    /// 12-point type.
    /// </summary>
    public static CellGrid BuildCenteredLayout(ReportRecord record, ManagerProcedureRow row)
    {
        var font = new Font(StringTable.ReportFontName(), 14f);
        var font2 = new Font(StringTable.ReportFontName(), 12f);
        var grid = new CellGrid();
        var firstRow = new List<TextCell>();
        firstRow.Add(new TextCell(
            FoundationTextBuilder.GetDocumentText(record.Gender, Padezh.Nominative, true, true,
                true), font, 1, 1, ContentAlignment.MiddleCenter, false, false));
        grid.Rows.Add(firstRow);
        var item = new List<TextCell>();
        item.Add(new TextCell(record.Surname, font, 1, 0, ContentAlignment.MiddleCenter, false, false));
        grid.Rows.Add(item);
        var item2 = new List<TextCell>();
        item2.Add(new TextCell(
            record.FirstName, font, 1, 0, ContentAlignment.MiddleCenter, true, false));
        grid.Rows.Add(item2);
        var item3 = new List<TextCell>();
        var text = string.Empty;
        if (Operators.CompareString(record.Division, string.Empty, false) != 0)
            text = StringTable.DivisionPrefix() + record.Division;
        var fallback = record.FallbackValue;
        if (!string.IsNullOrEmpty(row.OverrideText))
            fallback = row.OverrideText;
        item3.Add(new TextCell(
            record.Company + StringTable.DepartmentPrefix() + record.Department + text +
            StringTable.FallbackPrefix() + fallback,
            font2, 0, 0, ContentAlignment.MiddleCenter, false, false));
        grid.Rows.Add(item3);
        // As in the other single-cell layouts, RowCount is 1 although four rows were added.
        grid.RowCount = firstRow.Count;
        return grid;
    }

    /// <summary>
    /// Uses the same two-cell first row as the compact layout, but passes true for the first flag
    /// on both cells. It then adds a second row with Notes centered in 12-point type, with the last
    /// flag set.
    /// </summary>
    public static CellGrid BuildDetailedLayout(ReportRecord record, ManagerProcedureRow row)
    {
        var font = new Font(StringTable.ReportFontName(), 9.5f);
        var font2 = new Font(StringTable.ReportFontName(), 12f);
        var grid = new CellGrid();
        var firstRow = new List<TextCell>();
        firstRow.Add(new TextCell(
            FoundationTextBuilder.GetDocumentText(record.Gender, Padezh.Nominative, true, true, true) +
            StringTable.NameSeparator() + record.Surname + StringTable.NameSeparator() + record.FirstName, font, 1, 0,
            ContentAlignment.MiddleLeft, true, false));
        var text = string.Empty;
        if (Operators.CompareString(record.Division, string.Empty, false) != 0)
            text = StringTable.DivisionPrefix() + record.Division;
        var fallback = record.FallbackValue;
        if (!string.IsNullOrEmpty(row.OverrideText))
            fallback = row.OverrideText;
        firstRow.Add(new TextCell(
            record.Company + StringTable.DepartmentPrefix() + record.Department + text +
            StringTable.FallbackPrefix() + fallback,
            font, 0, 0, ContentAlignment.MiddleRight, true, false));
        grid.Rows.Add(firstRow);
        var item = new List<TextCell>();
        item.Add(new TextCell(record.Notes, font2, 0, 0, ContentAlignment.MiddleCenter, false, true));
        grid.Rows.Add(item);
        // The first row has two cells, so RowCount is 2.
        grid.RowCount = firstRow.Count;
        return grid;
    }

    /// <summary>
    /// Uses none of the name fields or Division. It builds six centered single-cell rows: Title at
    /// 14 points; the code and number line, Subtitle and Footer at 12 points; then the
    /// CompanyFormat line and the department-and-fallback line at 10 points.
    /// </summary>
    public static CellGrid BuildFullLayout(ReportRecord record, ManagerProcedureRow row)
    {
        var font = new Font(StringTable.ReportFontName(), 14f);
        var font2 = new Font(StringTable.ReportFontName(), 12f);
        var font3 = new Font(StringTable.ReportFontName(), 10f);
        var grid = new CellGrid();
        var firstRow = new List<TextCell>();
        firstRow.Add(new TextCell(record.Title, font, 0, 0, ContentAlignment.MiddleCenter, false, false));
        grid.Rows.Add(firstRow);
        var item = new List<TextCell>();
        // The code line is CodePrefix + Code + NumberPrefix + Number. Example: Code "7" and Number
        // "12" give CodePrefix + "7" + NumberPrefix + "12".
        item.Add(new TextCell(
            StringTable.CodePrefix() + record.Code + StringTable.NumberPrefix() + record.Number,
            new Font(StringTable.ReportFontName(), 12f), 0, 0, ContentAlignment.MiddleCenter, false, false));
        grid.Rows.Add(item);
        var item2 = new List<TextCell>();
        item2.Add(new TextCell(record.Subtitle, font2, 0, 0, ContentAlignment.MiddleCenter, false, false));
        grid.Rows.Add(item2);
        var item3 = new List<TextCell>();
        item3.Add(new TextCell(record.Footer, font2, 0, 0, ContentAlignment.MiddleCenter, true, false));
        grid.Rows.Add(item3);
        var item4 = new List<TextCell>();
        // CompanyFormat receives Company as its only format argument.
        var companyText = string.Format(StringTable.CompanyFormat(), record.Company);
        item4.Add(new TextCell(companyText, font3, 0, 0, ContentAlignment.MiddleCenter, false, false));
        grid.Rows.Add(item4);
        var fallback = record.FallbackValue;
        if (!string.IsNullOrEmpty(row.OverrideText))
            fallback = row.OverrideText;
        var item5 = new List<TextCell>();
        item5.Add(new TextCell(
            StringTable.DepartmentLabel() + record.Department + StringTable.FallbackPrefix() + fallback, font3,
            0, 0, ContentAlignment.MiddleCenter, false, false));
        grid.Rows.Add(item5);
        grid.RowCount = firstRow.Count;
        return grid;
    }

    /// <summary>
    /// Loads the rows for one id. A warning naming this class is logged on every call, before the
    /// query runs.
    /// </summary>
    public static PrintObjectDataSet LoadDataSetById(Guid id)
    {
        Log.WarnFormat(StringTable.LoadWarningFormat(), typeof(ReportBuilder).Name);
        try
        {
            var adapter = new RelationAdapter(ref DbConnectionManager.Connection);
            var dataSet = new PrintObjectDataSet();
            // The cast reads the SelectCommand property as declared on AdapterBase, which differs
            // from the SecondaryCommand used by LoadDataSet.
            adapter.DataAdapter.SelectCommand = ((AdapterBase)adapter).SelectCommand;
            // The id parameter uses the same StringTable name as the key parameter in the insert,
            // update and delete methods. RuntimeHelpers.GetObjectValue returns a copy of a boxed
            // value type before it is handed to the command.
            DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.CachedString746(),
                RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
            adapter.DataAdapter.Fill(dataSet);
            return dataSet;
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var error = ex;
            throw new DataAccessException(StringTable.LoadByIdError(), error);
        }
    }

    /// <summary>
    ///     Добавление нового Печатного объекта
    /// </summary>
    public static void InsertRecord(Guid id, Guid parentId, string name, bool flag, long firstSize, long secondSize,
        long thirdSize, byte[] data)
    {
        // The adapter is declared outside the try so that the catch block can reach its
        // transaction and roll it back.
        RelationAdapter adapter = null;
        try
        {
            adapter = new RelationAdapter(ref DbConnectionManager.Connection);
            // The insert command must be enlisted in the new transaction before it runs. Commit
            // happens only after ExecuteNonQuery returns without an exception.
            adapter.Transaction =
                adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
            adapter.InsertCommand.Transaction = adapter.Transaction;
            // Adds eight parameters, with the id first, each converted with
            // RecordHelper.ToDbValue. A null name or data array goes through that conversion like
            // any other value.
            DbAdapterHelper.AddValueParameter(adapter.InsertCommand, StringTable.CachedString746(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
            DbAdapterHelper.AddValueParameter(adapter.InsertCommand, StringTable.ParentIdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(parentId)));
            DbAdapterHelper.AddValueParameter(adapter.InsertCommand, StringTable.NameParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(name)));
            DbAdapterHelper.AddValueParameter(adapter.InsertCommand, StringTable.FlagParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(flag)));
            DbAdapterHelper.AddValueParameter(adapter.InsertCommand, StringTable.FirstSizeParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(firstSize)));
            DbAdapterHelper.AddValueParameter(adapter.InsertCommand, StringTable.SecondSizeParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(secondSize)));
            DbAdapterHelper.AddValueParameter(adapter.InsertCommand, StringTable.ThirdSizeParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(thirdSize)));
            DbAdapterHelper.AddValueParameter(adapter.InsertCommand, StringTable.DataParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(data)));
            // The affected-row count is ignored, so the method reports success whenever the
            // command runs without an exception.
            adapter.InsertCommand.ExecuteNonQuery();
            adapter.Transaction.Commit();
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var error = ex;
            // If the adapter constructor or BeginTransaction threw, there is no transaction and
            // nothing is rolled back. Otherwise the rollback runs before the wrapped exception is
            // thrown.
            adapter?.Transaction?.Rollback();
            throw new DataAccessException(StringTable.InsertError(), error);
        }
    }

    /// <summary>
    ///     Обновление Печатного объекта
    /// </summary>
    public static void UpdateRecord(Guid id, Guid parentId, string name, bool flag, long firstSize, long secondSize,
        long thirdSize, byte[] data)
    {
        RelationAdapter adapter = null;
        try
        {
            // Follows the same transaction pattern as InsertRecord, but uses the adapter's
            // UpdateCommand.
            adapter = new RelationAdapter(ref DbConnectionManager.Connection);
            adapter.Transaction =
                adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
            adapter.UpdateCommand.Transaction = adapter.Transaction;
            DbAdapterHelper.AddValueParameter(adapter.UpdateCommand, StringTable.ParentIdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(parentId)));
            DbAdapterHelper.AddValueParameter(adapter.UpdateCommand, StringTable.NameParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(name)));
            DbAdapterHelper.AddValueParameter(adapter.UpdateCommand, StringTable.FlagParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(flag)));
            DbAdapterHelper.AddValueParameter(adapter.UpdateCommand, StringTable.FirstSizeParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(firstSize)));
            DbAdapterHelper.AddValueParameter(adapter.UpdateCommand, StringTable.SecondSizeParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(secondSize)));
            DbAdapterHelper.AddValueParameter(adapter.UpdateCommand, StringTable.ThirdSizeParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(thirdSize)));
            DbAdapterHelper.AddValueParameter(adapter.UpdateCommand, StringTable.DataParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(data)));
            // Unlike InsertRecord, the id parameter is added last here, after the seven value
            // parameters.
            DbAdapterHelper.AddValueParameter(adapter.UpdateCommand, StringTable.CachedString746(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
            // The affected-row count is ignored, so an id that matches no row still commits
            // without an error.
            adapter.UpdateCommand.ExecuteNonQuery();
            adapter.Transaction.Commit();
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var error = ex;
            adapter?.Transaction?.Rollback();
            throw new DataAccessException(StringTable.UpdateError(), error);
        }
    }

    /// <summary>
    ///     Удаление Печатного объекта
    /// </summary>
    public static void DeleteRecord(Guid id)
    {
        RelationAdapter adapter = null;
        try
        {
            // Runs the adapter's DeleteCommand with only the id parameter, inside its own
            // read-committed transaction.
            adapter = new RelationAdapter(ref DbConnectionManager.Connection);
            adapter.Transaction =
                adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
            adapter.DeleteCommand.Transaction = adapter.Transaction;
            DbAdapterHelper.AddValueParameter(adapter.DeleteCommand, StringTable.CachedString746(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
            // As with the update, a delete that removes no row still commits and returns normally.
            adapter.DeleteCommand.ExecuteNonQuery();
            adapter.Transaction.Commit();
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var error = ex;
            // The rollback happens only if BeginTransaction succeeded. The original exception
            // travels inside the DataAccessException built from StringTable.DeleteError.
            adapter?.Transaction?.Rollback();
            throw new DataAccessException(StringTable.DeleteError(), error);
        }
    }

    /// <summary>
    /// A field bag filled by callers and read by the layout builders. String fields that are null
    /// are concatenated as empty text, except where they are passed to string.Format or
    /// GetDocumentText.
    /// </summary>
    public class ReportRecord
    {
        public string Surname;
        public string FirstName;

        public string Patronymic;
        public string Company;

        public string Department;
        public string Division;

        public string FallbackValue;
        public string Title;

        public string Notes;
        public string Code;

        public string Number;
        public string Subtitle;

        public string Footer;
        public int Copies;
        /// <summary>
        /// Despite its type, this field is what the builders pass as the first argument to
        /// FoundationTextBuilder.GetDocumentText to produce the leading part of the name text.
        /// </summary>
        public ManagerProcedureRow Gender;
    }
}
