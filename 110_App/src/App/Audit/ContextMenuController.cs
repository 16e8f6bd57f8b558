/*
 * Builds a right-click menu whose items depend on which kind of list is shown, and turns each
 * chosen item into an action on the current document session. Every item handler ends in Perform
 * with a fixed SortKind value or in Refresh. Both first ask the session's current settings whether
 * the active form may be edited, then raise Refreshed before anything is shown. Perform also
 * validates the main table for the two record actions. It writes an event through
 * ControlPersonCache for some action and user-id pairs, and then asks the settings to show a card,
 * passing the action as its number.
 */
using System;
using System.Data;
using System.Windows.Forms;
using AmaCore;
using App.Calendar2;
using App.Data4;
using App.Resources;
using App.Shared;
using CreditorRegistry;

namespace App.Audit
{
    class ContextMenuController
    {
        /// <summary>
        /// Session that supplies the settings, active form, ids, connection and main table. Every
        /// method reads it afresh on each call, so results follow whatever mode and form are
        /// current when the item is clicked.
        /// </summary>
        private IDocumentSession mainModel;

        /// <summary>
        /// Raised by Perform and Refresh once the edit check passes, before validation or any
        /// window opens, so subscribers are notified even when IsValidTableData later rejects the
        /// action.
        /// </summary>
        public event Action Refreshed;

        public ContextMenuController(IDocumentSession model)
        {
            mainModel = model;
        }

