/*
 * Lets the user edit one row of a report's field grid, then writes that choice into the row and
 * into the related field rows. The constructor reads the row's kind and code and picks one of
 * three editors: a ValueForm for typed values, a ProviderHost window for supported external
 * providers, or a SelectionDialog for lists. It also hooks the handler that runs when that editor
 * closes. Typed text goes through ApplyValue, which checks it as text, date, integer or amount.
 * Selections go through ApplyResult, which routes by key to the Fill* methods; these scan
 * selectionState.Fields.Flags by dot-separated code, write column 5 of the matching rows and
 * record the chosen items in selectionState. Failures are logged, and are shown to the user unless
 * SuppressMessages is set.
 */
using GARTARO.Domain.DebtorDebt;
using AmaCore;
using Analysis.Dialogs;
using App.Core2;
using App.Data4;
using App.Exposure;
using App.Messages;
using App.Permissions;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataAccess2;
using DataSync;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using PersonalPropertyReports;
using OBVEVO.Domain.ControlPerson;
using OBVEVO.Domain.CreditorMeetings.Document;
using OBVEVO.Domain.Declension;
using Slepov.Russian.Morpher;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Web.Script.Serialization;
using System.Windows.Forms;

namespace Reports
{
    [ComVisible(true)]
    public class DocumentRowFiller
    {
        /// <summary>
        /// Index into Grid.DataRows of the row being edited. GetKind, GetCode, SetCellValue,
        /// GetCellValue, GetCellTypeId and the final refocus in ApplyValue and ApplyResult all read
        /// the grid through it, so it must stay a valid index while this object handles a result.
        /// </summary>
        protected int RowIndex;
        protected string Caption;
        protected Xceed.Grid.GridControl Grid;
        protected ReportBase Report;
        protected Guid OwnerId;
        protected Guid ManagerId;
        protected Guid ProcedureId;
        protected Guid PersonId;
        /// <summary>
        /// Separator used to split field codes. In these codes the first segment is compared
        /// against a key or prefix, and FillRows tests the last segment for a numeric index.
        /// </summary>
        protected char[] DotSeparator;
        /// <summary>
        /// State shared with the dialogs this class creates. Fields.Flags is the table of field
        /// rows that the Fill* methods scan. Each Fill* method also replaces one of the selection
        /// lists here (SelectedItems, PrintMembers, PendingItems, SelectedIds, ExcludedIds and
        /// others) with the latest chosen items.
        /// </summary>
        private SelectionState selectionState;
        protected log4net.ILog Log;
        /// <summary>
        /// When true, ReportInvalidInput and HandleError only write to the log and show no message
        /// box. The constructor also passes it on to whichever dialog it creates.
        /// </summary>
        public bool SuppressMessages;
        /// <summary>
        /// Assigned once in the constructor to exactly one of the three editor windows. Its closing
        /// handler is already attached by the time GetDialog hands it out.
        /// </summary>
        private Form dialog;

        /// <summary>
        /// Returns the editor picked by the constructor. The caller is expected to show it; the
        /// result is applied from the attached close or finish handler, not from here.
        /// </summary>
        public Form GetDialog() { return dialog; }

        /// <summary>
        /// Kind of the edited row, upper-cased so the comparisons against StringTable kind values
        /// do not depend on case.
        /// </summary>
        private string GetKind() { return Conversions.ToString(this.Grid.DataRows[this.RowIndex].Cells[StringTable.ColumnKind()].Value).ToUpper(); }

        /// <summary>
        /// Code of the edited row, upper-cased. The constructor splits it on dots to test its first
        /// segment. ApplyValue lower-cases it again to compare with the report-date code.
        /// </summary>
        private string GetCode() { return Conversions.ToString(this.Grid.DataRows[this.RowIndex].Cells[StringTable.ColumnCode()].Value).ToUpper(); }

        /// <summary>
        /// Picks the editor from the row's kind and code. An external kind uses ValueForm only for
        /// the external text and note codes. A list kind whose first code segment is the entry or
        /// outcome prefix does not use ValueForm, and every other kind does. For example, a list
        /// row coded with the outcome prefix plus ".X" goes past ValueForm; it is not external, so
        /// it falls through to SelectionDialog.
        /// </summary>
        public DocumentRowFiller(SelectionState selectionState, ReportBase report, Guid ownerId, Guid managerId, Guid procedureId, Guid personId, int rowIndex, string caption, Xceed.Grid.GridControl grid, bool suppressMessages = false)
        {
            // DotSeparator must be set before the kind/code test below, because that test splits
            // the code with it.
            this.DotSeparator = new char[] { '.' };
            this.Log = log4net.LogManager.GetLogger(typeof(DocumentRowFiller));

            this.OwnerId = ownerId;
            this.ManagerId = managerId;
            this.ProcedureId = procedureId;
            this.PersonId = personId;
            this.selectionState = selectionState;
            this.Report = report;
            this.SuppressMessages = suppressMessages;

            // Grid and RowIndex must be assigned before GetKind and GetCode run on the next lines,
            // since both read the grid cell through them.
            this.RowIndex = rowIndex;
            this.Caption = caption;
            this.Grid = grid;

            string text = this.GetKind();
            string text2 = this.GetCode();
            bool useValueForm;
            // The compare method is called with case sensitivity on. Both sides are matched only
            // because GetKind and GetCode have already upper-cased the row values.
            if (Operators.CompareString(text, StringTable.KindExternal(), false) == 0)
            {
                useValueForm = Operators.CompareString(text2, StringTable.CodeExternalText(), false) == 0 || Operators.CompareString(text2, StringTable.CodeExternalNote(), false) == 0;
            }
            else
            {
                useValueForm = true;
                // Only the first dot segment of the code is compared. So any code starting with
                // the entry or outcome prefix, whatever follows the first dot, is routed to a
                // selection editor rather than a ValueForm.
                if (Operators.CompareString(text, StringTable.KindList(), false) == 0 && (Operators.CompareString(text2.Split(this.DotSeparator)[0], StringTable.PrefixEntry(), false) == 0 || Operators.CompareString(text2.Split(this.DotSeparator)[0], StringTable.PrefixOutcome(), false) == 0))
                {
                    useValueForm = false;
                }
            }

            if (useValueForm)
            {
                // The ValueForm gets the same context and the same row as this filler. Its closing
                // is handled by OnValueFormClosed, which applies whatever text it holds.
                this.dialog = new ValueForm(selectionState, report, ownerId, managerId, procedureId, personId, rowIndex, caption, grid)
                {
                    SuppressMessages = suppressMessages
                };
                this.dialog.FormClosed += new FormClosedEventHandler(this.OnValueFormClosed);
                // Returning here keeps the provider and selection-dialog setup below from
                // replacing the dialog that was just created.
                return;
            }

            // An external kind whose code was not the text or note code reaches this point. It
            // uses a provider window only when ProviderHost reports that code as supported; an
            // unsupported external code falls through to SelectionDialog.
            if (Operators.CompareString(text, StringTable.KindExternal(), false) == 0 && ProviderHost.IsSupported(text2))
            {
                // The provider is opened with the report's template id and the owner, manager,
                // procedure and person ids. Its window becomes the dialog the caller shows.
                ProviderHost host = ProviderHost.Open(text2, this.Report.TemplateId, this.OwnerId, this.ManagerId, this.ProcedureId, this.PersonId, suppressMessages);
                this.dialog = host.Window;
                // The Finished event's args are passed on as FormClosedEventArgs, so
                // OnProviderFinished can share the close-handler signature used by the other
                // editors.
                host.Finished += new ProviderHost.FinishedHandler((ProviderHost sender, EventArgs e) => this.OnProviderFinished(sender, (FormClosedEventArgs)e));
                return;
            }

            // Fallback editor for list rows and unsupported external codes. Its pendingAction
            // later serves as the ApplyResult key.
            this.dialog = new SelectionDialog(selectionState, report, ownerId, managerId, procedureId, personId, rowIndex, caption, grid)
            {
                suppressMessages = suppressMessages
            };
            this.dialog.FormClosed += new FormClosedEventHandler(this.OnSelectionDialogClosed);
        }

        /// <summary>
        /// Runs however the form was closed. Nothing is applied when EnteredText is null or empty.
        /// Otherwise ResultValue supplies the edit kind that ApplyValue switches on.
        /// </summary>
        private void OnValueFormClosed(object sender, FormClosedEventArgs e)
        {
            ValueForm form = (ValueForm)sender;
            // Because of this guard, an empty entry cannot reach ApplyValue through this handler.
            // The blank-date branch in ApplyValue only matters for callers that pass blank text
            // some other way.
            if (!string.IsNullOrEmpty(form.EnteredText))
            {
                this.ApplyValue(form.ResultValue, form.EnteredText);
            }
        }

        /// <summary>
        /// Applies the selection only when the dialog ended with OK and at least one row is
        /// selected. GetSelectedItem gives the single value and GetSelectedItems gives the full
        /// collection used for the count-based choices.
        /// </summary>
        private void OnSelectionDialogClosed(object sender, FormClosedEventArgs e)
        {
            SelectionDialog selection = (SelectionDialog)sender;
            if (selection.DialogResult == System.Windows.Forms.DialogResult.OK && selection.SelectedRows.Count > 0)
            {
                this.ApplyResult(selection.pendingAction, RuntimeHelpers.GetObjectValue(selection.GetSelectedItem()), selection.GetSelectedItems());
            }
        }

        /// <summary>
        /// Only an OK result applies anything. Fetch fills the selected value and member collection
        /// by reference, and GetProviderKey supplies the routing key for ApplyResult.
        /// </summary>
        private void OnProviderFinished(object sender, FormClosedEventArgs e)
        {
            ProviderHost host = (ProviderHost)sender;
            if (host.Window.DialogResult == System.Windows.Forms.DialogResult.OK)
            {
                object obj = null;
                ICollection members = null;
                host.Fetch(ref obj, ref members);
                this.ApplyResult(host.GetProviderKey(), RuntimeHelpers.GetObjectValue(obj), members);
            }
        }

