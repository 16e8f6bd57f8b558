/*
 * Loads the document fields of a template for a given file and task, removes duplicates, fills in
 * fields that are missing, and stamps each field with a due date. The due date comes from its
 * linked manager procedure. LoadSortedRecords and LoadAndPrepareRecords run this work as two
 * different pipelines. Both load the fields with LoadTemplateRecords, remove duplicates through
 * RemoveDuplicateFields, and then call ApplyDueDates. ApplyDueDates prefixes field names and uses
 * FormatFieldValue and FormatDueDate to turn procedure dates plus offsets into due dates.
 * Working-day offsets use one static PeriodCalendar that every call shares.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using AmaCore;
using App.Data2;
using App.Data4;
using App.Quarters;
using App.Resources;
using CreditorRegistry;
using DataSync;

namespace DataAccess {
    [ComVisible(true)]
    public class DocumentRecordService
    {
        public const string AddDocumentTemplateText = "Добавить шаблон документа";
        public const string DocumentNameColumn = "dd_document_name";

        /// <summary>
        /// Built once in the static constructor from the active folder of AppConfig. FormatDueDate
        /// uses it only when a field counts working days.
        /// </summary>
        private static PeriodCalendar calendar;

        static DocumentRecordService() {
            calendar = new PeriodCalendar(AppConfig.Instance().ActiveFolder());
        }

        /// <summary>
        /// Fills a new dataset from the ActionListAdapter using the file, task and template ids.
        /// Any failure is rethrown as a DataAccessException that keeps the original as its inner
        /// exception.
        /// </summary>
        public static DocumentFieldDataSet FetchRecords(Guid mnRececcionFileId, Guid mnTaskId, Guid mnTemplateId) {
            try {
                ActionListAdapter oRetrievingAdapter = new ActionListAdapter(ref DbConnectionManager.Connection);
                DocumentFieldDataSet dsResult = new DocumentFieldDataSet();

                oRetrievingAdapter.DataAdapter.SelectCommand = oRetrievingAdapter.InsertCommand;

                DbAdapterHelper.AddValueParameter(oRetrievingAdapter.DataAdapter.SelectCommand, StringTable.CachedString746(), RecordHelper.ToDbValue(mnRececcionFileId));
                DbAdapterHelper.AddValueParameter(oRetrievingAdapter.DataAdapter.SelectCommand, StringTable.TaskIdParameter(), RecordHelper.ToDbValue(mnTaskId));
                DbAdapterHelper.AddValueParameter(oRetrievingAdapter.DataAdapter.SelectCommand, StringTable.TemplateIdParameter(), RecordHelper.ToDbValue(mnTemplateId));
                oRetrievingAdapter.DataAdapter.Fill(dsResult);

                return dsResult;
            } catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                Exception exception = ex;
                throw new DataAccessException(StringTable.FieldLoadError(), (Exception) exception);
            }
        }

        /// <summary>
        /// The order of steps matters here. Duplicates are removed before AddMissingFields, so
        /// added rows only cover names that are still missing. Due dates are applied before
        /// sorting, so the order-number prefix added to each name decides the sort order.
        /// </summary>
        public static DocumentFieldDataSet LoadSortedRecords(Guid mnRececcionFileId, Guid mnTaskId, Guid mnTemplateId) {
            var local = LoadTemplateRecords(mnRececcionFileId, mnTaskId, mnTemplateId);
            RemoveDuplicatesByName(mnTemplateId, local);
            AddMissingFields(local, mnRececcionFileId, mnTaskId, mnTemplateId);
            ApplyProcedureDueDates(local, null);
            // The rows are copied into a fresh dataset through ItemArray, so the new table holds
            // them in sorted order.
            var local2 = new DocumentFieldDataSet();
            foreach (var oFields in local.DocumentField.OrderBy(row => row.FieldName).ToList())
            {
                var oField = local2.DocumentField.NewDocumentFieldRow();
                oField.ItemArray = oFields.ItemArray;
                local2.DocumentField.AddDocumentFieldRow(oField);
            }
            return local2;
        }

        /// <summary>
        /// This pipeline differs from LoadSortedRecords. It deduplicates by Note rather than
        /// FieldName, drops rows numbered 999, adds no missing fields and does not re-sort.
        /// </summary>
        public static DocumentFieldDataSet LoadAndPrepareRecords(Guid mnRececcionFileId, Guid mnTaskId, Guid mnTemplateId) {
            var local = LoadTemplateRecords(mnRececcionFileId, mnTaskId, mnTemplateId);
            RemoveDuplicatesByNote(mnTemplateId, local);
            RemoveSystemFields(local);
            ApplyProcedureDueDates(local, null);
            return local;
        }

        /// <summary>
        /// This uses the same parameters as FetchRecords but the adapter's SelectCommand, and it
        /// reports failures with the template-field error text.
        /// </summary>
        private static DocumentFieldDataSet LoadTemplateRecords(Guid mnRececcionFileId, Guid mnTaskId, Guid mnTemplateId) {
            try {
                ActionListAdapter oRetrievingAdapter = new ActionListAdapter(ref DbConnectionManager.Connection);
                DocumentFieldDataSet dsResult = new DocumentFieldDataSet();

                oRetrievingAdapter.DataAdapter.SelectCommand = oRetrievingAdapter.SelectCommand;

                DbAdapterHelper.AddValueParameter(oRetrievingAdapter.DataAdapter.SelectCommand, StringTable.CachedString746(), RecordHelper.ToDbValue(mnRececcionFileId));
                DbAdapterHelper.AddValueParameter(oRetrievingAdapter.DataAdapter.SelectCommand, StringTable.TaskIdParameter(), RecordHelper.ToDbValue(mnTaskId));
                DbAdapterHelper.AddValueParameter(oRetrievingAdapter.DataAdapter.SelectCommand, StringTable.TemplateIdParameter(), RecordHelper.ToDbValue(mnTemplateId));
                oRetrievingAdapter.DataAdapter.Fill(dsResult);

                return dsResult;
            } catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                Exception exception = ex;
                throw new DataAccessException(StringTable.TemplateFieldLoadError(), (Exception) exception);
            }
        }

        /// <summary>
        /// Adds a row for each fetched field whose name is not yet in ds. CompareString with false
        /// compares the names as exact binary matches. A name in ds that differs only in case still
        /// counts as missing.
        /// </summary>
        private static void AddMissingFields(DocumentFieldDataSet ds, Guid mnRececcionFileId, Guid mnTaskId, Guid mnTemplateId) {
            var resultFieldRows = FetchRecords(mnRececcionFileId, mnTaskId, mnTemplateId);
            foreach (var dane_file_fieldRow in resultFieldRows.DocumentField)
            {
                if (ds.DocumentField.Count((DocumentFieldDataSet.DocumentFieldRow row) => Operators.CompareString(row.FieldName, dane_file_fieldRow.FieldName, false) == 0) == 0)
                {
                    DocumentFieldDataSet.DocumentFieldRow newRow = ds.DocumentField.NewDocumentFieldRow();
                    newRow.ItemArray = dane_file_fieldRow.ItemArray;
                    // Added rows get a new field code and an empty SourceId, which sets them apart
                    // from rows that came from the template.
                    newRow.FieldCode = StringTable.NewFieldCode();
                    newRow.SourceId = Guid.Empty;
                    ds.DocumentField.AddDocumentFieldRow(newRow);
                }
            }
        }

        /// <summary>
        /// Each distinct ProcedureId is loaded once, and its first ManagerProcedure row goes into a
        /// dictionary keyed by IdentifierValue4. The query is lazy and runs inside ToDictionary,
        /// outside any try. A load that returns no rows makes First throw to the caller.
        /// </summary>
        private static void ApplyProcedureDueDates(DocumentFieldDataSet ds, IDbConnection loConn = null) {
            var mnValAbleList = from aa in ds.DocumentField
                              select aa.ProcedureId;
            var mooDaneFileRows = from mnValAble in mnValAbleList.Distinct()
                                  select ProcedureService.LoadByIdentifierOn(mnValAble, loConn).ManagerProcedure.First();
            ApplyDueDates(
                mooDaneFileRows.ToDictionary((ManagerProcedureDataSet.ManagerProcedureRow aa) => aa.IdentifierValue4, (ManagerProcedureDataSet.ManagerProcedureRow aa) => aa),
                ds,
                loConn
            );
        }

        /// <summary>
        /// Unlike ApplyProcedureDueDates, this builds the lookup from every procedure. If two
        /// procedures share an IdentifierValue4, ToDictionary throws before any field is changed.
        /// </summary>
        public static void LoadRelatedRecords(DocumentFieldDataSet ds, IDbConnection loConn = null) {
            var moTaskRows = ProcedureService.LoadAll(loConn).ManagerProcedure;
            ApplyDueDates(
                moTaskRows.ToDictionary((ManagerProcedureDataSet.ManagerProcedureRow aa) => aa.IdentifierValue4, (ManagerProcedureDataSet.ManagerProcedureRow aa) => aa),
                ds,
                loConn
            );
        }

        /// <summary>
        /// Walks the fields in table order and keeps the last matched procedure while the next
        /// field has the same three key values. This saves a dictionary lookup per row. A field
        /// whose ProcedureId is not in ht is skipped, so it gets neither a name prefix nor a due
        /// date.
        /// </summary>
        private static void ApplyDueDates(Dictionary<Guid, ManagerProcedureDataSet.ManagerProcedureRow> ht, DocumentFieldDataSet ds, IDbConnection loConn = null) {
            ManagerProcedureDataSet.ManagerProcedureRow odFile;

            try {
                odFile = null;
                foreach (DocumentFieldDataSet.DocumentFieldRow oField in ds.DocumentField) {
                    if (odFile == null || oField.KeyValue1 != odFile.KeyValue1 || oField.KeyValue2 != odFile.KeyValue2 || oField.KeyValue3 != odFile.KeyValue3) {
                        odFile = null;
                        ht.TryGetValue(oField.ProcedureId, out odFile);
                        if (odFile == null) {
                            continue;
                        }
                    }
                    // Rows numbered below 900 get their name prefixed with the formatted order
                    // number and a separator. Names of rows numbered 900 or more stay unchanged,
                    // so they do not take the numbered prefix that LoadSortedRecords later sorts
                    // by.
                    if (oField.OrderNumber < 900) {
                        oField.FieldName = RecordLoader.FormatTwoDigits(oField.OrderNumber) + StringTable.NumberSeparator() + oField.FieldName;
                    } else {
                        oField.FieldName = oField.FieldName;
                    }

                    DateTime result = DateTime.MinValue;
                    string date = FormatFieldValue(oField, odFile);
                    // When FormatFieldValue returns an empty or unparseable string, DueDate is
                    // left as it was.
                    if (DateTime.TryParse(date, out result)) {
                        oField.DueDate = result;
                    }
                }

            } catch (Exception ex) {
                // Any exception stops processing of the remaining rows and is then cleared, not
                // rethrown. Rows already processed keep their changes.
                ProjectData.SetProjectError(ex);
                Exception exception = ex;
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Groups the rows by FieldName for RemoveDuplicateFields. The query is deferred, so it
        /// only sees the rows left after the excluded-type removal in that method.
        /// </summary>
        private static void RemoveDuplicatesByName(Guid mnTemplateId, DocumentFieldDataSet ds) {
            RemoveDuplicateFields(mnTemplateId, ds, from aa in ds.DocumentField
                                                    group aa by aa.FieldName into grp
                                                    orderby grp.Key
                                                    select grp);
        }

        private static void RemoveDuplicatesByNote(Guid mnTemplateId, DocumentFieldDataSet ds) {
            RemoveDuplicateFields(mnTemplateId, ds, from aa in ds.DocumentField
                                                    group aa by aa.Note into grp
                                                    orderby grp.Key
                                                    select grp);
        }

        /// <summary>
        /// If the template has no default debtor, rows whose FieldTypeId is in
        /// RecordQueries.ExcludedGuids are removed first. ToArray takes a snapshot, so rows can be
        /// removed while the loop runs.
        /// </summary>
        private static void RemoveDuplicateFields(Guid mnTemplateId, DocumentFieldDataSet ds, IEnumerable<IGrouping<string, DocumentFieldDataSet.DocumentFieldRow>> groupedfieldsGroups) {
            if (DebtorRepository.HasDefaultDebtor(mnTemplateId, null) == false) {
                foreach (var row in ds.DocumentField.ToArray())
                {
                    foreach (var val in RecordQueries.ExcludedGuids)
                    {
                        if (row.FieldTypeId == val)
                        {
                            ds.DocumentField.Rows.Remove(row);
                            break;
                        }
                    }
                }
            }

            // Within each group, rows are visited in descending SourceId order, and only the first
            // row seen for each FieldCode is kept. For example, two rows with FieldCode F and
            // SourceIds A > B: A is kept and B is removed. GroupBy buffers its source, so these
            // removals do not disturb the enumeration.
            foreach (var groups in groupedfieldsGroups)
            {
                var ht = new Hashtable();
                foreach (var oFields in from aa in groups
                                        orderby aa.SourceId descending
                                        select aa)
                {
                    if (!ht.Contains(oFields.FieldCode))
                    {
                        ht.Add(oFields.FieldCode, null);
                    } else
                    {
                        ds.DocumentField.Rows.Remove(oFields);
                    }
                }
            }
        }

        private static void RemoveSystemFields(DocumentFieldDataSet ds) {
            // The snapshot allows removal during iteration. A row numbered 999 is removed on the
            // first pass of the inner loop, which then breaks.
            foreach (var row in ds.DocumentField.ToArray())
            {
                foreach (var val in RecordQueries.ExcludedGuids)
                {
                    if (row.OrderNumber == 999)
                    {
                        ds.DocumentField.Rows.Remove(row);
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Returns the due date as a string in StringTable.DateFormat, or an empty string. The base
        /// date is read from the odFile column named by DateColumnName. If that column is DBNull,
        /// work only goes on when the column is DateValue13.
        /// </summary>
        public static string FormatDueDate(DocumentFieldDataSet.DocumentFieldRow oField, ManagerProcedureDataSet.ManagerProcedureRow odFile) {
            string left = string.Empty;
            if (!oField.IsDateColumnNameNull() && !string.IsNullOrEmpty(oField.DateColumnName))
            {
                DateTime date = DateTime.MinValue;
                bool get_task_date = !Information.IsDBNull(odFile[oField.DateColumnName]);
                if(get_task_date) {
                    date = Conversions.ToDate(odFile[oField.DateColumnName].ToString());
                }

                if (get_task_date || Operators.CompareString(oField.DateColumnName, StringTable.DateValue13Column(), false) == 0)
                {
                    string mcValType = oField.DateColumnName;
                    // For the DateValue1, DateValue13 and DateValue14 columns, the typed value
                    // replaces the base date only when it is later than CommonHelpers.BaseDate().
                    // DateValue13 falls back to DateValue1.
                    if (Operators.CompareString(mcValType, StringTable.DateValue1Column(), false) == 0)
                    {
                        if (!odFile.IsDateValue1Null() && DateTime.Compare(odFile.DateValue1, CommonHelpers.BaseDate()) > 0)
                        {
                            date = odFile.DateValue1;
                        }
                    } else if (Operators.CompareString(mcValType, StringTable.DateValue13Column(), false) == 0)
                    {
                        if (!odFile.IsColumn36Null() && DateTime.Compare(odFile.DateValue13, CommonHelpers.BaseDate()) > 0)
                        {
                            date = odFile.DateValue13;
                        } else if (!odFile.IsDateValue1Null() && DateTime.Compare(odFile.DateValue1, CommonHelpers.BaseDate()) > 0)
                        {
                            date = odFile.DateValue1;
                        }
                    } else if (Operators.CompareString(mcValType, StringTable.DateValue14Column(), false) == 0)
                    {
                        if (!odFile.IsColumn37Null() && DateTime.Compare(odFile.DateValue14, CommonHelpers.BaseDate()) > 0) {
                            date = odFile.DateValue14;
                        }
                    }
                    // A date still at DateTime.MinValue, or any date in 1950 or earlier, gives an
                    // empty result.
                    if (date.Year > 1950) {
                        // A Direction equal to BackwardDirection flips the sign of both offsets.
                        // For example, from 10 March with MonthOffset 1 and DayOffset 5 in
                        // calendar days, forward gives 15 April and backward gives 5 February.
                        int mnSign = 1;
                        if (!oField.IsDirectionNull() && Operators.CompareString(oField.Direction, StringTable.BackwardDirection(), false) == 0) {
                            mnSign = -1;
                        }
                        // A MonthOffset of zero or less leaves the date unchanged.
                        if (oField.MonthOffset > 0) {
                            date = date.AddMonths(oField.MonthOffset * mnSign);
                        }
                        // When WorkingDays is false, this returns the plain calendar-day result
                        // without using the calendar.
                        if (!oField.WorkingDays) {
                            left = date.AddDays((double)(oField.DayOffset * mnSign)).ToString(StringTable.DateFormat());
                            return left;
                        }
                        DateTime dateTime;
                        if (mnSign < 0) {
                            dateTime = calendar.SubtractDays(date, oField.DayOffset * mnSign);
                        }
                        else {
                            dateTime = calendar.AddDays2(date, oField.DayOffset);
                        }
                        // A calendar result equal to DateTime.MinValue leaves the result empty.
                        if (DateTime.Compare(dateTime, DateTime.MinValue) != 0) {
                            left = dateTime.ToString(StringTable.DateFormat());
                        }
                    }
                }
            }
            return left;
        }

        /// <summary>
        /// ValueKind 1 either uses the row's fixed date (when UseFixedValue is set) or computes it
        /// with FormatDueDate. Every other ValueKind, 2 included, gives the fixed date. A null
        /// fixed date gives an empty string, which ApplyDueDates then ignores.
        /// </summary>
        public static string FormatFieldValue(DocumentFieldDataSet.DocumentFieldRow oField, ManagerProcedureDataSet.ManagerProcedureRow odFile) {
            string left = string.Empty;
            if (oField.ValueKind == 1) {
                if (oField.UseFixedValue) {
                    if (!oField.IsFixedDateNull()) {
                        left = oField.FixedDate.ToString(StringTable.DateFormat());
                    }
                }
                else {
                    left = FormatDueDate(oField, odFile);
                }
            }
            else if (oField.ValueKind == 2) {
                if (!oField.IsFixedDateNull()) {
                    left = oField.FixedDate.ToString(StringTable.DateFormat());
                }
            }
            else if (!oField.IsFixedDateNull()) {
                left = oField.FixedDate.ToString(StringTable.DateFormat());
            }
            return left;
        }
    }
}