        /// <summary>
        /// Appends items to whatever the strip already holds, choosing them by the list kind
        /// identified by constructor. A Guid that matches none of the branches gets only the
        /// table-view item. The Manufacturer list is the one kind that does not get it.
        /// </summary>
        public void BuildMenu(ContextMenuStrip ctm, Guid constructor)
        {
            if (constructor == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Recipient))
            {
                ctm.Items.Add(StringTable.OpenRecordMethod(), null, createRow_Click);
                ctm.Items.Add(StringTable.DeleteRecordMethod(), null, refresh_Click);
                ctm.Items.Add(StringTable.StopUseMethod(), null, setNoActive_Click);
            }
            else if (constructor == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Region))
            {
                ctm.Items.Add(StringTable.AddRecordMethod(), null, createRow_Click);
                ctm.Items.Add(StringTable.EditRecordMethod(), null, editRow_Click);
                ctm.Items.Add(StringTable.DateReversedMethod(), null, dateReversed_Click);
                ctm.Items.Add(StringTable.DeleteRecordMethod(), null, refresh_Click);
                ctm.Items.Add(StringTable.SelectionOfFieldElementsDirectoryMethod(), null, handleDirectory_Click);
                ctm.Items.Add(StringTable.DateMethod(), null, date_Click);
            }
            else if (constructor == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Manufacturer))
            {
                ctm.Items.Add(StringTable.EditRecordMethod(), null, editRow_Click);
                ctm.Items.Add(StringTable.DeleteRecordMethod(), null, refresh_Click);
                ctm.Items.Add(StringTable.SelectionOfFieldElementsDirectoryMethod(), null, handleDirectory_Click);
            }
            else if (constructor == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Primary) 
                || constructor == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Primary100))
            {
                ctm.Items.Add(StringTable.AddRecordMethod(), null, createRow_Click);
                ctm.Items.Add(StringTable.EditRecordMethod(), null, editRow_Click);
                ctm.Items.Add(StringTable.SelectionOfFieldElementsDirectoryMethod(), null, handleDirectory_Click);
            }
            else if (constructor == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Partner))
            {
                ctm.Items.Add(StringTable.OpenRecordMethod(), null, createRow_Click);
                ctm.Items.Add(StringTable.StopUseMethod(), null, setNoActive_Click);
            }

            // Added after the kind-specific items, so it is always last. It runs Perform with
            // SortKind.Amount, which IsValidTableData passes without checks and LogAction does not
            // record.
            if (constructor != RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Manufacturer))
            {
                ctm.Items.Add(StringTable.TableViewSaveMethod(), null, saveTableSettings_Click);
            }
        }

        /// <summary>
        /// The order is fixed: permission check, Refreshed, validation, logging, then ShowCard. As
        /// a result, no log entry is written for an action that failed validation.
        /// </summary>
        public void Perform(SortKind action)
        {
            if (mainModel.CurrentSettings().CanEdit(mainModel.ActiveForm()))
            {
                Refreshed?.Invoke();

                if (IsValidTableData(action))
                {
                    LogAction(action);
                    mainModel.CurrentSettings().ShowCard(mainModel.SessionId(), mainModel.TenantId(), mainModel.UserId(), (int)action, mainModel.ActiveForm());
                }
            }
        }

        /// <summary>
        /// Uses the same edit-permission gate as Perform but skips validation and logging, and
        /// opens the table settings instead of a card.
        /// </summary>
        public void Refresh()
        {
            if (mainModel.CurrentSettings().CanEdit(mainModel.ActiveForm()))
            {
                Refreshed?.Invoke();

                mainModel.CurrentSettings().ShowTableSettings(mainModel.ActiveForm());
            }
        }

        /// <summary>
        /// Only Default and DefaultReversed are checked; every other action returns true at once.
        /// Example: editing (DefaultReversed) with two rows of which one is active gives 2 &gt; 1,
        /// which is valid. With a single active row, 1 &gt; 1 fails and the edit warning is shown.
        /// </summary>
        private bool IsValidTableData(SortKind action)
        {
            if (action != SortKind.Default && action != SortKind.DefaultReversed)
            {
                return true;
            }

            // Creating (Default) also needs an active row when the user id equals the Primary,
            // Secondary or Region guid. For other users, any row in the table is enough.
            bool needsActiveRow = action == SortKind.Default
                && (mainModel.UserId() == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Primary)
                    || mainModel.UserId() == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Secondary)
                    || mainModel.UserId() == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Region));

            bool isEdit = action == SortKind.DefaultReversed || action == SortKind.DateReversed;

            bool hasActiveRows = HasActiveRows();

            bool isValidTable;
            // With an active row present, an edit needs more than one row; otherwise one row is
            // enough.
            if (isEdit && HasActiveRows())
            {
                isValidTable = mainModel.CurrentMode().MainTable.Count > 1;
            }
            else
            {
                isValidTable = mainModel.CurrentMode().MainTable.Count > 0;
            }

            // A table-size failure is reported first, with a separate message for edits.
            if (!isValidTable)
            {
                if (isEdit)
                {
                    MessageDisplay.ShowWarning(mainModel.ActiveForm(), StringTable.SelectionOfFieldElementsAbsenceForEdit());
                }
                else
                {
                    MessageDisplay.ShowWarning(mainModel.ActiveForm(), StringTable.SelectionOfFieldElementsAbsence());
                }

                return false;
            }

            // Reached only when the table has rows, so this warning means none of them is a
            // non-deleted row with IsActive set.
            if (needsActiveRow && !hasActiveRows)
            {
                MessageDisplay.ShowWarning(mainModel.ActiveForm(), StringTable.SelectionOfFieldElementsAbsence());

                return false;
            }

            return true;
        }

        /// <summary>
        /// Returns true on the first row that is not deleted and has IsActive true; an empty table
        /// returns false. RowState is tested first because ADO.NET throws when a column of a
        /// Deleted row is read. IsActiveNull is tested before IsActive because a typed DataSet
        /// accessor throws on a null value.
        /// </summary>
        private bool HasActiveRows()
        {
            foreach (AccountSet.AccountEntry row in mainModel.CurrentMode().MainTable.Rows)
            {
                if (row.RowState != DataRowState.Deleted && !row.IsActiveNull() && row.IsActive)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Writes events through ControlPersonCache for the tenant on the session's connection.
        /// Creation is always logged, plus a partner event for Partner or Recipient users, and
        /// editing is always logged. Directory selection is logged only for Region or
        /// Primary/Primary100 users, and stopping use only for Partner users. Date, DateReversed
        /// and Amount write nothing.
        /// </summary>
        private void LogAction(SortKind action)
        {
            switch (action)
            {
                case SortKind.Default:
                    ControlPersonCache.Instance().ProcessByKey(mainModel.Connection(), mainModel.TenantId(), DocumentCode.RecordCreated, null);
                    if (mainModel.UserId() == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Partner)
                        || mainModel.UserId() == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Recipient))
                    {
                        ControlPersonCache.Instance().ProcessByKey(mainModel.Connection(), mainModel.TenantId(), DocumentCode.PartnerRecordCreated, null);
                    }
                    break;
                case SortKind.DefaultReversed:
                    ControlPersonCache.Instance().ProcessByKey(mainModel.Connection(), mainModel.TenantId(), DocumentCode.RecordEdited, null);
                    break;
                case SortKind.NameReversed:
                    if (mainModel.UserId() == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Region))
                    {
                        ControlPersonCache.Instance().ProcessByKey(mainModel.Connection(), mainModel.TenantId(), DocumentCode.RegionDirectoryOpened, null);
                    }
                    else if (mainModel.UserId() == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Primary)
                        || mainModel.UserId() == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Primary100))
                    {
                        ControlPersonCache.Instance().ProcessByKey(mainModel.Connection(), mainModel.TenantId(), DocumentCode.PrimaryDirectoryOpened, null);
                    }
                    break;
                case SortKind.Name:
                    if (mainModel.UserId() == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Partner))
                    {
                        ControlPersonCache.Instance().ProcessByKey(mainModel.Connection(), mainModel.TenantId(), DocumentCode.PartnerRecordStopped, null);
                    }
                    break;
            }
        }

        /// <summary>
        /// Each handler ignores its sender and arguments and maps one menu item to a fixed action.
        /// The meaning of an item is therefore set by this mapping together with BuildMenu.
        /// </summary>
        private void createRow_Click(object sender, EventArgs e)
        {
            Perform(SortKind.Default);
        }

        private void editRow_Click(object sender, EventArgs e)
        {
            Perform(SortKind.DefaultReversed);
        }

        private void refresh_Click(object sender, EventArgs e)
        {
            Refresh();
        }

        private void setNoActive_Click(object sender, EventArgs e)
        {
            Perform(SortKind.Name);
        }

        private void handleDirectory_Click(object sender, EventArgs e)
        {
            Perform(SortKind.NameReversed);
        }

        private void date_Click(object sender, EventArgs e)
        {
            Perform(SortKind.Date);
        }

        private void dateReversed_Click(object sender, EventArgs e)
        {
            Perform(SortKind.DateReversed);
        }

        private void saveTableSettings_Click(object sender, EventArgs e)
        {
            Perform(SortKind.Amount);
        }
    }
}