        /// <summary>
        /// Routes a typed value by edit kind: text is stored as is, while dates, integers and
        /// amounts are checked first. A kind that matches none of the four branches changes
        /// nothing. Any exception is logged and shown through HandleError, and the grid's current
        /// row is then set back to the edited row in every case.
        /// </summary>
        private void ApplyValue(string kind, string value)
        {
            try
            {
                string text = kind;
                if (Operators.CompareString(text, StringTable.EditText(), false) == 0)
                {
                    this.SetCellValue(value);
                }
                else if (Operators.CompareString(text, StringTable.EditDate(), false) == 0)
                {
                    // Three date inputs are accepted: blank, text equal to the base date in long
                    // format, or a valid short date. For example, "  " trims to empty and stores
                    // the base date in long form. A valid short date is converted and stored in
                    // long form. Any other text leaves the cell unchanged and shows no warning.
                    if (Operators.CompareString(value.Trim(), string.Empty, false) == 0 || Operators.CompareString(value.Trim(), CommonHelpers.FormatDate(CommonHelpers.BaseDate(), CommonHelpers.DateMode.Long), false) == 0 || CommonHelpers.IsValidDate(value.Trim(), CommonHelpers.DateMode.Short))
                    {
                        if (Operators.CompareString(value.Trim(), string.Empty, false) != 0)
                        {
                            this.SetCellValue(CommonHelpers.FormatDate(Conversions.ToDate(value.Trim()), CommonHelpers.DateMode.Long));
                        }
                        else
                        {
                            this.SetCellValue(CommonHelpers.FormatDate(CommonHelpers.BaseDate(), CommonHelpers.DateMode.Long));
                        }
                        // Only the row whose lower-cased code equals the report-date code rebuilds
                        // dependent reports. FillDateReports reads the date back from the cell, so
                        // SetCellValue must run first.
                        if (Operators.CompareString(this.GetCode().ToLower(), StringTable.CodeReportDate(), false) == 0)
                        {
                            InternalDataSet.FlagTable flags = this.selectionState.Fields.Flags;
                            this.FillDateReports(ref flags);
                        }
                    }
                }
                else if (Operators.CompareString(text, StringTable.EditInteger(), false) == 0)
                {
                    // The trimmed text is stored only if it parses as an integer. Otherwise the
                    // user gets the invalid-integer warning and the cell keeps its old value.
                    if (CommonHelpers.IsInteger(value.Trim()))
                    {
                        this.SetCellValue(value.Trim());
                        object typeValue = this.GetCellTypeId();
                        // A null type-id cell is mapped to Guid.Empty before the comparison, so
                        // the unboxing cast never runs on null.
                        Guid typeId = typeValue == null ? Guid.Empty : (Guid)typeValue;
                        // The benefit result is refreshed only when the row's type id equals the
                        // Guid that CommonHelpers.GuidFromLong builds from 224.
                        if (typeId == CommonHelpers.GuidFromLong(224L))
                        {
                            this.RecalculateBenefit();
                        }
                    }
                    else
                    {
                        this.ReportInvalidInput(StringTable.MessageInvalidInteger());
                    }
                }
                else if (Operators.CompareString(text, StringTable.EditAmount(), false) == 0)
                {
                    // Amounts are checked with ConversionHelper.IsCurrency and stored trimmed. Two
                    // type-id tests follow, each able to trigger its own recalculation.
                    if (ConversionHelper.IsCurrency(value.Trim()))
                    {
                        this.SetCellValue(value.Trim());
                        object typeValue = this.GetCellTypeId();
                        Guid typeId = typeValue == null ? Guid.Empty : (Guid)typeValue;
                        // Type ids built from 223 or 225 trigger the procedure-level benefit
                        // recalculation, which rewrites the benefit result field.
                        if (typeId == CommonHelpers.GuidFromLong(223L) || typeId == CommonHelpers.GuidFromLong(225L))
                        {
                            this.RecalculateProcedureBenefit();
                        }
                        // The type id is read again after the first recalculation before the 224
                        // test. With the Guids built from 223, 224 and 225 distinct, at most one
                        // of the two recalculations runs for a given row.
                        typeValue = this.GetCellTypeId();
                        typeId = typeValue == null ? Guid.Empty : (Guid)typeValue;
                        if (typeId == CommonHelpers.GuidFromLong(224L))
                        {
                            this.RecalculateBenefit();
                        }
                    }
                    else
                    {
                        this.ReportInvalidInput(StringTable.MessageInvalidAmount());
                    }
                }
            }
            catch (Exception ex)
            {
                // SetProjectError and ClearProjectError keep the Visual Basic runtime error state
                // in step around the handler, which logs and, unless suppressed, shows the
                // exception.
                ProjectData.SetProjectError(ex);
                this.HandleError(ex);
                ProjectData.ClearProjectError();
            }
            // Puts the grid's focus back on the edited row after the value and any recalculation
            // have been written, including after an error.
            this.Grid.CurrentRow = this.Grid.DataRows[this.RowIndex];
        }

