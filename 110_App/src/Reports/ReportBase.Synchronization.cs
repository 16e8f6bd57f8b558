/*
 * Builds a table of field flag rows for one owner by walking that owner's source records and
 * working out a display value for each. Synchronize first assembles the source set in one of two
 * ways. When abjw is null it loads the set from the repository, optionally tops it up from a
 * template and makes sure a default record exists; otherwise it does a keyed load. It then makes
 * sure abjs exists and routes each record by its upper-cased table name to ProcessSecondary,
 * ProcessPrimary, ProcessByCode or ProcessDefault, which share abjs as their output table.
 * ProcessByCode resolves values from plans, contacts, loans and deposit JSON, while ProcessDefault
 * runs a filtered scalar query and formats the result.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using AmaCore;
using App.Data;
using App.Data4;
using App.Rendering;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using DataSync;

namespace Reports {
    abstract public partial class ReportBase {

        /// <summary>
        /// Fills abjs with flags for the source records of ownerId and then makes sure a date flag
        /// exists. Rows written directly by ProcessPrimary, ProcessByCode and ProcessDefault are
        /// appended with no duplicate check, so calling this twice on the same abjs adds a second
        /// set of those rows next to the first.
        /// </summary>
        public void Synchronize(Guid ownerId) {
            // Both enumerators are declared up front so the finally blocks below can dispose them
            // even when a loop throws part way.
            IEnumerator rowEnumerator = null;
            IEnumerator<SourceDataSet.SourceRecord> recordEnumerator = null;
            SourceDataSet source = null;
            // With abjw null the set comes straight from the repository by owner id and may be
            // enriched from a template; otherwise the keyed branch further down is taken.
            if (abjw == null) {
                source = ProcedureRepository.LoadById(ownerId);
                // Copying happens only when copyFromSource is set. The template is found through
                // the document loaded for RecordId, and only that document's first row is used.
                if (copyFromSource) {
                    DocumentRecord document = DataAccess.ReportBuilder.LoadDataSetById(RecordId);
                    // With no document rows there is no template, so the copy is skipped and only
                    // the default-record check below applies.
                    if (document.Documents.RowCount > 0) {
                        // The template is loaded by the SourceId of the first document row, not by
                        // ownerId, so records may come from another owner's set.
                        SourceDataSet template = ProcedureRepository.LoadById(document.Documents[0].SourceId);
                        try {
                            // Only the template's first record table is walked, and each row is
                            // cast to SourceRecord, so every row there must be of that type.
                            rowEnumerator = template.RecordTables[0].Rows.GetEnumerator();
                            while (rowEnumerator.MoveNext()) {
                                SourceDataSet.SourceRecord templateRecord = (SourceDataSet.SourceRecord)rowEnumerator.Current;
                                // Duplicate guard: a template record is copied only when no row in
                                // the target's first record table already carries its Id. Example:
                                // template ids A and B, target already holding A, so only B is
                                // added.
                                if (source.RecordTables[0].Select(string.Format(StringTable.SourceIdFilterFormat(), templateRecord.Id)).Length == 0) {
                                    // The copy keeps the template record's Id but sets the owner
                                    // to ownerId. Each value is passed as text together with its
                                    // column kind, so Guids, the integer value type and the
                                    // boolean all go through their text forms.
                                    SourceDataSet.SourceRecord newRecord = source.Records.NewSourceRecord();
                                    RecordHelper.SetRowValue(newRecord, StringTable.IdColumn(), CommonHelpers.GuidToText(templateRecord.Id), RecordHelper.ColumnSource.Guid);
                                    RecordHelper.SetRowValue(newRecord, StringTable.OwnerIdColumn(), CommonHelpers.GuidToText(ownerId), RecordHelper.ColumnSource.Guid);
                                    RecordHelper.SetRowValue(newRecord, StringTable.CaptionColumn(), templateRecord.Caption, RecordHelper.ColumnSource.Text);
                                    RecordHelper.SetRowValue(newRecord, StringTable.ValueTypeColumn(), Conversions.ToString(templateRecord.ValueType), RecordHelper.ColumnSource.Integer);
                                    RecordHelper.SetRowValue(newRecord, StringTable.TableNameColumn(), templateRecord.TableName, RecordHelper.ColumnSource.Text);
                                    RecordHelper.SetRowValue(newRecord, StringTable.FieldNameColumn(), templateRecord.FieldName, RecordHelper.ColumnSource.Text);
                                    RecordHelper.SetRowValue(newRecord, StringTable.ReadOnlyColumn(), Conversions.ToString(templateRecord.IsReadOnly), RecordHelper.ColumnSource.Boolean);
                                    // Parent and linked ids are optional. They are written only
                                    // when the template has them, so otherwise the new row's
                                    // columns stay null instead of holding an empty Guid.
                                    if (!templateRecord.IsParentIdNull()) {
                                        RecordHelper.SetRowValue(newRecord, StringTable.ParentIdColumn(), CommonHelpers.GuidToText(templateRecord.ParentId), RecordHelper.ColumnSource.Guid);
                                    }
                                    if (!templateRecord.IsLinkedIdNull()) {
                                        RecordHelper.SetRowValue(newRecord, StringTable.LinkedIdColumn(), CommonHelpers.GuidToText(templateRecord.LinkedId), RecordHelper.ColumnSource.Guid);
                                    }
                                    // RaiseStepCompleted fires once per copied record; template
                                    // rows skipped by the duplicate guard raise nothing.
                                    source.Records.AddSourceRecord(newRecord);
                                    RaiseStepCompleted();
                                }
                            }
                        } finally {
                            // The non-generic enumerator may or may not implement IDisposable, so
                            // it is tested before disposal, as foreach would do.
                            if (rowEnumerator is IDisposable) {
                                (rowEnumerator as IDisposable).Dispose();
                            }
                        }
                    }
                }
                // When the default filter matches nothing, one default record is added with value
                // type 7, the id built from 409, empty parent and linked ids, and false. This
                // check runs whether or not a template copy took place.
                if (source.Records.Select(StringTable.DefaultRecordFilter()).Length == 0) {
                    source.Records.AddSourceRecord(ownerId, StringTable.DefaultRecordCaption(), 7, StringTable.DefaultTableName(), StringTable.DefaultFieldName(), CommonHelpers.GuidFromLong(409L), Guid.Empty, Guid.Empty, false);
                }
            } else {
                // In the keyed branch the set is loaded by owner id plus the text from
                // abjw.LoadParts. Section numbers are assigned right after loading, before any
                // record is routed.
                string parts = abjw.LoadParts();
                // StrComp treats null as an empty string, so both a null and an empty result count
                // as empty here and neither triggers the keyed load.
                if (Strings.StrComp(parts, string.Empty, Constants.vbBinaryCompare) != 0) {
                    source = ProcedureRepository.LoadByIdAndKey(ownerId, parts);
                    ReportDataSource.AssignAllSectionNumbers(source);
                }
            }
            // abjs is created only when missing and is otherwise reused, so flags from an earlier
            // call stay and new ones are appended after them.
            if (abjs == null) {
                abjs = new InternalDataSet().Flags;
            }
            try {
                // The generic enumerator is disposed in the finally block even if a handler
                // throws. ProcessDefault catches its own errors, so a failing field there does not
                // end the loop.
                recordEnumerator = source.Records.GetEnumerator();
                while (recordEnumerator.MoveNext()) {
                    SourceDataSet.SourceRecord record = recordEnumerator.Current;
                    // The table name is upper-cased and then compared in binary mode, which is
                    // StrComp's default. A StringTable name containing lower-case letters could
                    // therefore never match.
                    string tableName = record.TableName.ToUpper();
                    // The secondary table is tested first, then the primary and code tables. Any
                    // other table name falls through to ProcessDefault, which resolves it against
                    // the database.
                    switch (Strings.StrComp(tableName, StringTable.SecondaryTableName())) {
                        case 0:
                            ProcessSecondary(ownerId, abjs, record);
                            break;
                        default:
                            if (Strings.StrComp(tableName, StringTable.PrimaryTableName(), Constants.vbBinaryCompare) == 0) {
                                ProcessPrimary(ownerId, abjs, record);
                            } else if (Strings.StrComp(tableName, StringTable.CodeTableName(), Constants.vbBinaryCompare) == 0) {
                                ProcessByCode(ownerId, abjs, record);
                            } else {
                                ProcessDefault(ownerId, abjs, record);
                            }
                            break;
                    }
                }
            } finally {
                // The null-conditional call covers the case where GetEnumerator itself threw and
                // the variable was never assigned.
                recordEnumerator?.Dispose();
            }
            // After all records, a date flag is appended only if abjs holds no row matching the
            // date filter, so a matching row from a record or an earlier call suppresses it. It
            // uses the date part of abjr's timestamp in long form, value type 7, the id built from
            // 161, and true for both trailing flags.
            if (abjs.Select(StringTable.DateFlagFilter()).Length == 0) {
                abjs.AddFlagRow(ownerId, StringTable.DefaultTableName(), StringTable.DateFieldName(), StringTable.DateFieldCaption(), 7, CommonHelpers.FormatDate(abjr.GetTimestamp().Date, CommonHelpers.DateMode.Long), CommonHelpers.GuidFromLong(161L), true, true);
            }
        }

        /// <summary>
        /// Handles primary-table records. Two upper-cased field keys produce a value from abjr's
        /// timestamp, and every other field is passed to NotifyAdded.
        /// </summary>
        private void ProcessPrimary(Guid ownerId, InternalDataSet.FlagTable flags, SourceDataSet.SourceRecord record) {
            switch (Strings.StrComp(record.FieldName.ToUpper(), StringTable.CurrentDateKey())) {
                case 0:
                    // Uses the full timestamp in long date form, not only the date part as the
                    // closing flag in Synchronize does.
                    flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, CommonHelpers.FormatDate(abjr.GetTimestamp(), CommonHelpers.DateMode.Long), record.Id, true, record.IsReadOnly);
                    break;
                default:
                    if (Strings.StrComp(record.FieldName.ToUpper(), StringTable.CurrentDateTextKey(), Constants.vbBinaryCompare) == 0) {
                        // The text variant formats the same timestamp with DateTextFormat instead
                        // of the long-date helper.
                        flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, abjr.GetTimestamp().ToString(StringTable.DateTextFormat()), record.Id, true, record.IsReadOnly);
                    } else {
                        // No flag row is written here for other fields; what happens to them is
                        // left to NotifyAdded.
                        NotifyAdded(ownerId, flags, record);
                    }
                    break;
            }
            // Fires once per record, whichever branch ran.
            RaiseStepCompleted();
        }

        /// <summary>
        /// Resolves code-table records by matching the upper-cased field name against a chain of
        /// keys. Each branch computes one text and appends one row, and an unknown key still gets a
        /// row holding NotSpecifiedText. The case summary branch is the only one that can add
        /// nothing.
        /// </summary>
        private void ProcessByCode(Guid ownerId, InternalDataSet.FlagTable flags, SourceDataSet.SourceRecord record) {
            // Both empty-value keys map to the same EmptyValueText. As with table routing, a key
            // only matches if it is written in upper case, because the field name is upper-cased
            // before a binary comparison.
            switch (Strings.StrComp(record.FieldName.ToUpper(), StringTable.EmptyValueKey())) {
                case 0:
                    flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, StringTable.EmptyValueText(), record.Id, true, record.IsReadOnly);
                    break;
                default:
                    if (Strings.StrComp(record.FieldName.ToUpper(), StringTable.EmptyValueKey2(), Constants.vbBinaryCompare) == 0) {
                        flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, StringTable.EmptyValueText(), record.Id, true, record.IsReadOnly);
                    } else if (Strings.StrComp(record.FieldName.ToUpper(), StringTable.CaseSummaryKey(), Constants.vbBinaryCompare) == 0) {
                        // The summary is built only when the first page found for abju has a file
                        // name ending in CaseTemplateSuffix. Otherwise no flag row is added for
                        // this record at all.
                        if (PageGateway.FindFirstPage(abju).FileName.EndsWith(StringTable.CaseTemplateSuffix())) {
                            // The builder receives abjx, RecordId, abks, the primary guid and
                            // abju, and its BuildText result becomes the flag value.
                            string summaryText = new CaseSummaryBuilder(abjx, RecordId, abks, GetPrimaryGuid(), abju).BuildText();
                            flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, summaryText, record.Id, true, record.IsReadOnly);
                        }
                    } else if (Strings.StrComp(record.FieldName.ToUpper(), StringTable.LoanShortAddressKey(), Constants.vbBinaryCompare) == 0) {
                        // The loan branches share one pattern: an empty loan id yields
                        // NotSpecifiedText instead of calling the address lookup. This key uses
                        // the short address form.
                        Guid loanId = GetLoanId();
                        if (loanId == Guid.Empty) {
                            flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, StringTable.NotSpecifiedText(), record.Id, true, record.IsReadOnly);
                        } else {
                            flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, AddressRepository.GetShortAddress(loanId), record.Id, true, record.IsReadOnly);
                        }
                    } else if (Strings.StrComp(record.FieldName.ToUpper(), StringTable.LoanAddressKey(), Constants.vbBinaryCompare) == 0) {
                        // Both long-address keys call GetDisplayAddress with the same arguments,
                        // so they produce identical text.
                        Guid loanId = GetLoanId();
                        if (loanId == Guid.Empty) {
                            flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, StringTable.NotSpecifiedText(), record.Id, true, record.IsReadOnly);
                        } else {
                            flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, AddressRepository.GetDisplayAddress(loanId, true, true), record.Id, true, record.IsReadOnly);
                        }
                    } else if (Strings.StrComp(record.FieldName.ToUpper(), StringTable.LoanAddressKey2(), Constants.vbBinaryCompare) == 0) {
                        Guid loanId = GetLoanId();
                        if (loanId == Guid.Empty) {
                            flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, StringTable.NotSpecifiedText(), record.Id, true, record.IsReadOnly);
                        } else {
                            flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, AddressRepository.GetDisplayAddress(loanId, true, true), record.Id, true, record.IsReadOnly);
                        }
                    } else if (Strings.StrComp(record.FieldName.ToUpper(), StringTable.OwnerValueKey1(), Constants.vbBinaryCompare) == 0) {
                        // Each owner value key reads one column of the row found by GetOwnerId,
                        // pairing OwnerValueKey1 with OwnerValueColumn1 and so on. An empty owner
                        // id gives NotSpecifiedText.
                        Guid ownerKey = GetOwnerId();
                        if (ownerKey == Guid.Empty) {
                            flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, StringTable.NotSpecifiedText(), record.Id, true, record.IsReadOnly);
                        } else {
                            flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, GetRowFieldValue(ownerKey, StringTable.OwnerValueColumn1(), false), record.Id, true, record.IsReadOnly);
                        }
                    } else if (Strings.StrComp(record.FieldName.ToUpper(), StringTable.OwnerValueKey2(), Constants.vbBinaryCompare) == 0) {
                        Guid ownerKey = GetOwnerId();
                        if (ownerKey == Guid.Empty) {
                            flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, StringTable.NotSpecifiedText(), record.Id, true, record.IsReadOnly);
                        } else {
                            flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, GetRowFieldValue(ownerKey, StringTable.OwnerValueColumn2(), false), record.Id, true, record.IsReadOnly);
                        }
                    } else if (Strings.StrComp(record.FieldName.ToUpper(), StringTable.OwnerValueKey3(), Constants.vbBinaryCompare) == 0) {
                        Guid ownerKey = GetOwnerId();
                        if (ownerKey == Guid.Empty) {
                            flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, StringTable.NotSpecifiedText(), record.Id, true, record.IsReadOnly);
                        } else {
                            flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, GetRowFieldValue(ownerKey, StringTable.OwnerValueColumn3(), false), record.Id, true, record.IsReadOnly);
                        }
                    } else if (Strings.StrComp(record.FieldName.ToUpper(), StringTable.ReportTextKey(), Constants.vbBinaryCompare) == 0) {
                        // The report text row passes false as the eighth argument where the other
                        // rows pass true, and keeps the record's own read-only setting.
                        flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, BuildReportText(), record.Id, false, record.IsReadOnly);
                    } else if (Strings.StrComp(record.FieldName.ToUpper(), StringTable.LockedEmptyKey(), Constants.vbBinaryCompare) == 0) {
                        // This key always yields NotSpecifiedText and forces the read-only
                        // argument to true, ignoring record.IsReadOnly.
                        flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, StringTable.NotSpecifiedText(), record.Id, true, true);
                    } else if (Strings.StrComp(record.FieldName.ToUpper(), StringTable.SecondaryTitleKey(), Constants.vbBinaryCompare) == 0) {
                        // Secondary plan branches read only the first plan item. An empty plan
                        // falls back to NotSpecifiedText, or to NoDateText for the date key.
                        if (SecondaryPlan().Items.RowCount > 0) {
                            flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, SecondaryPlan().Items[0].Title, record.Id, true, record.IsReadOnly);
                        } else {
                            flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, StringTable.NotSpecifiedText(), record.Id, true, record.IsReadOnly);
                        }
                    } else if (Strings.StrComp(record.FieldName.ToUpper(), StringTable.SecondaryAddressKey(), Constants.vbBinaryCompare) == 0) {
                        // The text starts as the fallback and is overwritten only when a plan item
                        // exists, so a row is written in both cases.
                        string text = StringTable.NotSpecifiedText();
                        if (SecondaryPlan().Items.RowCount > 0) {
                            text = AddressRepository.GetDisplayAddress(SecondaryPlan().Items[0].ContactId, true, true);
                        }
                        flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, text, record.Id, true, record.IsReadOnly);
                    } else if (Strings.StrComp(record.FieldName.ToUpper(), StringTable.SecondaryShortAddressKey(), Constants.vbBinaryCompare) == 0) {
                        string text = StringTable.NotSpecifiedText();
                        if (SecondaryPlan().Items.RowCount > 0) {
                            text = AddressRepository.GetShortAddress(SecondaryPlan().Items[0].ContactId);
                        }
                        flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, text, record.Id, true, record.IsReadOnly);
                    } else if (Strings.StrComp(record.FieldName.ToUpper(), StringTable.SecondaryNameKey(), Constants.vbBinaryCompare) == 0) {
                        string text = StringTable.NotSpecifiedText();
                        BankContactCollection contacts = null;
                        if (SecondaryPlan().Items.RowCount > 0) {
                            // Contact fields come from the first contact loaded for the item's
                            // ContactId. A null column keeps the fallback text instead of writing
                            // an empty value, and the same pattern repeats for code, account,
                            // correspondent account and tax number.
                            contacts = AddressRepository.LoadByKey(SecondaryPlan().Items[0].ContactId, null, null);
                            if (!contacts.Contacts[0].IsNameNull()) {
                                text = contacts.Contacts[0].Name;
                            }
                        }
                        flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, text, record.Id, true, record.IsReadOnly);
                    } else if (Strings.StrComp(record.FieldName.ToUpper(), StringTable.SecondaryCodeKey(), Constants.vbBinaryCompare) == 0) {
                        string text = StringTable.NotSpecifiedText();
                        BankContactCollection contacts = null;
                        if (SecondaryPlan().Items.RowCount > 0) {
                            contacts = AddressRepository.LoadByKey(SecondaryPlan().Items[0].ContactId, null, null);
                            if (!contacts.Contacts[0].IsCodeNull()) {
                                text = contacts.Contacts[0].Code;
                            }
                        }
                        flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, text, record.Id, true, record.IsReadOnly);
                    } else if (Strings.StrComp(record.FieldName.ToUpper(), StringTable.SecondaryAccountKey(), Constants.vbBinaryCompare) == 0) {
                        string text = StringTable.NotSpecifiedText();
                        BankContactCollection contacts = null;
                        if (SecondaryPlan().Items.RowCount > 0) {
                            contacts = AddressRepository.LoadByKey(SecondaryPlan().Items[0].ContactId, null, null);
                            if (!contacts.Contacts[0].IsAccountNumberNull()) {
                                text = contacts.Contacts[0].AccountNumber;
                            }
                        }
                        flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, text, record.Id, true, record.IsReadOnly);
                    } else if (Strings.StrComp(record.FieldName.ToUpper(), StringTable.SecondaryCorrespondentAccountKey(), Constants.vbBinaryCompare) == 0) {
                        string text = StringTable.NotSpecifiedText();
                        BankContactCollection contacts = null;
                        if (SecondaryPlan().Items.RowCount > 0) {
                            contacts = AddressRepository.LoadByKey(SecondaryPlan().Items[0].ContactId, null, null);
                            if (!contacts.Contacts[0].IsCorrespondentAccountNull()) {
                                text = contacts.Contacts[0].CorrespondentAccount;
                            }
                        }
                        flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, text, record.Id, true, record.IsReadOnly);
                    } else if (Strings.StrComp(record.FieldName.ToUpper(), StringTable.SecondaryDateKey(), Constants.vbBinaryCompare) == 0) {
                        if (SecondaryPlan().Items.RowCount > 0) {
                            // A date is shown only when HasDate is set and the column is not null.
                            // Example: HasDate true with a null date gives NoDateText, just as an
                            // empty plan does.
                            if (SecondaryPlan().Items[0].HasDate && !SecondaryPlan().Items[0].IsDateNull()) {
                                flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, CommonHelpers.FormatDate(SecondaryPlan().Items[0].Date, CommonHelpers.DateMode.Long), record.Id, true, record.IsReadOnly);
                            } else {
                                flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, StringTable.NoDateText(), record.Id, true, record.IsReadOnly);
                            }
                        } else {
                            flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, StringTable.NoDateText(), record.Id, true, record.IsReadOnly);
                        }
                    } else if (Strings.StrComp(record.FieldName.ToUpper(), StringTable.TertiaryTitleKey(), Constants.vbBinaryCompare) == 0) {
                        // Tertiary plan branches mirror the secondary ones for title, address,
                        // code and name, each reading only the plan's first item.
                        if (TertiaryPlan().Items.RowCount > 0) {
                            flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, TertiaryPlan().Items[0].Title, record.Id, true, record.IsReadOnly);
                        } else {
                            flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, StringTable.NotSpecifiedText(), record.Id, true, record.IsReadOnly);
                        }
                    } else if (Strings.StrComp(record.FieldName.ToUpper(), StringTable.TertiaryAddressKey(), Constants.vbBinaryCompare) == 0) {
                        string text = StringTable.NotSpecifiedText();
                        if (TertiaryPlan().Items.RowCount > 0) {
                            text = AddressRepository.GetDisplayAddress(TertiaryPlan().Items[0].ContactId, true, true);
                        }
                        flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, text, record.Id, true, record.IsReadOnly);
                    } else if (Strings.StrComp(record.FieldName.ToUpper(), StringTable.TertiaryCodeKey(), Constants.vbBinaryCompare) == 0) {
                        string text = StringTable.NotSpecifiedText();
                        BankContactCollection contacts = null;
                        if (TertiaryPlan().Items.RowCount > 0) {
                            contacts = AddressRepository.LoadByKey(TertiaryPlan().Items[0].ContactId, null, null);
                            if (!contacts.Contacts[0].IsCodeNull()) {
                                text = contacts.Contacts[0].Code;
                            }
                        }
                        flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, text, record.Id, true, record.IsReadOnly);
                    } else if (Strings.StrComp(record.FieldName.ToUpper(), StringTable.TertiaryNameKey(), Constants.vbBinaryCompare) == 0) {
                        string text = StringTable.NotSpecifiedText();
                        BankContactCollection contacts = null;
                        if (TertiaryPlan().Items.RowCount > 0) {
                            contacts = AddressRepository.LoadByKey(TertiaryPlan().Items[0].ContactId, null, null);
                            if (!contacts.Contacts[0].IsNameNull()) {
                                text = contacts.Contacts[0].Name;
                            }
                        }
                        flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, text, record.Id, true, record.IsReadOnly);
                    } else if (Strings.StrComp(record.FieldName.ToUpper(), StringTable.SixthTitleKey(), Constants.vbBinaryCompare) == 0) {
                        // Sixth plan branches follow the same first-item and fallback pattern for
                        // title, address, code and name.
                        if (SixthPlan().Items.RowCount > 0) {
                            flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, SixthPlan().Items[0].Title, record.Id, true, record.IsReadOnly);
                        } else {
                            flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, StringTable.NotSpecifiedText(), record.Id, true, record.IsReadOnly);
                        }
                    } else if (Strings.StrComp(record.FieldName.ToUpper(), StringTable.SixthAddressKey(), Constants.vbBinaryCompare) == 0) {
                        string text = StringTable.NotSpecifiedText();
                        if (SixthPlan().Items.RowCount > 0) {
                            text = AddressRepository.GetDisplayAddress(SixthPlan().Items[0].ContactId, true, true);
                        }
                        flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, text, record.Id, true, record.IsReadOnly);
                    } else if (Strings.StrComp(record.FieldName.ToUpper(), StringTable.SixthCodeKey(), Constants.vbBinaryCompare) == 0) {
                        string text = StringTable.NotSpecifiedText();
                        BankContactCollection contacts = null;
                        if (SixthPlan().Items.RowCount > 0) {
                            contacts = AddressRepository.LoadByKey(SixthPlan().Items[0].ContactId, null, null);
                            if (!contacts.Contacts[0].IsCodeNull()) {
                                text = contacts.Contacts[0].Code;
                            }
                        }
                        flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, text, record.Id, true, record.IsReadOnly);
                    } else if (Strings.StrComp(record.FieldName.ToUpper(), StringTable.SixthNameKey(), Constants.vbBinaryCompare) == 0) {
                        string text = StringTable.NotSpecifiedText();
                        BankContactCollection contacts = null;
                        if (SixthPlan().Items.RowCount > 0) {
                            contacts = AddressRepository.LoadByKey(SixthPlan().Items[0].ContactId, null, null);
                            if (!contacts.Contacts[0].IsNameNull()) {
                                text = contacts.Contacts[0].Name;
                            }
                        }
                        flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, text, record.Id, true, record.IsReadOnly);
                    } else if (Strings.StrComp(record.FieldName.ToUpper(), StringTable.DepositTransferKey(), Constants.vbBinaryCompare) == 0) {
                        // The text stays NoDepositTransferText unless the first loan procedure
                        // carries non-empty DepositInfo JSON with TransferInFavorOfAU set. In that
                        // case TransferredToDeposit is formatted into DepositTransferFormat; for
                        // example, a TransferredToDeposit of 1500 fills the format with 1500.
                        string depositText = StringTable.NoDepositTransferText();
                        if (Loans().Procedures.RowCount > 0) {
                            ManagerProcedureDataSet.ManagerProcedureRow procedure = Loans().Procedures[0];
                            if (!string.IsNullOrEmpty(procedure.DepositInfo)) {
                                // Malformed JSON makes Newtonsoft.Json throw here, and with no
                                // catch in this method or in Synchronize the exception leaves
                                // Synchronize.
                                OBVEVO.Domain.ManagerProcedure.InfoAboutDeposit deposit = Newtonsoft.Json.JsonConvert.DeserializeObject<OBVEVO.Domain.ManagerProcedure.InfoAboutDeposit>(procedure.DepositInfo);
                                if (deposit.TransferInFavorOfAU) {
                                    depositText = string.Format(StringTable.DepositTransferFormat(), deposit.TransferredToDeposit);
                                }
                            }
                        }
                        flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, depositText, record.Id, true, record.IsReadOnly);
                    } else if (Strings.StrComp(record.FieldName.ToUpper(), StringTable.SecondaryTaxNumberKey(), Constants.vbBinaryCompare) == 0) {
                        string text = StringTable.NotSpecifiedText();
                        if (SecondaryPlan().Items.RowCount > 0) {
                            BankContactCollection contacts = AddressRepository.LoadByKey(SecondaryPlan().Items[0].ContactId, null, null);
                            if (!contacts.Contacts[0].IsTaxNumberNull()) {
                                text = contacts.Contacts[0].TaxNumber;
                            }
                        }
                        flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, text, record.Id, true, record.IsReadOnly);
                    } else {
                        // A key not matched above still produces a row, so a skipped case summary
                        // is the only way a record reaching this method gets no row here.
                        flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, StringTable.NotSpecifiedText(), record.Id, true, record.IsReadOnly);
                    }
                    break;
            }
            // Fires once per record, including when the case summary branch added nothing.
            RaiseStepCompleted();
        }

        /// <summary>
        /// Resolves a field of any other table by building a row filter from the current report
        /// keys, running one scalar query and formatting the result. Tables with no known filter go
        /// to NotifyRemoved and get no row. Any exception is logged and reported through abjo, so a
        /// failing field adds no row but does not stop Synchronize.
        /// </summary>
        private void ProcessDefault(Guid ownerId, InternalDataSet.FlagTable flags, SourceDataSet.SourceRecord record) {
            try {
                System.Text.StringBuilder filter = new System.Text.StringBuilder();
                // The filter depends on the table: the summary table keys on Summary().Id, the
                // record table on RecordId, the two guid tables on the primary guid or abks, and
                // the combined table on up to all three. A missing key adds no condition, which
                // can leave the filter empty.
                switch (Strings.StrComp(record.TableName.ToUpper(), StringTable.SummaryTableName())) {
                    case 0:
                        if (Summary() != null) {
                            filter.AppendFormat(StringTable.SummaryFilterFormat(), record.TableName, CommonHelpers.GuidToText(Summary().Id));
                        }
                        break;
                    default:
                        if (Strings.StrComp(record.TableName.ToUpper(), StringTable.RecordTableName(), Constants.vbBinaryCompare) == 0) {
                            if (RecordId != Guid.Empty) {
                                filter.AppendFormat(StringTable.RecordFilterFormat(), record.TableName, CommonHelpers.GuidToText(RecordId));
                            }
                        } else if (Strings.StrComp(record.TableName.ToUpper(), StringTable.CombinedTableName(), Constants.vbBinaryCompare) == 0) {
                            if (RecordId != Guid.Empty) {
                                filter.AppendFormat(StringTable.RecordFilterFormat(), record.TableName, CommonHelpers.GuidToText(RecordId));
                            }
                            if (GetPrimaryGuid() != Guid.Empty) {
                                // The separator is appended only when the filter already has
                                // content, so it never leads the text. Example: RecordId empty,
                                // primary guid and abks set gives the primary condition, the
                                // separator, then the secondary condition.
                                if (filter.Length > 0) {
                                    filter.Append(StringTable.CachedString772());
                                }
                                filter.AppendFormat(StringTable.PrimaryFilterFormat(), record.TableName, CommonHelpers.GuidToText(GetPrimaryGuid()));
                            }
                            if (abks != Guid.Empty) {
                                if (filter.Length > 0) {
                                    filter.Append(StringTable.CachedString772());
                                }
                                filter.AppendFormat(StringTable.SecondaryFilterFormat(), record.TableName, CommonHelpers.GuidToText(abks));
                            }
                        } else if (Strings.StrComp(record.TableName.ToUpper(), StringTable.PrimaryGuidTableName(), Constants.vbBinaryCompare) == 0) {
                            if (GetPrimaryGuid() != Guid.Empty) {
                                filter.AppendFormat(StringTable.PrimaryFilterFormat(), record.TableName, CommonHelpers.GuidToText(GetPrimaryGuid()));
                            }
                        } else if (Strings.StrComp(record.TableName.ToUpper(), StringTable.SecondaryGuidTableName(), Constants.vbBinaryCompare) == 0) {
                            if (abks != Guid.Empty) {
                                filter.AppendFormat(StringTable.SecondaryFilterFormat(), record.TableName, CommonHelpers.GuidToText(abks));
                            }
                        } else {
                            // Unknown tables return before the adapter is created, so no query
                            // runs and no flag row is written.
                            NotifyRemoved(ownerId, flags, record);
                            return;
                        }
                        break;
                }
                // The adapter is created on the shared connection, passed by reference, even when
                // the filter is empty and no query follows.
                ScalarQueryAdapter adapter = new ScalarQueryAdapter(ref DbConnectionManager.Connection);
                object value = null;
                // With an empty filter no query is issued and value stays null, so the field lands
                // in the missing-value handling instead of selecting unfiltered rows.
                if (!string.IsNullOrEmpty(filter.ToString())) {
                    // The query text is ScalarQueryFormat filled with field name, table name and
                    // the filter builder, which string.Format turns into text.
                    value = adapter.CreateCommand2(string.Format(StringTable.ScalarQueryFormat(), record.FieldName, record.TableName, filter));
                }
                // For the loan table's number field, a non-empty ExternalNumber on the first loan
                // overrides whatever the query returned. These tests use the stored names, not
                // upper-cased ones, so they are case-sensitive.
                if (Strings.StrComp(record.TableName, StringTable.LoanTableName(), Constants.vbBinaryCompare) == 0 && Strings.StrComp(record.FieldName, StringTable.LoanNumberField(), Constants.vbBinaryCompare) == 0 && !string.IsNullOrEmpty(FirstLoan().ExternalNumber)) {
                    value = FirstLoan().ExternalNumber;
                }
                // Null and DBNull get field-specific fallbacks: session time gets
                // NoSessionTimeText, the decision and base date fields get BaseDate in long form,
                // and every other field gets NoValueText.
                if (Information.IsDBNull(value) || value == null) {
                    if (Strings.StrComp(record.FieldName, StringTable.SessionTimeField(), Constants.vbBinaryCompare) == 0) {
                        value = StringTable.NoSessionTimeText();
                    } else if (Strings.StrComp(record.FieldName, StringTable.DecisionDateField(), Constants.vbBinaryCompare) == 0 || Strings.StrComp(record.FieldName, StringTable.BaseDateField(), Constants.vbBinaryCompare) == 0) {
                        value = CommonHelpers.FormatDate(CommonHelpers.BaseDate(), CommonHelpers.DateMode.Long);
                    } else {
                        value = StringTable.NoValueText();
                    }
                } else if (Information.IsDate(value)) {
                    // Reached only for values that IsDate accepts, which includes strings that
                    // parse as dates as well as DateTime values. The three raw date fields skip
                    // every format below and are converted to text unchanged.
                    if (Strings.StrComp(record.FieldName, StringTable.RawDateField1(), Constants.vbBinaryCompare) != 0 && Strings.StrComp(record.FieldName, StringTable.RawDateField2(), Constants.vbBinaryCompare) != 0 && Strings.StrComp(record.FieldName, StringTable.RawDateField3(), Constants.vbBinaryCompare) != 0) {
                        // The hearing date for one set of owner ids, or the decision date for
                        // another set, is shown as a short date followed by YearSuffix instead of
                        // the long form.
                        if (Strings.StrComp(record.FieldName, StringTable.HearingDateField(), Constants.vbBinaryCompare) == 0 && (ownerId == CommonHelpers.GuidFromLong(10375L) || ownerId == CommonHelpers.GuidFromLong(188L) || ownerId == CommonHelpers.GuidFromLong(10212L) || ownerId == CommonHelpers.GuidFromLong(10616L) || ownerId == CommonHelpers.GuidFromLong(10617L)) || Strings.StrComp(record.FieldName, StringTable.DecisionDateField(), Constants.vbBinaryCompare) == 0 && (ownerId == CommonHelpers.GuidFromLong(10378L) || ownerId == CommonHelpers.GuidFromLong(10401L))) {
                            value = Conversions.ToDate(value).ToShortDateString() + StringTable.YearSuffix();
                        } else if (Strings.StrComp(record.FieldName, StringTable.SessionTimeField(), Constants.vbBinaryCompare) == 0) {
                            string timeText = string.Empty;
                            string dateText = string.Empty;
                            DateTime sessionDate;
                            // The session value is turned into text and parsed back. If parsing
                            // fails, both parts stay empty and the short format is filled with two
                            // empty strings.
                            if (DateTime.TryParse(Conversions.ToDate(value).ToString(), out sessionDate)) {
                                if (IsSpecialProduct()) {
                                    dateText = CommonHelpers.FormatDate(sessionDate, CommonHelpers.DateMode.Long);
                                    // Hours and minutes are zero-padded to two digits around
                                    // HourSeparator and followed by MinuteSuffix. Example: 9:05
                                    // gives 09, the separator, 05, then the suffix.
                                    timeText = sessionDate.Hour.ToString().PadLeft(2, '0') + StringTable.HourSeparator() + sessionDate.Minute.ToString().PadLeft(2, '0') + StringTable.MinuteSuffix();
                                    value = string.Format(StringTable.SessionTimeFormat(), dateText, timeText);
                                } else {
                                    dateText = sessionDate.ToShortDateString();
                                    // Outside the special product the short date is paired with
                                    // FormatDateOrEmpty of the same value in
                                    // SessionTimeShortFormat.
                                    timeText = CommonHelpers.FormatDateOrEmpty(sessionDate);
                                    value = string.Format(StringTable.SessionTimeShortFormat(), dateText, timeText);
                                }
                            } else {
                                value = string.Format(StringTable.SessionTimeShortFormat(), dateText, timeText);
                            }
                        } else {
                            // Every other date field uses the long date form.
                            value = CommonHelpers.FormatDate(Conversions.ToDate(value), CommonHelpers.DateMode.Long);
                        }
                    }
                }
                // Whatever value now holds, whether fallback text, a formatted date or an
                // unchanged raw value, is written as text with the record's metadata.
                flags.AddFlagRow(ownerId, record.TableName, record.FieldName, record.Caption, record.ValueType, Conversions.ToString(value), record.Id, true, record.IsReadOnly);
            } catch (Exception exception) {
                // The project error state is set and later cleared around the handling, so it does
                // not remain set after this field.
                ProjectData.SetProjectError(exception);
                Exception ex = exception;
                // The failure is logged through abjk with FieldValueErrorMessage. abjo is copied
                // to a local first, so the handler tested for null is the one that gets called.
                abjk.Error(StringTable.FieldValueErrorMessage(), ex);
                StatusHandler handler = abjo;
                if (handler != null) {
                    // The event text is the table name and field name joined by FieldSeparator,
                    // which identifies the field that failed.
                    handler(this, new TextValueEventArgs(record.TableName + StringTable.FieldSeparator() + record.FieldName));
                }
                ProjectData.ClearProjectError();
            }
        }
    }
}