        /// <summary>
        /// Public entry point for a selection result, also called by the two selection close
        /// handlers. key chooses the Fill* method, value is the single selected item and items is
        /// the full selection. Exceptions inside are handled by HandleError. An unknown key writes
        /// nothing, but the row is still refocused at the end.
        /// </summary>
        public void ApplyResult(string key, object value, ICollection items)
        {
            try
            {
                // Nothing is applied when there is neither a usable value nor any items. A value
                // counts as missing when it is null or an empty Guid. Example: value Guid.Empty
                // with two items still proceeds; value null with items null or empty returns at
                // once.
                bool noValue;
                if (value != null)
                {
                    noValue = value is Guid && (Guid)value == Guid.Empty;
                }
                else
                {
                    noValue = true;
                }
                bool noItems = items == null || items.Count == 0;
                if (noValue && noItems)
                {
                    // This return leaves the method before the refocus after the try block, so the
                    // grid's current row is not reset in that case.
                    return;
                }
                string text = key;
                // The flags table is read once here and passed by reference to the Fill* methods
                // that scan its rows.
                InternalDataSet.FlagTable flags = this.selectionState.Fields.Flags;
                // Eight person- and debt-related keys share FillRows. The key is passed along
                // because FillRows compares it with the first segment of each field code.
                if (Operators.CompareString(text, StringTable.KeyContact(), false) == 0 || Operators.CompareString(text, StringTable.KeyCreditor(), false) == 0 || Operators.CompareString(text, StringTable.KeyCreditorGroup(), false) == 0 || Operators.CompareString(text, StringTable.KeyRepresentative(), false) == 0 || Operators.CompareString(text, StringTable.KeyDebt(), false) == 0 || Operators.CompareString(text, StringTable.KeyMember(), false) == 0 || Operators.CompareString(text, StringTable.KeyMemberAlt(), false) == 0 || Operators.CompareString(text, StringTable.KeyParticipant(), false) == 0)
                {
                    this.FillRows(RuntimeHelpers.GetObjectValue(value), items, ref flags, this.RowIndex, key);
                }
                else if (Operators.CompareString(text, StringTable.KeyEntry(), false) == 0)
                {
                    // The entry key fills fields from an account entry loaded by the selected
                    // value; items are not used.
                    this.FillEntryRows(RuntimeHelpers.GetObjectValue(value));
                }
                else if (Operators.CompareString(text, StringTable.KeyRecord(), false) == 0)
                {
                    this.FillRecordRows(RuntimeHelpers.GetObjectValue(value), items, ref flags, this.RowIndex, key);
                }
                else if (Operators.CompareString(text, StringTable.KeyBalance(), false) == 0)
                {
                    this.FillBalanceRows(RuntimeHelpers.GetObjectValue(value), items, ref flags, this.RowIndex, key);
                }
                else if (Operators.CompareString(text, StringTable.KeyEntryCells(), false) == 0)
                {
                    // The entry-cells key writes straight into grid cells rather than the flags
                    // table.
                    this.FillEntryCells(RuntimeHelpers.GetObjectValue(value));
                }
                else if (Operators.CompareString(text, StringTable.KeyMeetingCreditor(), false) == 0)
                {
                    this.FillMeetingCreditor(RuntimeHelpers.GetObjectValue(value), items, ref flags, this.RowIndex, key);
                }
                else if (Operators.CompareString(text, StringTable.KeyBulletin(), false) == 0)
                {
                    this.FillBulletinRows(RuntimeHelpers.GetObjectValue(value), items, ref flags, this.RowIndex, key);
                }
                else if (Operators.CompareString(text, StringTable.KeyPair(), false) == 0)
                {
                    this.FillPairRows(RuntimeHelpers.GetObjectValue(value), items, ref flags, this.RowIndex, key);
                }
                else if (Operators.CompareString(text, StringTable.KeyOutcome(), false) == 0)
                {
                    // The outcome key writes the value into the outcome list rows of the grid and
                    // recalculates the procedure benefit.
                    this.SetOutcome(RuntimeHelpers.GetObjectValue(value));
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                this.HandleError(ex);
                ProjectData.ClearProjectError();
            }
            this.Grid.CurrentRow = this.Grid.DataRows[this.RowIndex];
        }

        /// <summary>
        /// Reports true when the report's template id, converted to a long, is one of a fixed set
        /// of values or lies in the inclusive range 10582 to 10588. FillRows uses it to decide
        /// whether to load a debtor record for the selected value and whether to drop the numeric
        /// suffix from the field tokens.
        /// </summary>
        protected bool IsSpecialCase()
        {
            long num = CommonHelpers.GuidToLong(this.Report.TemplateId);
            bool result;
            if (num == 10159L || num == 10161L || num == 10209L || num == 10318L || num == 10413L || num == 10415L || num == 10434L || num == 10445L || (num >= 10582L && num <= 10588L) || num == 10635L || num == 10636L || num == 10644L)
            {
                result = true;
            }
            else
            {
                result = false;
            }
            return result;
        }

        /// <summary>
        /// Fills every flag row tied to the selected person, creditor, debt or member. It derives a
        /// suffix from the last segment of the edited row's code, then tests each flag row's
        /// lower-cased code against an ordered chain of token-plus-suffix checks. Only the first
        /// branch that matches writes the row. After the loop it records the selection in
        /// selectionState, choosing the list by key.
        /// </summary>
        private void FillRows(object value, ICollection items, ref InternalDataSet.FlagTable table, int rowIndex, string key)
        {
            string[] array = Conversions.ToString(this.Grid.DataRows[rowIndex].Cells[StringTable.ColumnCode()].Value).Split(this.DotSeparator);
            DebtorsDataSet.DebtorsRow debt = null;
            // Split always returns at least one element, so the last-segment index is valid even
            // for a code with no dots.
            string text = array[checked(array.Length - 1)];
            int num;
            // A numeric last segment means the edited row belongs to a numbered set. Outside the
            // special templates the suffix becomes SuffixMarker plus the number, so a code ending
            // in ".2" only fills rows whose tokens carry that suffix and number. Special templates
            // use a blank suffix and load the debtor record instead.
            if (int.TryParse(text, out num))
            {
                if (this.IsSpecialCase())
                {
                    text = StringTable.TextBlank();
                    // The debtor is fetched by the selected value (null becomes Guid.Empty). Only
                    // the first returned row is kept, and debt stays null when nothing is found.
                    // The debt-field branches below check for null and write nothing in that case.
                    DebtorsDataSet debts = OrderDataAccess.FetchByIdInTransaction(value == null ? Guid.Empty : (Guid)value, null);
                    if (debts.Debtors.Count > 0)
                    {
                        debt = debts.Debtors[0];
                    }
                }
                else
                {
                    text = StringTable.SuffixMarker() + num.ToString();
                }
            }
            else
            {
                // A non-numeric last segment always gives a blank suffix, so the tokens are
                // matched without any index. The special templates still load the debtor.
                text = StringTable.TextBlank();
                if (this.IsSpecialCase())
                {
                    DebtorsDataSet debts = OrderDataAccess.FetchByIdInTransaction(value == null ? Guid.Empty : (Guid)value, null);
                    if (debts.Debtors.Count > 0)
                    {
                        debt = debts.Debtors[0];
                    }
                }
            }
            // The branches are tried in order, and only the first one that matches a row writes to
            // it. For example, a row whose code contains both the dative-name token and the
            // full-name token is filled as a dative name. Reordering the branches changes which
            // value such rows get.
            foreach (DataRow dataRow in table.Rows)
            {
                string text2 = this.GetRowCode(dataRow);
                // The dative-name branch: with several items the row shows the multiple marker.
                // With exactly one item the contact is loaded; a Person2 group member gets the
                // name in the dative case, and anyone else gets the genitive prefix followed by
                // the genitive name. With no items the row is left untouched.
                if (Operators.CompareString(text2.Split(this.DotSeparator)[0], key, false) == 0 && text2.IndexOf(StringTable.TokenNameDative() + text) > -1)
                {
                    if (items.Count > 1)
                    {
                        this.MarkMultiple(dataRow);
                    }
                    else if (items.Count == 1)
                    {
                        BankContactCollection.ContactRow contact = (BankContactCollection.ContactRow)AddressRepository.LoadByKey(value == null ? Guid.Empty : (Guid)value, null, null).Contacts.Rows[0];
                        if (contact.GroupId == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2))
                        {
                            this.SetRowValue(dataRow, TextUtils.DeclinePhrase(contact.FullName, Padezh.Dative));
                        }
                        else
                        {
                            this.SetRowValue(dataRow, StringTable.TextGenitivePrefix() + TextUtils.DeclinePhrase(contact.FullName, Padezh.Genitive));
                        }
                    }
                }
                else if (Operators.CompareString(text2.Split(this.DotSeparator)[0], key, false) == 0 && text2.IndexOf(StringTable.TokenNameGenitive() + text) > -1)
                {
                    this.SetRowValue(dataRow, TextUtils.DeclinePhrase(((BankContactCollection.ContactRow)AddressRepository.LoadByKey(value == null ? Guid.Empty : (Guid)value, null, null).Contacts.Rows[0]).FullName, Padezh.Genitive));
                }
                else if (Operators.CompareString(text2.Split(this.DotSeparator)[0], StringTable.KeyCreditor(), false) == 0 && text2.IndexOf(StringTable.TokenName() + text) > -1)
                {
                    if (items.Count > 1)
                    {
                        this.MarkMultiple(dataRow);
                    }
                    else
                    {
                        this.SetRowValue(dataRow, ((BankContactCollection.ContactRow)AddressRepository.LoadByKey(value == null ? Guid.Empty : (Guid)value, null, null).Contacts.Rows[0]).FullName);
                    }
                }
                else if ((Operators.CompareString(text2.Split(this.DotSeparator)[0], key, false) == 0 && text2.IndexOf(StringTable.TokenFullName() + text) > -1) || (Operators.CompareString(text2.Split(this.DotSeparator)[0], StringTable.KeyCreditor(), false) == 0 && Operators.CompareString(key, StringTable.KeyMember(), false) == 0 && text2.IndexOf(StringTable.TokenFullName() + text) > -1) || (Operators.CompareString(text2.Split(this.DotSeparator)[0], StringTable.KeyCreditor(), false) == 0 && Operators.CompareString(key, StringTable.KeyMemberAlt(), false) == 0 && text2.IndexOf(StringTable.TokenFullName() + text) > -1))
                {
                    if (items.Count > 1)
                    {
                        // With several items most keys show the multiple marker. The contact key
                        // instead shows the display address of the single value, and the
                        // participant key leaves the row unchanged.
                        if (Operators.CompareString(key, StringTable.KeyCreditor(), false) == 0 || Operators.CompareString(key, StringTable.KeyCreditorGroup(), false) == 0 || Operators.CompareString(key, StringTable.KeyRepresentative(), false) == 0 || Operators.CompareString(key, StringTable.KeyDebt(), false) == 0 || Operators.CompareString(key, StringTable.KeyMember(), false) == 0 || Operators.CompareString(key, StringTable.KeyMemberAlt(), false) == 0)
                        {
                            this.MarkMultiple(dataRow);
                        }
                        else if (Operators.CompareString(key, StringTable.KeyContact(), false) == 0)
                        {
                            this.SetRowValue(dataRow, AddressRepository.GetDisplayAddress(value == null ? Guid.Empty : (Guid)value, true, true));
                        }
                    }
                    else if (items.Count == 1)
                    {
                        try
                        {
                            // For member keys the first item of the collection is a
                            // PrintMemberInfo, and its FullName is used directly without a lookup.
                            if (Operators.CompareString(key, StringTable.KeyMember(), false) == 0 || Operators.CompareString(key, StringTable.KeyMemberAlt(), false) == 0)
                            {
                                PrintMemberInfo printMemberInfo = (PrintMemberInfo)Enumerable.Cast<object>((IEnumerable)items).ElementAtOrDefault(0);
                                this.SetRowValue(dataRow, printMemberInfo.FullName);
                            }
                            else
                            {
                                // Other keys look up liability records by value first. The first
                                // record's Name is used, or the not-specified marker if the name
                                // is null. With no records the debt key falls back to the debt
                                // code, and any other key to the contact's display address.
                                LiabilitySet liabilities = RecordService2.LoadRecords(value == null ? Guid.Empty : (Guid)value);
                                if (liabilities.Liabilities.Count > 0)
                                {
                                    LiabilitySet.LiabilityRow liability = liabilities.Liabilities[0];
                                    if (liability != null && !liability.IsNameNull())
                                    {
                                        this.SetRowValue(dataRow, liability.Name);
                                    }
                                    else
                                    {
                                        this.MarkNotSpecified(dataRow);
                                    }
                                }
                                else if (Operators.CompareString(key, StringTable.KeyDebt(), false) == 0)
                                {
                                    if (debt != null)
                                    {
                                        string text3 = debt.Code;
                                        // The debt code is analysed with Склонятель. If the result
                                        // reports ЯвляетсяФИО, TitleDeclensionFormatter declines
                                        // it, with hasGender set when РодЧисло is non-zero;
                                        // otherwise the phrase declension is used. Interaction.IIf
                                        // evaluates both declensions before choosing one.
                                        IСклоняемое declinable = new Склонятель().Проанализировать(text3, new Признак[0]);
                                        bool isFullName = false;
                                        bool hasGender = false;
                                        if (declinable != null)
                                        {
                                            isFullName = declinable.ЯвляетсяФИО;
                                            hasGender = (int)declinable.РодЧисло != 0;
                                        }
                                        // The case tokens are checked in the order ablative,
                                        // genitive, dative, accusative, and the first one found
                                        // wins. A row carrying none of them gets the undeclined
                                        // code.
                                        if (text2.IndexOf(StringTable.TokenAblative() + text) > -1)
                                        {
                                            this.SetRowValue(dataRow, Conversions.ToString(Interaction.IIf(isFullName, TitleDeclensionFormatter.Decline(text3, Padezh.Ablative, hasGender), TextUtils.DeclinePhrase(text3, Padezh.Ablative))));
                                        }
                                        else if (text2.IndexOf(StringTable.TokenGenitive() + text) > -1)
                                        {
                                            this.SetRowValue(dataRow, Conversions.ToString(Interaction.IIf(isFullName, TitleDeclensionFormatter.Decline(text3, Padezh.Genitive, hasGender), TextUtils.DeclinePhrase(text3, Padezh.Genitive))));
                                        }
                                        else if (text2.IndexOf(StringTable.TokenDative() + text) > -1)
                                        {
                                            this.SetRowValue(dataRow, Conversions.ToString(Interaction.IIf(isFullName, TitleDeclensionFormatter.Decline(text3, Padezh.Dative, hasGender), TextUtils.DeclinePhrase(text3, Padezh.Dative))));
                                        }
                                        else if (text2.IndexOf(StringTable.TokenAccusative() + text) > -1)
                                        {
                                            this.SetRowValue(dataRow, Conversions.ToString(Interaction.IIf(isFullName, TitleDeclensionFormatter.Decline(text3, Padezh.Accusative, hasGender), TextUtils.DeclinePhrase(text3, Padezh.Accusative))));
                                        }
                                        else
                                        {
                                            this.SetRowValue(dataRow, text3);
                                        }
                                    }
                                }
                                else
                                {
                                    this.SetRowValue(dataRow, AddressRepository.GetDisplayAddress(value == null ? Guid.Empty : (Guid)value, true, true));
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            ProjectData.SetProjectError(ex);
                            this.HandleError(ex);
                            ProjectData.ClearProjectError();
                            // An error while filling a full-name row ends FillRows completely. Any
                            // remaining rows stay unfilled, and the selectionState updates after
                            // the loop are skipped.
                            return;
                        }
                    }
                }
                else if (Operators.CompareString(text2.Split(this.DotSeparator)[0], StringTable.KeyDebt(), false) == 0 && text2.IndexOf(StringTable.LocalText702() + text) > -1)
                {
                    if (debt != null && !debt.IsNotesNull())
                    {
                        this.SetRowValue(dataRow, debt.Notes);
                    }
                }
                else if (Operators.CompareString(text2.Split(this.DotSeparator)[0], StringTable.KeyDebt(), false) == 0 && text2.IndexOf(StringTable.LocalText703() + text) > -1)
                {
                    if (debt != null && !debt.IsAddressNull())
                    {
                        this.SetRowValue(dataRow, debt.Address);
                    }
                }
                else if (Operators.CompareString(text2.Split(this.DotSeparator)[0], StringTable.KeyDebt(), false) == 0 && text2.IndexOf(StringTable.TokenBalance() + text) > -1)
                {
                    if (debt != null && !debt.IsBalanceNull())
                    {
                        this.SetRowValue(dataRow, debt.Balance);
                        if (text2.IndexOf(StringTable.TokenNetBalance() + text) > -1)
                        {
                            double num3 = debt.Balance;
                            if (debt != null && !debt.IsInterestNull())
                            {
                                num3 -= debt.Interest;
                            }
                            if (debt != null && !debt.IsCeilingNull())
                            {
                                num3 -= debt.Ceiling;
                            }
                            if (debt != null && !debt.IsLimitNull())
                            {
                                num3 -= debt.Limit;
                            }
                            this.SetRowValue(dataRow, num3);
                        }
                    }
                }
                else if (Operators.CompareString(text2.Split(this.DotSeparator)[0], StringTable.KeyDebt(), false) == 0 && text2.IndexOf(StringTable.TokenPhone() + text) > -1)
                {
                    if (debt != null && !debt.IsPhoneNull())
                    {
                        this.SetRowValue(dataRow, debt.Phone);
                        if (text2.IndexOf(StringTable.TokenPhoneGenitive() + text) > -1)
                        {
                            this.SetRowValue(dataRow, TextUtils.DeclinePhrase(debt.Phone, Padezh.Genitive));
                        }
                        else if (text2.IndexOf(StringTable.TokenPhoneDative() + text) > -1)
                        {
                            this.SetRowValue(dataRow, TextUtils.DeclinePhrase(debt.Phone, Padezh.Dative));
                        }
                        else if (text2.IndexOf(StringTable.TokenPhoneAblative() + text) > -1)
                        {
                            this.SetRowValue(dataRow, TextUtils.DeclinePhrase(debt.Phone, Padezh.Ablative));
                        }
                    }
                }
                else if (Operators.CompareString(text2.Split(this.DotSeparator)[0], StringTable.KeyDebt(), false) == 0 && text2.IndexOf(StringTable.TokenEmail() + text) > -1)
                {
                    if (debt != null && !debt.IsEmailNull())
                    {
                        this.SetRowValue(dataRow, debt.Email);
                    }
                }
                else if (Operators.CompareString(text2.Split(this.DotSeparator)[0], StringTable.KeyDebt(), false) == 0 && text2.IndexOf(StringTable.TokenDeadline() + text) > -1)
                {
                    // The deadline is formatted with ToShortDateString, so it follows the current
                    // culture's short date pattern, followed by the date suffix text.
                    if (debt != null && !debt.IsDeadlineNull())
                    {
                        this.SetRowValue(dataRow, debt.Deadline.ToShortDateString() + StringTable.TextDateSuffix());
                    }
                }
                else if (Operators.CompareString(text2.Split(this.DotSeparator)[0], StringTable.KeyDebt(), false) == 0 && text2.IndexOf(StringTable.TokenClaimDate() + text) > -1)
                {
                    // The debtor's Region column holds JSON, which JavaScriptSerializer reads into
                    // DebtPretenzionInfoData. The row is written only when SendDate is not empty.
                    if (debt != null && !debt.IsRegionNull())
                    {
                        DebtPretenzionInfoData claim = new JavaScriptSerializer().Deserialize<DebtPretenzionInfoData>(debt.Region);
                        if (!claim.SendDate.Equals(string.Empty))
                        {
                            this.SetRowValue(dataRow, claim.SendDate + StringTable.TextDateSuffix());
                        }
                    }
                }
                else if (Operators.CompareString(text2.Split(this.DotSeparator)[0], StringTable.KeyDebt(), false) == 0 && text2.IndexOf(StringTable.TokenDocumentNumber() + text) > -1)
                {
                    // The Currency column holds JSON for the executive documents. The number is
                    // built from the series and then the separator plus the number. Example:
                    // series "AB", number "12" gives "AB", separator, "12". An empty series leaves
                    // the text starting with the separator.
                    if (debt != null && !debt.IsCurrencyNull())
                    {
                        string text5 = string.Empty;
                        DebtExecutiveDocumentsData documents = new JavaScriptSerializer().Deserialize<DebtExecutiveDocumentsData>(debt.Currency);
                        if (!documents.DocSeries.Equals(string.Empty))
                        {
                            text5 += documents.DocSeries;
                        }
                        if (!documents.DocNumber.Equals(string.Empty))
                        {
                            text5 = text5 + StringTable.TextSeparator() + documents.DocNumber;
                        }
                        this.SetRowValue(dataRow, text5);
                    }
                }
                else if (text2.IndexOf(StringTable.TokenDocumentDate() + text) > -1)
                {
                    if (debt != null && !debt.IsCurrencyNull())
                    {
                        DebtExecutiveDocumentsData documents2 = new JavaScriptSerializer().Deserialize<DebtExecutiveDocumentsData>(debt.Currency);
                        if (!documents2.DocDate.Equals(string.Empty))
                        {
                            this.SetRowValue(dataRow, documents2.DocDate + StringTable.TextDateSuffix());
                        }
                    }
                }
                else if (Operators.CompareString(text2.Split(this.DotSeparator)[0], StringTable.KeyDebt(), false) == 0 && text2.IndexOf(StringTable.TokenCaseNumber() + text) > -1)
                {
                    // The court case-number token is checked inside the case-number branch. If it
                    // is present, the number comes from the Country JSON (court data); otherwise
                    // it comes from the Tag JSON (bankruptcy data).
                    if (text2.IndexOf(StringTable.TokenCourtCaseNumber() + text) > -1)
                    {
                        if (debt != null && !debt.IsCountryNull())
                        {
                            DebtCourtData court = new JavaScriptSerializer().Deserialize<DebtCourtData>(debt.Country);
                            if (!court.CaseNumber.Equals(string.Empty))
                            {
                                this.SetRowValue(dataRow, court.CaseNumber);
                            }
                        }
                    }
                    else if (debt != null && !debt.IsTagNull())
                    {
                        DebitorBankruptcyData bankruptcy = new JavaScriptSerializer().Deserialize<DebitorBankruptcyData>(debt.Tag);
                        if (!bankruptcy.CaseNumber.Equals(string.Empty))
                        {
                            this.SetRowValue(dataRow, bankruptcy.CaseNumber);
                        }
                    }
                }
                else if (Operators.CompareString(text2.Split(this.DotSeparator)[0], StringTable.KeyDebt(), false) == 0 && text2.IndexOf(StringTable.TokenCourt() + text) > -1)
                {
                    if (debt != null && !debt.IsCountryNull())
                    {
                        DebtCourtData court2 = new JavaScriptSerializer().Deserialize<DebtCourtData>(debt.Country);
                        if (!court2.CourtTitle.Equals(string.Empty))
                        {
                            // The court title is written raw into column 5 first. If an ablative
                            // or genitive court token is present, it is then overwritten with the
                            // declined form.
                            dataRow[5] = court2.CourtTitle;
                        }
                        if (text2.IndexOf(StringTable.TokenCourtAblative() + text) > -1)
                        {
                            if (!court2.CourtTitle.Equals(string.Empty))
                            {
                                this.SetRowValue(dataRow, TextUtils.DeclinePhrase(court2.CourtTitle, Padezh.Ablative));
                            }
                        }
                        else if (text2.IndexOf(StringTable.TokenCourtGenitive() + text) > -1 && !court2.CourtTitle.Equals(string.Empty))
                        {
                            this.SetRowValue(dataRow, TextUtils.DeclinePhrase(court2.CourtTitle, Padezh.Genitive));
                        }
                    }
                }
                else if (Operators.CompareString(text2.Split(this.DotSeparator)[0], StringTable.KeyDebt(), false) == 0 && text2.IndexOf(StringTable.TokenCourtSendDate() + text) > -1)
                {
                    if (debt != null && !debt.IsCountryNull())
                    {
                        DebtCourtData court3 = new JavaScriptSerializer().Deserialize<DebtCourtData>(debt.Country);
                        if (!court3.SendDate.Equals(string.Empty))
                        {
                            this.SetRowValue(dataRow, court3.SendDate + StringTable.TextDateSuffix());
                        }
                    }
                }
                else if (Operators.CompareString(text2.Split(this.DotSeparator)[0], StringTable.KeyDebt(), false) == 0 && text2.IndexOf(StringTable.TokenBailiff() + text) > -1)
                {
                    if (debt != null && !debt.IsCurrencyNull())
                    {
                        DebtExecutiveDocumentsData documents3 = new JavaScriptSerializer().Deserialize<DebtExecutiveDocumentsData>(debt.Currency);
                        if (!string.IsNullOrEmpty(documents3.NameOfTheBailiff))
                        {
                            this.SetRowValue(dataRow, documents3.NameOfTheBailiff);
                        }
                        // The bailiff case tokens are searched without the suffix. If both are
                        // present, the genitive form wins. The name is analysed with Склонятель
                        // only to get the gender flag passed to TitleDeclensionFormatter.
                        bool flag3 = text2.IndexOf(StringTable.TokenBailiffGenitive()) > -1;
                        bool flag4 = text2.IndexOf(StringTable.TokenBailiffDative()) > -1;
                        if (flag3 || flag4)
                        {
                            IСклоняемое declinable2 = new Склонятель().Проанализировать(documents3.NameOfTheBailiff, new Признак[0]);
                            bool hasGender2 = false;
                            if (declinable2 != null)
                            {
                                hasGender2 = (int)declinable2.РодЧисло != 0;
                            }
                            if (flag3)
                            {
                                if (!string.IsNullOrEmpty(documents3.NameOfTheBailiff))
                                {
                                    dataRow[5] = TitleDeclensionFormatter.Decline(documents3.NameOfTheBailiff, Padezh.Genitive, hasGender2);
                                }
                            }
                            else if (flag4 && !string.IsNullOrEmpty(documents3.NameOfTheBailiff))
                            {
                                dataRow[5] = TitleDeclensionFormatter.Decline(documents3.NameOfTheBailiff, Padezh.Dative, hasGender2);
                            }
                        }
                    }
                }
                else if (Operators.CompareString(text2.Split(this.DotSeparator)[0], StringTable.KeyDebt(), false) == 0 && text2.IndexOf(StringTable.TokenProceedingsNumber() + text) > -1)
                {
                    if (debt != null && !debt.IsCurrencyNull())
                    {
                        // The proceedings number and date come from the same Currency JSON, and
                        // each row is written only when its field is non-empty. The date also gets
                        // the date suffix.
                        string text10 = new JavaScriptSerializer().Deserialize<DebtExecutiveDocumentsData>(debt.Currency).NumberOfEnforcementProceedings;
                        if (!string.IsNullOrEmpty(text10))
                        {
                            this.SetRowValue(dataRow, text10);
                        }
                    }
                }
                else if (Operators.CompareString(text2.Split(this.DotSeparator)[0], StringTable.KeyDebt(), false) == 0 && text2.IndexOf(StringTable.TokenProceedingsDate() + text) > -1)
                {
                    if (debt != null && !debt.IsCurrencyNull())
                    {
                        string text11 = new JavaScriptSerializer().Deserialize<DebtExecutiveDocumentsData>(debt.Currency).DateOfInitiationOfEnforcementProceedings;
                        if (!string.IsNullOrEmpty(text11))
                        {
                            this.SetRowValue(dataRow, text11 + StringTable.TextDateSuffix());
                        }
                    }
                }
                else if (text2.IndexOf(StringTable.TokenContactCode()) >= 0)
                {
                    this.SetRowValue(dataRow, ((BankContactCollection.ContactRow)AddressRepository.LoadByKey(value == null ? Guid.Empty : (Guid)value, null, null).Contacts.Rows[0]).Code);
                }
                else if (text2.IndexOf(StringTable.TokenControlPersons()) >= 0)
                {
                    StringBuilder stringBuilder = new StringBuilder();
                    IList<OrderBook> list = new FamilyRepository(DbConnectionManager.Connection, this.OwnerId).GetLinkedMembers();
                    // The control book is the first linked member book with exactly one Ordinal
                    // entry whose member id equals the selected value. Unboxing value as Guid?
                    // lets a null value compare as null, which never matches.
                    OrderBook controlBook = Enumerable.FirstOrDefault<OrderBook>(list, (OrderBook x) => x.Ordinal.Count == 1 && x.Ordinal[0].Member.Id == (Guid?)value);
                    string text12 = AddressRepository.GetDisplayAddress(value == null ? Guid.Empty : (Guid)value, true, true);
                    string genitiveName = TextUtils.DeclinePhrase(text12, Padezh.Genitive);
                    string accusativeName = TextUtils.DeclinePhrase(text12, Padezh.Accusative);
                    string ablativeName = TextUtils.DeclinePhrase(text12, Padezh.Ablative);
                    BankContactCollection.ContactRow contact2 = AddressRepository.LoadByKey(value == null ? Guid.Empty : (Guid)value, null, null).Contacts[0];
                    string text13 = StringTable.TextDefaultCity();
                    if (!string.IsNullOrEmpty(contact2.City))
                    {
                        text13 = contact2.City;
                    }
                    // The attachment path and debtor field are looked up once and repeated in
                    // every item block below.
                    string text14 = ProcedureService.GetAttachmentPath(this.ManagerId, this.ProcedureId, this.PersonId, null);
                    string text15 = DebtorRepository.GetDebtorField(this.PersonId, null, null);
                    stringBuilder.AppendFormat(StringTable.XmlGenitiveStart() + genitiveName + StringTable.XmlGenitiveEnd(), new object[0]);
                    stringBuilder.AppendFormat(StringTable.XmlAccusativeStart() + accusativeName + StringTable.XmlAccusativeEnd(), new object[0]);
                    stringBuilder.AppendFormat(StringTable.XmlAblativeStart() + ablativeName + StringTable.XmlAblativeEnd(), new object[0]);
                    stringBuilder.AppendFormat(StringTable.XmlCityStart() + text13 + StringTable.XmlCityEnd(), new object[0]);
                    bool isIndividual = !contact2.IsOrganization;
                    stringBuilder.AppendFormat(StringTable.XmlIndividualStart() + isIndividual.ToString() + StringTable.XmlIndividualEnd(), new object[0]);
                    bool hadOthers = false;
                    bool firstOther = false;
                    bool noControl = controlBook == null;
                    stringBuilder.AppendFormat(StringTable.XmlNoControlStart() + noControl.ToString() + StringTable.XmlNoControlEnd(), new object[0]);
                    if (controlBook != null)
                    {
                        MeetingRecord record = controlBook.Ordinal[0];
                        stringBuilder.AppendFormat(StringTable.XmlControlTypeStart() + TextUtils.DeclinePhrase(record.Code, Padezh.Ablative) + StringTable.XmlControlTypeEnd(), new object[0]);
                        // The start date is always written. The end date stays blank unless
                        // ClosedAt has a value, and both get the year suffix.
                        string text16 = record.CreatedAt.ToShortDateString() + StringTable.TextYearSuffix();
                        stringBuilder.AppendFormat(StringTable.XmlStartDateStart() + text16 + StringTable.XmlStartDateEnd(), new object[0]);
                        string text17 = StringTable.TextBlank();
                        DateTime? closedAt = record.ClosedAt;
                        if (closedAt.HasValue)
                        {
                            text17 = record.ClosedAt.Value.ToShortDateString() + StringTable.TextYearSuffix();
                        }
                        stringBuilder.AppendFormat(StringTable.XmlEndDateStart() + text17 + StringTable.XmlEndDateEnd(), new object[0]);
                        List<ControlPersonChangeLogInfo> list2 = new ControlPersonRepository(DbConnectionManager.Connection, this.OwnerId).ParseChangeLog(record.Remarks);
                        string text18 = this.BuildChangeLogXml(list2);
                        stringBuilder.Append(text18);
                        // firstOther is true only for the first item whose BoxCount is not 1, and
                        // hadOthers stays true after that. Example: BoxCounts 1, 3, 2 give
                        // firstOther false, true, false.
                        foreach (Shipment item in controlBook.VoteIndices)
                        {
                            if (item.BoxCount == 1)
                            {
                                firstOther = false;
                            }
                            else if (item.BoxCount != 1 && hadOthers)
                            {
                                firstOther = false;
                            }
                            else if (item.BoxCount != 1 && !hadOthers)
                            {
                                firstOther = true;
                            }
                            if (item.BoxCount != 1)
                            {
                                hadOthers = true;
                            }
                            stringBuilder.AppendFormat(StringTable.XmlItemStart(), new object[0]);
                            stringBuilder.AppendFormat(StringTable.XmlCountStart() + item.BoxCount.ToString() + StringTable.XmlCountEnd(), new object[0]);
                            stringBuilder.AppendFormat(StringTable.XmlRankStart() + item.Rank.ToString() + StringTable.XmlRankEnd(), new object[0]);
                            stringBuilder.AppendFormat(StringTable.XmlFirstStart() + firstOther.ToString() + StringTable.XmlFirstEnd(), new object[0]);
                            stringBuilder.AppendFormat(StringTable.XmlNameStart() + text12 + StringTable.XmlNameEnd(), new object[0]);
                            stringBuilder.AppendFormat(StringTable.XmlAttachmentStart() + text14 + StringTable.XmlAttachmentEnd(), new object[0]);
                            stringBuilder.AppendFormat(StringTable.XmlDebtorStart() + text15 + StringTable.XmlDebtorEnd(), new object[0]);
                            stringBuilder.AppendFormat(StringTable.XmlGenitiveStart() + genitiveName + StringTable.XmlGenitiveEnd(), new object[0]);
                            stringBuilder.AppendFormat(StringTable.XmlAccusativeStart() + accusativeName + StringTable.XmlAccusativeEnd(), new object[0]);
                            stringBuilder.AppendFormat(StringTable.XmlAblativeStart() + ablativeName + StringTable.XmlAblativeEnd(), new object[0]);
                            stringBuilder.AppendFormat(StringTable.XmlIndividualStart() + isIndividual.ToString() + StringTable.XmlIndividualEnd(), new object[0]);
                            stringBuilder.AppendFormat(StringTable.XmlItemEnd(), new object[0]);
                        }
                    }
                    dataRow[5] = stringBuilder.ToString();
                }
                else if (text2.StartsWith(StringTable.PrefixAddress()))
                {
                    Guid contactId = Guid.Empty;
                    try
                    {
                        // If value is not a Guid, the cast throws InvalidCastException. The error
                        // is logged, the row is marked not specified and the loop moves on to the
                        // next row.
                        contactId = value == null ? Guid.Empty : (Guid)value;
                    }
                    catch (InvalidCastException ex2)
                    {
                        ProjectData.SetProjectError(ex2);
                        this.Log.Error(StringTable.MessageInvalidId(), ex2);
                        this.MarkNotSpecified(dataRow);
                        ProjectData.ClearProjectError();
                        continue;
                    }
                    BankContactCollection contacts = AddressRepository.LoadByKey(contactId, null, null);
                    if (Enumerable.Any<BankContactCollection.ContactRow>(contacts.Contacts))
                    {
                        BankContactCollection.ContactRow contact3 = contacts.Contacts[0];
                        if (contact3.GroupId == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Organization))
                        {
                            this.SetRowValue(dataRow, AddressRepository.FormatComponents(contact3));
                        }
                        else if (!contact3.IsCodeNull() && contact3.GroupId != RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2))
                        {
                            if (Regex.IsMatch(contact3.Code, StringTable.PatternAddress()))
                            {
                                this.SetRowValue(dataRow, AddressRepository.FormatComponents(contact3));
                            }
                            else
                            {
                                this.MarkNotSpecified(dataRow);
                            }
                        }
                        else
                        {
                            this.MarkNotSpecified(dataRow);
                        }
                    }
                    else
                    {
                        this.MarkNotSpecified(dataRow);
                    }
                }
                else if ((Operators.CompareString(text2.Split(this.DotSeparator)[0], key, false) == 0 && text2.IndexOf(StringTable.TokenShortAddress() + text) > -1) || (Operators.CompareString(text2.Split(this.DotSeparator)[0], StringTable.KeyCreditor(), false) == 0 && Operators.CompareString(key, StringTable.KeyMember(), false) == 0 && text2.IndexOf(StringTable.TokenShortAddress() + text) > -1) || (Operators.CompareString(text2.Split(this.DotSeparator)[0], StringTable.KeyCreditor(), false) == 0 && Operators.CompareString(key, StringTable.KeyMemberAlt(), false) == 0 && text2.IndexOf(StringTable.TokenShortAddress() + text) > -1))
                {
                    // Creditor, group and representative keys use the first liability's Title when
                    // there is one, or the not-specified marker if it is null. With no liability
                    // they use the compact address, or the short address when the compact one is
                    // empty. An error here ends FillRows.
                    if (Operators.CompareString(key, StringTable.KeyCreditor(), false) == 0 || Operators.CompareString(key, StringTable.KeyCreditorGroup(), false) == 0 || Operators.CompareString(key, StringTable.KeyRepresentative(), false) == 0)
                    {
                        if (items.Count > 1)
                        {
                            this.MarkMultiple(dataRow);
                        }
                        else if (items.Count == 1)
                        {
                            try
                            {
                                LiabilitySet liabilities2 = RecordService2.LoadRecords(value == null ? Guid.Empty : (Guid)value);
                                if (liabilities2.Liabilities.Count > 0)
                                {
                                    LiabilitySet.LiabilityRow liability2 = liabilities2.Liabilities[0];
                                    if (liability2 != null && !liability2.IsTitleNull())
                                    {
                                        this.SetRowValue(dataRow, liability2.Title);
                                    }
                                    else
                                    {
                                        this.MarkNotSpecified(dataRow);
                                    }
                                }
                                else
                                {
                                    string text21 = AddressRepository.GetCompactAddress(value == null ? Guid.Empty : (Guid)value);
                                    if (Operators.CompareString(text21, string.Empty, false) == 0)
                                    {
                                        text21 = AddressRepository.GetShortAddress(value == null ? Guid.Empty : (Guid)value);
                                    }
                                    this.SetRowValue(dataRow, text21);
                                }
                            }
                            catch (Exception ex3)
                            {
                                ProjectData.SetProjectError(ex3);
                                this.HandleError(ex3);
                                ProjectData.ClearProjectError();
                                return;
                            }
                        }
                    }
                    else if (Operators.CompareString(key, StringTable.KeyContact(), false) == 0)
                    {
                        this.SetRowValue(dataRow, AddressRepository.GetShortAddress(value == null ? Guid.Empty : (Guid)value));
                    }
                    else if (Operators.CompareString(key, StringTable.KeyDebt(), false) == 0)
                    {
                        if (items.Count > 1)
                        {
                            this.MarkMultiple(dataRow);
                        }
                        else if (items.Count == 1)
                        {
                            // The debt key writes the Name of the first debtor fetched by value.
                            // An empty result throws on the index, which is handled and ends
                            // FillRows.
                            DebtorsDataSet debts2 = OrderDataAccess.FetchByIdInTransaction(value == null ? Guid.Empty : (Guid)value, null);
                            try
                            {
                                this.SetRowValue(dataRow, debts2.Debtors[0].Name);
                            }
                            catch (Exception ex4)
                            {
                                ProjectData.SetProjectError(ex4);
                                this.HandleError(ex4);
                                ProjectData.ClearProjectError();
                                return;
                            }
                        }
                    }
                    else if (Operators.CompareString(key, StringTable.KeyMember(), false) == 0 || Operators.CompareString(key, StringTable.KeyMemberAlt(), false) == 0)
                    {
                        if (items.Count > 1)
                        {
                            this.MarkMultiple(dataRow);
                        }
                        else if (items.Count == 1)
                        {
                            try
                            {
                                // The member keys take the Address of the first PrintMemberInfo in
                                // the collection.
                                PrintMemberInfo printMemberInfo2 = (PrintMemberInfo)Enumerable.Cast<object>((IEnumerable)items).ElementAtOrDefault(0);
                                this.SetRowValue(dataRow, printMemberInfo2.Address);
                            }
                            catch (Exception ex5)
                            {
                                ProjectData.SetProjectError(ex5);
                                this.HandleError(ex5);
                                ProjectData.ClearProjectError();
                                return;
                            }
                        }
                    }
                }
                else if (Operators.CompareString(text2.Split(this.DotSeparator)[0], key, false) == 0 && text2.IndexOf(StringTable.TokenAddressLines() + text) > -1)
                {
                    // Address lines are written only for the contact key. Other keys that match
                    // this token leave the row as it is.
                    if (Operators.CompareString(key, StringTable.KeyContact(), false) == 0)
                    {
                        this.SetRowValue(dataRow, AddressRepository.BuildAddressLines(value == null ? Guid.Empty : (Guid)value));
                    }
                }
                else if (Operators.CompareString(text2.Split(this.DotSeparator)[0], key, false) == 0 && text2.IndexOf(StringTable.TokenBalanceTotal() + text) > -1)
                {
                    // The balance total comes from the report's own calculation for the single
                    // value. Several items give the multiple marker, and no items leave the row
                    // unchanged.
                    if (items.Count == 1)
                    {
                        this.SetRowValue(dataRow, this.Report.CalculateBalance(value == null ? Guid.Empty : (Guid)value));
                    }
                    else if (items.Count > 1)
                    {
                        this.MarkMultiple(dataRow);
                    }
                }
                else if (Operators.CompareString(text2.Split(this.DotSeparator)[0], key, false) == 0 && text2.IndexOf(StringTable.TokenBalance() + text) > -1)
                {
                    string text22 = key;
                    if (Operators.CompareString(text22, StringTable.KeyDebt(), false) == 0)
                    {
                        if (items.Count > 1)
                        {
                            this.MarkMultiple(dataRow);
                        }
                        else if (items.Count == 1)
                        {
                            DebtorsDataSet debts3 = OrderDataAccess.FetchByIdInTransaction(value == null ? Guid.Empty : (Guid)value, null);
                            try
                            {
                                string balanceText = string.Empty;
                                balanceText += Conversions.ToString(debts3.Debtors[0].Balance);
                                this.SetRowValue(dataRow, balanceText);
                            }
                            catch (Exception ex6)
                            {
                                ProjectData.SetProjectError(ex6);
                                this.HandleError(ex6);
                                ProjectData.ClearProjectError();
                                return;
                            }
                        }
                    }
                }
                else if (Operators.CompareString(text2.Split(this.DotSeparator)[0], key, false) == 0 && (text2.IndexOf(StringTable.TokenItemList() + text) > -1 || text2.IndexOf(StringTable.TokenAddressList() + text) > -1))
                {
                    // Each item is copied into a Guid array, with null items becoming Guid.Empty;
                    // for example, 3 items give an array of 3. The item-list and address-list
                    // tokens are checked separately. If a code has both, the address list is
                    // written last and is the value that stays.
                    if (items.Count > 0)
                    {
                        Guid[] array2 = new Guid[checked(items.Count - 1 + 1)];
                        int num5 = 0;
                        foreach (object obj14 in items)
                        {
                            array2[num5] = obj14 == null ? Guid.Empty : (Guid)obj14;
                            num5 = checked(num5 + 1);
                        }
                        if (text2.IndexOf(StringTable.TokenItemList() + text) > -1)
                        {
                            this.SetRowValue(dataRow, this.Report.RenderItemList(array2));
                        }
                        if (text2.IndexOf(StringTable.TokenAddressList() + text) > -1)
                        {
                            this.SetRowValue(dataRow, JoinAddresses(array2));
                        }
                    }
                    else
                    {
                        this.MarkNotSpecified(dataRow);
                    }
                }
                else if (Operators.CompareString(text2, StringTable.CodeNote(), false) == 0)
                {
                    BankContactCollection contacts2 = AddressRepository.LoadByKey(value == null ? Guid.Empty : (Guid)value, null, null);
                    if (Enumerable.Any<BankContactCollection.ContactRow>(contacts2.Contacts))
                    {
                        BankContactCollection.ContactRow contact4 = contacts2.Contacts[0];
                        if (!contact4.IsNoteNull() && !string.IsNullOrEmpty(contact4.Note))
                        {
                            this.SetRowValue(dataRow, contact4.Note);
                        }
                        else
                        {
                            this.MarkNotSpecified(dataRow);
                        }
                    }
                }
            }
            // After all rows are filled, creditor, group and representative selections are stored
            // as pending items together with the edited row index.
            if (Operators.CompareString(key, StringTable.KeyCreditor(), false) == 0 || Operators.CompareString(key, StringTable.KeyCreditorGroup(), false) == 0 || Operators.CompareString(key, StringTable.KeyRepresentative(), false) == 0)
            {
                if (items.Count > 0)
                {
                    this.StorePendingItems(items, rowIndex);
                }
            }
            // For the debt key, SelectedItems is replaced by the chosen items. FocusIndex is reset
            // to -1 and then set to rowIndex once there is at least one item.
            if (Operators.CompareString(key, StringTable.KeyDebt(), false) == 0 && items.Count > 0)
            {
                this.selectionState.SelectedItems.Clear();
                this.selectionState.FocusIndex = -1;
                foreach (object obj16 in items)
                {
                    object selected = RuntimeHelpers.GetObjectValue(obj16);
                    this.selectionState.SelectedItems.Add(RuntimeHelpers.GetObjectValue(selected));
                    this.selectionState.FocusIndex = rowIndex;
                }
            }
            // The non-short-circuit Or evaluates both key comparisons. For member keys,
            // PrintMembers is replaced and each item is cast to PrintMemberInfo, so a different
            // item type throws at this point.
            if ((Operators.CompareString(key, StringTable.KeyMember(), false) == 0 | Operators.CompareString(key, StringTable.KeyMemberAlt(), false) == 0) && items.Count > 0)
            {
                this.selectionState.PrintMembers.Clear();
                this.selectionState.MemberIndex = -1;
                foreach (object obj17 in items)
                {
                    object member = RuntimeHelpers.GetObjectValue(obj17);
                    this.selectionState.PrintMembers.Add((PrintMemberInfo)member);
                    this.selectionState.MemberIndex = rowIndex;
                }
            }
            // For every key except the two member keys, the value is added to PrintedIds, with
            // null becoming Guid.Empty. The list is not cleared here, so repeated calls keep
            // adding to it.
            if (Operators.CompareString(key, StringTable.KeyMember(), false) != 0 && Operators.CompareString(key, StringTable.KeyMemberAlt(), false) != 0)
            {
                List<Guid> printedIds = this.selectionState.PrintedIds;
                printedIds.Add(value == null ? Guid.Empty : (Guid)value);
            }
        }

        /// <summary>
        /// Turns the parsed change log into one history block. Each entry has its start date in
        /// DateFormat, then either its finish date or the open-end marker, then the lower-cased
        /// control type name (empty when missing). An empty list gives just the history start and
        /// end markers.
        /// </summary>
        private string BuildChangeLogXml(List<ControlPersonChangeLogInfo> entries)
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append(StringTable.XmlHistoryStart());
            using (List<ControlPersonChangeLogInfo>.Enumerator enumerator = entries.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    ControlPersonChangeLogInfo entry = enumerator.Current;
                    stringBuilder.Append(StringTable.XmlItemStart());
                    DateTime startControlDate = entry.StartControlDate;
                    stringBuilder.AppendFormat(StringTable.XmlHistoryFromFormat(), startControlDate.ToString(StringTable.DateFormat()));
                    DateTime? finishControlDate = entry.FinishControlDate;
                    if (finishControlDate.HasValue)
                    {
                        finishControlDate = entry.FinishControlDate;
                        // The startControlDate variable is reused to hold the finish date, so it
                        // can be formatted with the same pattern.
                        startControlDate = finishControlDate.Value;
                        stringBuilder.AppendFormat(StringTable.XmlHistoryToFormat(), startControlDate.ToString(StringTable.DateFormat()));
                    }
                    else
                    {
                        stringBuilder.Append(StringTable.XmlHistoryOpenEnd());
                    }
                    string s = string.Empty;
                    if (!string.IsNullOrEmpty(entry.ControlTypeNameTP))
                    {
                        s = entry.ControlTypeNameTP.ToLower();
                    }
                    stringBuilder.AppendFormat(StringTable.XmlHistoryTypeFormat(), s);
                    stringBuilder.Append(StringTable.XmlHistoryItemEnd());
                }
            }
            stringBuilder.Append(StringTable.XmlHistoryEnd());
            return stringBuilder.ToString();
        }

        /// <summary>
        /// Fills the entry-related flag rows from the first account entry loaded by the selected
        /// value. The edited cell gets the entry title. The selected rows are those with any code
        /// segment equal to the lower-cased first segment of the edited row's code. Each row's
        /// second segment decides which entry or contact field it receives.
        /// </summary>
        private void FillEntryRows(object value)
        {
            string text = this.GetCode().ToLower();
            string[] array = text.Split(new char[] { '.' });
            text = array[0];
            AccountSet accounts = EntryRepository.LoadWithTransaction(value == null ? Guid.Empty : (Guid)value, null);
            // source is a deferred query over the flags. It is evaluated when ClearRows or the
            // loop enumerates it, and each time that happens.
            IEnumerable<InternalDataSet.FlagRow2> source = this.selectionState.Fields.Flags.Where((InternalDataSet.FlagRow2 x) => x.Code.Split(new char[] { '.' }).Contains(text));
            if (!Enumerable.Any<AccountSet.AccountEntry>(accounts.Entries))
            {
                // With no entries, every related row gets its empty placeholder from ClearRow and
                // nothing else is written.
                this.ClearRows(source);
                return;
            }
            AccountSet.AccountEntry entry = Enumerable.FirstOrDefault<AccountSet.AccountEntry>(accounts.Entries);
            BankContactCollection.ContactRow contact = null;
            this.SetCellValue(entry.Title);
            if (!entry.IsContactIdNull())
            {
                contact = Enumerable.FirstOrDefault<BankContactCollection.ContactRow>(AddressRepository.LoadByKey(entry.ContactId, null, null).Contacts);
            }
            // Without a contact, every row except the entry, description and date rows is cleared,
            // and the loop is limited to those three. The loop therefore never reads a field from
            // the null contact.
            if (contact == null)
            {
                this.ClearRows(Enumerable.Where<InternalDataSet.FlagRow2>(source, (InternalDataSet.FlagRow2 x) => !x.Code.EndsWith(StringTable.KeyEntry()) && !x.Code.EndsWith(StringTable.PartDescription()) && !x.Code.EndsWith(StringTable.PartDate())));
                source = Enumerable.Where<InternalDataSet.FlagRow2>(source, (InternalDataSet.FlagRow2 x) => x.Code.EndsWith(StringTable.KeyEntry()) || x.Code.EndsWith(StringTable.PartDescription()) || x.Code.EndsWith(StringTable.PartDate()));
            }
            foreach (DataRow dataRow in source)
            {
                string text2 = this.GetRowCode(dataRow);
                string[] array2 = text2.Split(new char[] { '.' });
                // A row without a suffix marker or a second segment is skipped.
                if (!text2.Contains(StringTable.SuffixMarker()) || array2.Length < 2)
                {
                    continue;
                }
                string text3 = array2[1];
                if (Operators.CompareString(text3, StringTable.KeyEntry(), false) == 0)
                {
                    this.SetRowValue(dataRow, entry.Title);
                }
                else if (Operators.CompareString(text3, StringTable.PartDescription(), false) == 0)
                {
                    this.SetRowValue(dataRow, entry.Description);
                }
                else if (Operators.CompareString(text3, StringTable.TokenShortAddress(), false) == 0)
                {
                    // The short-address segment receives the contact's name parts joined in
                    // Standard mode, which is the same text as the full-name segment.
                    this.SetRowValue(dataRow, TextUtils.JoinParts(contact.LastName, contact.FirstName, contact.MiddleName, contact.NameSuffix, TextUtils.JoinMode.Standard));
                }
                else if (Operators.CompareString(text3, StringTable.PartCode(), false) == 0)
                {
                    this.SetRowValue(dataRow, contact.Code);
                }
                else if (Operators.CompareString(text3, StringTable.PartTitle(), false) == 0)
                {
                    this.SetRowValue(dataRow, contact.Title);
                }
                else if (Operators.CompareString(text3, StringTable.PartLastName(), false) == 0)
                {
                    this.SetRowValue(dataRow, contact.LastName);
                }
                else if (Operators.CompareString(text3, StringTable.PartFirstName(), false) == 0)
                {
                    this.SetRowValue(dataRow, contact.FirstName);
                }
                else if (Operators.CompareString(text3, StringTable.PartMiddleName(), false) == 0)
                {
                    this.SetRowValue(dataRow, contact.MiddleName);
                }
                else if (Operators.CompareString(text3, StringTable.PartNameSuffix(), false) == 0)
                {
                    this.SetRowValue(dataRow, contact.NameSuffix);
                }
                else if (Operators.CompareString(text3, StringTable.PartFullName(), false) == 0)
                {
                    string fullName = TextUtils.JoinParts(contact.LastName, contact.FirstName, contact.MiddleName, contact.NameSuffix, TextUtils.JoinMode.Standard);
                    this.SetRowValue(dataRow, fullName);
                }
                else if (Operators.CompareString(text3, StringTable.PartShortName(), false) == 0)
                {
                    string shortName = TextUtils.JoinParts(contact.LastName, contact.FirstName, contact.MiddleName, contact.NameSuffix, TextUtils.JoinMode.Default);
                    this.SetRowValue(dataRow, shortName);
                }
                else if (Operators.CompareString(text3, StringTable.PartDate(), false) == 0)
                {
                    // A null entry date is shown as the base date in long format.
                    this.SetRowValue(dataRow, entry.IsDateNull() ? CommonHelpers.FormatDate(CommonHelpers.BaseDate(), CommonHelpers.DateMode.Long) : CommonHelpers.FormatDate(entry.Date, CommonHelpers.DateMode.Long));
                }
                else if (Operators.CompareString(text3, StringTable.PartCity(), false) == 0)
                {
                    this.SetRowValue(dataRow, contact.City);
                }
                else if (Operators.CompareString(text3, StringTable.PartPost(), false) == 0)
                {
                    this.SetRowValue(dataRow, contact.Post);
                }
                else if (Operators.CompareString(text3, StringTable.LocalText703(), false) == 0)
                {
                    this.SetRowValue(dataRow, contact.Address);
                }
            }
        }

        /// <summary>
        /// Rows whose code equals the record-name code get the record name for a single item, or
        /// the multiple marker for any other count, including zero. Their column 7 is then set to
        /// false. Afterwards SelectedIds is replaced with all chosen ids, with null becoming
        /// Guid.Empty.
        /// </summary>
        private void FillRecordRows(object value, ICollection items, ref InternalDataSet.FlagTable table, int rowIndex, string key)
        {
            IEnumerator enumerator = table.Rows.GetEnumerator();
            {
                while (enumerator.MoveNext())
                {
                    DataRow dataRow = (DataRow)enumerator.Current;
                    if (Operators.CompareString(this.GetRowCode(dataRow), StringTable.CodeRecordName(), false) == 0)
                    {
                        if (items.Count == 1)
                        {
                            this.SetRowValue(dataRow, RecordRepository.GetName(value == null ? Guid.Empty : (Guid)value));
                        }
                        else
                        {
                            this.MarkMultiple(dataRow);
                        }
                        dataRow[7] = false;
                    }
                }
            }
            this.selectionState.SelectedIds.Clear();
            IEnumerator enumerator2 = items.GetEnumerator();
            {
                while (enumerator2.MoveNext())
                {
                    object obj = RuntimeHelpers.GetObjectValue(enumerator2.Current);
                    List<Guid> selectedIds = this.selectionState.SelectedIds;
                    object obj2 = obj;
                    selectedIds.Add(obj2 == null ? Guid.Empty : (Guid)obj2);
                }
            }
        }

        /// <summary>
        /// Writes directly into the grid's value cells rather than the flag table, using only the
        /// first loaded entry. List rows with the entry prefix and no further segment get the entry
        /// description. With more segments, the second one names the address field to read for the
        /// entry's contact, and an empty result becomes the separator text.
        /// </summary>
        private void FillEntryCells(object value)
        {
            object obj = value;
            AccountSet accounts = EntryRepository.LoadWithTransaction(obj == null ? Guid.Empty : (Guid)obj, null);
            if (accounts.Entries.Count > 0)
            {
                // The bound is the DataView row count minus one. An empty view gives -1, so the
                // loop does not run.
                int num = checked(((DataView)this.Grid.DataSource).Count - 1);
                for (int i = 0; i <= num; i = checked(i + 1))
                {
                    string text = Conversions.ToString(this.Grid.DataRows[i].Cells[StringTable.ColumnKind()].Value).ToUpper();
                    string text2 = Conversions.ToString(this.Grid.DataRows[i].Cells[StringTable.ColumnCode()].Value).ToUpper();
                    if (Operators.CompareString(text, StringTable.KindList(), false) == 0 && Operators.CompareString(text2.Split(this.DotSeparator)[0], StringTable.PrefixEntry(), false) == 0)
                    {
                        if (text2.Split(this.DotSeparator).Length == 1)
                        {
                            this.Grid.DataRows[i].Cells[StringTable.ColumnValue()].Value = accounts.Entries[0].Description;
                        }
                        else
                        {
                            string text3 = AddressRepository.GetAddressField(accounts.Entries[0].ContactId, text2.Split(this.DotSeparator)[1]);
                            if (Operators.CompareString(text3, string.Empty, false) == 0)
                            {
                                text3 = StringTable.TextSeparator();
                            }
                            this.Grid.DataRows[i].Cells[StringTable.ColumnValue()].Value = text3;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Rows whose code equals the balance key get the first balance item's Amount for a single
        /// selection, or are left unchanged when none is loaded. Any other count gives the multiple
        /// marker. Column 7 is set to false, and ExcludedIds is replaced with the chosen ids.
        /// </summary>
        private void FillBalanceRows(object value, ICollection items, ref InternalDataSet.FlagTable table, int rowIndex, string key)
        {
            IEnumerator enumerator = table.Rows.GetEnumerator();
            {
                while (enumerator.MoveNext())
                {
                    DataRow dataRow = (DataRow)enumerator.Current;
                    if (Operators.CompareString(this.GetRowCode(dataRow), StringTable.KeyBalance(), false) == 0)
                    {
                        if (items.Count == 1)
                        {
                            object obj = value;
                            ItemGroup balances = BalanceRepository.LoadByOwner(obj == null ? Guid.Empty : (Guid)obj);
                            if (balances.Items.Count > 0)
                            {
                                this.SetRowValue(dataRow, balances.Items[0].Amount);
                            }
                        }
                        else
                        {
                            this.MarkMultiple(dataRow);
                        }
                        dataRow[7] = false;
                    }
                }
            }
            this.selectionState.ExcludedIds.Clear();
            IEnumerator enumerator2 = items.GetEnumerator();
            {
                while (enumerator2.MoveNext())
                {
                    object obj2 = RuntimeHelpers.GetObjectValue(enumerator2.Current);
                    List<Guid> excludedIds = this.selectionState.ExcludedIds;
                    object obj3 = obj2;
                    excludedIds.Add(obj3 == null ? Guid.Empty : (Guid)obj3);
                }
            }
        }

        /// <summary>
        /// Finds the one flag for the edited row's code and the creditor prefix. With several items
        /// it shows the multiple text. With one item it shows the name of the matching liability in
        /// the current bulletin's content, or else the contact's full name. The flag is then
        /// disabled. ChangedItems and PageNumber are updated even when no flag is found.
        /// </summary>
        private void FillMeetingCreditor(object value, ICollection items, ref InternalDataSet.FlagTable table, int rowIndex, string key)
        {
            InternalDataSet.FlagRow2 flag = ItemFinder.FindByPrefixAndIndex(table, Conversions.ToString(this.Grid.DataRows[rowIndex].Cells[StringTable.ColumnCode()].Value), StringTable.KeyCreditor(), key);
            if (flag != null)
            {
                if (items.Count > 1)
                {
                    flag.Value = StringTable.TextMultiple();
                }
                else if (items.Count == 1)
                {
                    // The bulletin is looked up by owner and by the procedure stage derived from
                    // the report template. If there is none, the contact lookup below is used.
                    ProcedureStage stage = PageGateway.GetPageKind(this.Report.TemplateId);
                    CreditorMeetingDataSet.CreditorMeetingRow meeting = BulletinRepository.FindBulletin(this.OwnerId, stage);
                    bool found = false;
                    if (meeting != null)
                    {
                        ItemStatusHelper statusHelper = new ItemStatusHelper(meeting.Content);
                        using (IEnumerator<LiabilitySet.LiabilityRow> enumerator = statusHelper.GetRecords().Liabilities.GetEnumerator())
                        {
                            while (enumerator.MoveNext())
                            {
                                LiabilitySet.LiabilityRow liability = enumerator.Current;
                                if ((value == null ? Guid.Empty : (Guid)value) == liability.Id)
                                {
                                    flag.Value = liability.Name;
                                    found = true;
                                    break;
                                }
                            }
                        }
                    }
                    if (!found)
                    {
                        object obj = value;
                        BankContactCollection contacts = AddressRepository.LoadByKey(obj == null ? Guid.Empty : (Guid)obj, null, null);
                        if (contacts.Contacts.Count > 0)
                        {
                            flag.Value = contacts.Contacts[0].FullName;
                        }
                    }
                }
                flag.IsEnabled = false;
            }
            this.selectionState.ChangedItems.Clear();
            this.selectionState.PageNumber = rowIndex;
            IEnumerator enumerator2 = items.GetEnumerator();
            {
                while (enumerator2.MoveNext())
                {
                    object obj2 = RuntimeHelpers.GetObjectValue(enumerator2.Current);
                    this.selectionState.ChangedItems.Add(RuntimeHelpers.GetObjectValue(obj2));
                }
            }
        }

        /// <summary>
        /// Here value is an index, not an id. The agenda drafts for the owner's bulletin are
        /// filtered by the document's first page id, and value picks one of them. Example: with 3
        /// filtered drafts, value 1 picks the second, and value 3 or more fills nothing and leaves
        /// RemovedItems unchanged.
        /// </summary>
        private void FillBulletinRows(object value, ICollection items, ref InternalDataSet.FlagTable table, int rowIndex, string key)
        {
            ProcedureStage stage = PageGateway.GetPageKind(this.Report.TemplateId);
            Guid id = BulletinRepository.GetBulletinId(this.OwnerId, stage);
            BulletinRepository.BulletinDraft[] array = new MeetingReportBuilder().BuildAgendaItemDtos(id, false);
            DocumentDataSet pages = PageGateway.LoadPagesById(this.Report.Document.GetId());

            Guid guid = Guid.Empty;
            if (pages.DocumentTable.Count > 0)
            {
                guid = pages.DocumentTable[0].Id;
            }
            // Nothing is filled when the document has no page row (id stays empty) or when no
            // drafts were built.
            if (!(guid == Guid.Empty) && array != null)
            {
                ArrayList arrayList = RecordHelper.FilterBulletinItems(array, guid);
                if (!Operators.ConditionalCompareObjectGreaterEqual(value, arrayList.Count, false))
                {
                    BulletinRepository.BulletinDraft bulletin = (BulletinRepository.BulletinDraft)arrayList[Conversions.ToInteger(value)];
                    IEnumerator enumerator2 = table.Rows.GetEnumerator();
                    {
                        while (enumerator2.MoveNext())
                        {
                            DataRow dataRow = (DataRow)enumerator2.Current;
                            // Each bulletin field row gets the multiple text when several items
                            // are chosen, or the matching field of the picked draft otherwise.
                            if (items.Count > 1 || bulletin != null)
                            {
                                string a = this.GetRowCode(dataRow);
                                if (Operators.CompareString(a, StringTable.CodeBulletinTitle(), false) == 0)
                                {
                                    this.SetRowValue(dataRow, RuntimeHelpers.GetObjectValue(Interaction.IIf(items.Count > 1, StringTable.TextMultiple(), bulletin.Title)));
                                }
                                if (Operators.CompareString(a, StringTable.CodeBulletinText(), false) == 0)
                                {
                                    this.SetRowValue(dataRow, RuntimeHelpers.GetObjectValue(Interaction.IIf(items.Count > 1, StringTable.TextMultiple(), bulletin.DisplayText)));
                                }
                                if (Operators.CompareString(a, StringTable.CodeBulletinNotes(), false) == 0)
                                {
                                    this.SetRowValue(dataRow, RuntimeHelpers.GetObjectValue(Interaction.IIf(items.Count > 1, StringTable.TextMultiple(), bulletin.Notes)));
                                }
                                if (Operators.CompareString(a, StringTable.CodeBulletinName(), false) == 0)
                                {
                                    this.SetRowValue(dataRow, RuntimeHelpers.GetObjectValue(Interaction.IIf(items.Count > 1, StringTable.TextMultiple(), RecordHelper.GetBulletinName(bulletin.BulletinType, bulletin.ReferenceId))));
                                }
                                if (Operators.CompareString(a, StringTable.CodeBulletinItems(), false) == 0)
                                {
                                    this.SetRowValue(dataRow, RuntimeHelpers.GetObjectValue(Interaction.IIf(items.Count > 1, StringTable.TextMultiple(), bulletin.Items)));
                                }
                            }
                        }
                    }
                    // RemovedItems is replaced only when an in-range draft was picked.
                    this.selectionState.RemovedItems.Clear();
                    IEnumerator enumerator3 = items.GetEnumerator();
                    {
                        while (enumerator3.MoveNext())
                        {
                            object obj = RuntimeHelpers.GetObjectValue(enumerator3.Current);
                            this.selectionState.RemovedItems.Add(RuntimeHelpers.GetObjectValue(obj));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// value is an object array with the first text at index 0 and the second at index 1. With
        /// one item each row gets its text, or the not-specified marker when that text is empty;
        /// for example {"A", ""} fills the first row and marks the second. Any other count gives
        /// the multiple marker. ExcludedItems is then replaced.
        /// </summary>
        private void FillPairRows(object value, ICollection items, ref InternalDataSet.FlagTable table, int rowIndex, string key)
        {
            IEnumerator enumerator = table.Rows.GetEnumerator();
            {
                while (enumerator.MoveNext())
                {
                    DataRow dataRow = (DataRow)enumerator.Current;
                    string text = this.GetRowCode(dataRow);
                    if (Operators.CompareString(text, StringTable.CodePairFirst(), false) == 0)
                    {
                        if (items.Count == 1)
                        {
                            object[] array = (object[])value;
                            if (Operators.CompareString(Conversions.ToString(array[0]), string.Empty, false) != 0)
                            {
                                this.SetRowValue(dataRow, Conversions.ToString(array[0]));
                            }
                            else
                            {
                                this.MarkNotSpecified(dataRow);
                            }
                        }
                        else
                        {
                            this.MarkMultiple(dataRow);
                        }
                    }
                    else if (Operators.CompareString(text, StringTable.CodePairSecond(), false) == 0)
                    {
                        if (items.Count == 1)
                        {
                            object[] array2 = (object[])value;
                            if (Operators.CompareString(Conversions.ToString(array2[1]), string.Empty, false) != 0)
                            {
                                this.SetRowValue(dataRow, Conversions.ToString(array2[1]));
                            }
                            else
                            {
                                this.MarkNotSpecified(dataRow);
                            }
                        }
                        else
                        {
                            this.MarkMultiple(dataRow);
                        }
                    }
                }
            }
            this.selectionState.ExcludedItems.Clear();
            IEnumerator enumerator2 = items.GetEnumerator();
            {
                while (enumerator2.MoveNext())
                {
                    object obj = RuntimeHelpers.GetObjectValue(enumerator2.Current);
                    this.selectionState.ExcludedItems.Add(RuntimeHelpers.GetObjectValue(obj));
                }
            }
        }

        /// <summary>
        /// Scans all grid rows and sets value.ToString() into each list row whose code has the
        /// outcome prefix. The procedure benefit is recalculated after each such row.
        /// </summary>
        private void SetOutcome(object value)
        {
            int num = checked(((DataView)this.Grid.DataSource).Count - 1);
            for (int i = 0; i <= num; i = checked(i + 1))
            {
                string text = Conversions.ToString(this.Grid.DataRows[i].Cells[StringTable.ColumnCategory()].Value).ToUpper();
                string text2 = Conversions.ToString(this.Grid.DataRows[i].Cells[StringTable.ColumnCode()].Value).ToUpper();
                if (Operators.CompareString(text, StringTable.KindList(), false) == 0 && Operators.CompareString(text2.Split(this.DotSeparator)[0], StringTable.PrefixOutcome(), false) == 0)
                {
                    this.Grid.DataRows[i].Cells[StringTable.ColumnValue()].Value = value.ToString();
                    this.RecalculateProcedureBenefit();
                }
            }
        }

        /// <summary>
        /// Replaces PendingItems with the chosen items. MemberIndex is reset to -1 and becomes
        /// rowIndex once at least one item is stored; it is the same index the member branch of
        /// FillRows sets.
        /// </summary>
        private void StorePendingItems(ICollection items, int rowIndex)
        {
            this.selectionState.PendingItems.Clear();
            this.selectionState.MemberIndex = -1;
            IEnumerator enumerator = items.GetEnumerator();
            {
                while (enumerator.MoveNext())
                {
                    object obj = RuntimeHelpers.GetObjectValue(enumerator.Current);
                    this.selectionState.PendingItems.Add(RuntimeHelpers.GetObjectValue(obj));
                    this.selectionState.MemberIndex = rowIndex;
                }
            }
        }

        /// <summary>
        /// Reads back the date just stored in the edited cell. If it parses in long format, the
        /// tree report, debtor report and rate table rows are rebuilt for that date. Other codes
        /// are skipped, and an unparsable date changes nothing.
        /// </summary>
        private void FillDateReports(ref InternalDataSet.FlagTable table)
        {
            string text = this.GetCellValue();
            if (CommonHelpers.IsValidDate(text, CommonHelpers.DateMode.Long))
            {
                DateTime dateTime = CommonHelpers.ParseDate(text, CommonHelpers.DateMode.Long);
                IEnumerator enumerator = table.Rows.GetEnumerator();
                {
                    while (enumerator.MoveNext())
                    {
                        DataRow dataRow = (DataRow)enumerator.Current;
                        string text2 = this.GetRowCode(dataRow);
                        if (Operators.CompareString(text2, StringTable.CodeTreeReport(), false) != 0)
                        {
                            if (Operators.CompareString(text2, StringTable.CodeDebtorReport(), false) == 0)
                            {
                                this.SetRowValue(dataRow, this.Report.BuildDebtorReport(dateTime));
                            }
                            else
                            {
                                if (Operators.CompareString(text2, StringTable.CodeRateTable(), false) == 0)
                                {
                                    this.SetRowValue(dataRow, this.Report.RenderRateTable(dateTime));
                                }
                            }
                        }
                        else
                        {
                            this.SetRowValue(dataRow, this.Report.BuildTreeReport(dateTime));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Reads the benefit amount and percent flags, each treated as 0 when the flag is missing
        /// or fails to parse. It then writes the calculator's report for those two numbers and the
        /// primary ownership type into the benefit result flag. That flag is used without a null
        /// check, so it must be present in the flags table.
        /// </summary>
        private void RecalculateBenefit()
        {
            InternalDataSet.FlagRow2 flag = ItemFinder.FindByFirstSegment(this.selectionState.Fields.Flags, StringTable.CodeBenefitAmount());
            double num = 0.0;
            if (flag != null)
            {
                try
                {
                    num = Convert.ToDouble(ConversionHelper.ParseCurrency(flag.Value));
                }
                catch (Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    num = 0.0;
                    ProjectData.ClearProjectError();
                }
            }
            flag = ItemFinder.FindByFirstSegment(this.selectionState.Fields.Flags, StringTable.CodeBenefitPercent());
            double num2 = 0.0;
            if (flag != null)
            {
                try
                {
                    num2 = Convert.ToDouble(ConversionHelper.ParseCurrency(flag.Value));
                }
                catch (Exception ex2)
                {
                    ProjectData.SetProjectError(ex2);
                    num2 = 0.0;
                    ProjectData.ClearProjectError();
                }
            }
            flag = ItemFinder.FindByFirstSegment(this.selectionState.Fields.Flags, StringTable.CodeBenefitResult());
            flag.Value = BenefitCalculator.GetInstance().BuildXmlReport(new BenefitCalculator.BenefitRequest(num, RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Primary), num2));
        }

        private void RecalculateProcedureBenefit()
        {
            // Only the first procedure row is used, so the booking must return at least one. Its
            // KindId picks the code that is looked up: the joint benefit code for joint
            // procedures, the base code otherwise. The lookup is a late-bound call to the
            // ItemFinder method named by StringTable.
            ManagerProcedureDataSet.ManagerProcedureRow procedure = ProcedureService.LoadBooking(this.ManagerId, this.ProcedureId, this.PersonId).Procedures[0];
            InternalDataSet.FlagRow2 flag = (InternalDataSet.FlagRow2)NewLateBinding.LateGet(null, typeof(ItemFinder), StringTable.MethodFindByCode(), new object[] { this.selectionState.Fields.Flags, Interaction.IIf(procedure.KindId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Joint), StringTable.CodeBenefitJoint(), StringTable.CodeBenefitBase()) }, null, null, null);
            double num = 0.0;
            if (flag != null)
            {
                try
                {
                    num = Convert.ToDouble(ConversionHelper.ParseCurrency(flag.Value));
                }
                catch (Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    num = 0.0;
                    ProjectData.ClearProjectError();
                }
            }
            // The outcome keeps its default value unless the procedure kind is Common and an
            // outcome flag exists. In that case the flag's text is parsed back to a
            // BankruptcyOutcome by its title.
            BankruptcyOutcome outcome = default(BankruptcyOutcome);
            if (procedure.KindId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Common))
            {
                flag = ItemFinder.FindByFirstSegment(this.selectionState.Fields.Flags, StringTable.KeyOutcome());
                if (flag != null)
                {
                    outcome = (BankruptcyOutcome)EnumTitles.ParseTitle(typeof(BankruptcyOutcome), flag.Value);
                }
            }
            // The result flag is overwritten with the calculator's report for the amount, kind,
            // outcome and procedure row. As in RecalculateBenefit, this flag must exist.
            flag = ItemFinder.FindByFirstSegment(this.selectionState.Fields.Flags, StringTable.CodeBenefitResult());
            flag.Value = BenefitCalculator.GetInstance().BuildXmlReport(new BenefitCalculator.BenefitRequest(num, procedure.KindId, outcome, procedure));
        }

        /// <summary>
        /// Joins the display address of each id, with the list separator after every id whose first
        /// position in the array is before the last index. Example: three distinct ids give
        /// address, separator, address, separator, address.
        /// </summary>
        private static string JoinAddresses(Guid[] ids)
        {
            StringBuilder stringBuilder = new StringBuilder();
            Guid[] array = ids;
            for (int i = 0; i < array.Length; i = checked(i + 1))
            {
                Guid guid = array[i];
                stringBuilder.Append(AddressRepository.GetDisplayAddress(guid, false, false));
                if (Array.IndexOf<Guid>(ids, guid) < checked(ids.Length - 1))
                {
                    stringBuilder.Append(StringTable.TextListSeparator());
                }
            }
            return stringBuilder.ToString();
        }

        /// <summary>
        /// Code column of a flag row, lower-cased. Flag-table comparisons therefore use lower case,
        /// while codes read from grid cells are upper-cased.
        /// </summary>
        private string GetRowCode(DataRow row)
        {
            return row[2].ToString().ToLower();
        }

        private void ClearRows(IEnumerable<DataRow> rows)
        {
            using (IEnumerator<DataRow> enumerator = rows.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    DataRow dataRow = enumerator.Current;
                    this.ClearRow(dataRow);
                }
            }
        }

        /// <summary>
        /// Writes an empty placeholder into rows coded with the suffix marker and at least two
        /// segments. A short-name row gets not-specified, a date row gets no-date and a
        /// LocalText703 row gets blank. Any other row is left unchanged.
        /// </summary>
        private void ClearRow(DataRow row)
        {
            string text = this.GetRowCode(row);
            string[] array = text.Split(new char[] { '.' });
            if (text.Contains(StringTable.SuffixMarker()) && array.Length >= 2)
            {
                string text2 = array[1];
                if (Operators.CompareString(text2, StringTable.PartShortName(), false) == 0)
                {
                    this.MarkNotSpecified(row);
                }
                else if (Operators.CompareString(text2, StringTable.PartDate(), false) == 0)
                {
                    this.MarkNoDate(row);
                }
                else if (Operators.CompareString(text2, StringTable.LocalText703(), false) == 0)
                {
                    this.MarkBlank(row);
                }
            }
        }

        /// <summary>
        /// Column 5 of a flag row holds the value shown for that field. Every Mark* helper writes
        /// through this method.
        /// </summary>
        private void SetRowValue(DataRow row, object value)
        {
            row[5] = RuntimeHelpers.GetObjectValue(value);
        }

        private void MarkMultiple(DataRow row)
        {
            this.SetRowValue(row, StringTable.TextMultiple());
        }

        private void MarkNotSpecified(DataRow row)
        {
            this.SetRowValue(row, StringTable.TextNotSpecified());
        }

        private void MarkBlank(DataRow row)
        {
            this.SetRowValue(row, StringTable.TextBlank());
        }

        private void MarkNoDate(DataRow row)
        {
            this.SetRowValue(row, StringTable.TextNoDate());
        }

        /// <summary>
        /// Writes to the edited grid row's value cell, unlike SetRowValue, which writes to flag
        /// rows.
        /// </summary>
        private void SetCellValue(string value)
        {
            this.Grid.DataRows[this.RowIndex].Cells[StringTable.ColumnValue()].Value = value;
        }

        private string GetCellValue()
        {
            return Conversions.ToString(this.Grid.DataRows[this.RowIndex].Cells[StringTable.ColumnValue()].Value);
        }

        private object GetCellTypeId()
        {
            return this.Grid.DataRows[this.RowIndex].Cells[StringTable.ColumnTypeId()].Value;
        }

        /// <summary>
        /// Logs the kind, the code and the message through the log format string. The warning box
        /// is shown only when messages are not suppressed.
        /// </summary>
        private void ReportInvalidInput(string message)
        {
            this.Log.ErrorFormat(StringTable.MessageLogFormat(), this.GetKind(), this.GetCode(), message);
            if (!SuppressMessages)
            {
                MessageDisplay.ShowWarning(null, message);
            }
        }

        /// <summary>
        /// Always logs the exception, and shows it to the user only when SuppressMessages is false.
        /// </summary>
        private void HandleError(Exception ex)
        {
            this.Log.Error(ex);
            if (!SuppressMessages)
            {
                MessageDisplay.ShowExceptionMessage(ex, null);
            }
        }
    }
}
