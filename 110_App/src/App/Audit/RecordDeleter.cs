/*
 * Deletes one or more records from the session's main table after permission, dependency and
 * confirmation checks, saving through EntryRepository. Delete dispatches by count. A single id
 * takes a per-record path with a segment check, a reference-count check, an audit entry and an
 * error message taken from the exception. Several ids take a batch path that splits the selection
 * into rows found in the tenant's reference counts and rows that are not, deletes only the latter,
 * and explains the split in the confirmation. Both paths call RejectChanges on the current mode
 * when saving fails and return true only after a successful save.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using GARTARO.Domain;
using AmaCore;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;
using log4net;
using OBVEVO.Domain.Logs;

namespace App.Audit
{
    /// <summary>
    /// Содержит функциональность по выполнению операции удаления записей
    /// </summary>
    class RecordDeleter
    {
        /// <summary>
        /// Shared logger for lookup and save failures on both paths.
        /// </summary>
        private static ILog m_log = LogManager.GetLogger(typeof(RecordDeleter));

        private IDocumentSession mainModel;

        public RecordDeleter(IDocumentSession model)
        {
            mainModel = model;
        }

        /// <summary>
        /// Основной метод. Вызывается внешним кодом
        /// </summary>
        public bool Delete(IList<Guid> selectedRows)
        {
            if (selectedRows == null || selectedRows.Count == 0)
            {
                return false;
            }

            if (!mainModel.CurrentSettings().CanDelete(mainModel.ActiveForm()))
            {
                return false;
            }

            if (selectedRows.Count == 1)
            {
                return ExecuteForOneId(selectedRows.First());
            }

            return ExecuteForIdsList(selectedRows);
        }

        /// <summary>
        /// Вариант выполнения для одной записи в таблице
        /// </summary>
        private bool ExecuteForOneId(Guid personId)
        {
            string messageSelected = StringTable.DeletedPersonMessage();

            AccountSet.AccountEntry selectedPerson = null;
            // Can be null if the id is not in the main table; nothing is deleted then.
            selectedPerson = mainModel.CurrentMode().MainTable.FirstOrDefault(r => r.KeyId == personId);
            if (selectedPerson == null)
            {
                return false;
            }

            if (!CheckOtherRecordsOfSameKind(messageSelected, selectedPerson))
            {
                return false;
            }

            if (AccountRepository2.LoadByOwnerGuid(personId, null).Totals.ReferenceCount > 0)
            {
                MessageDisplay.ShowInformation(mainModel.ActiveForm(), StringTable.DeletedReferencedMessageNeedUnconfirm());
                return false;
            }

            // The question text depends on IsReadOnly, which selects between the
            // only-non-referenced and the all-non-referenced wording.
            if (!MessageDisplay.ConfirmYesNo(mainModel.ActiveForm(), string.Format(StringTable.DeleteRecordQuestion(), mainModel.IsReadOnly() ? StringTable.RemoveOnlyNonReferenced() : StringTable.RemoveAllNonReferenced())))
            {
                return false;
            }

            // Records the row as it stands before deletion, with no new value. The entry is
            // written before the save is attempted.
            AuditWriter.WriteAudit(
                mainModel.SessionId(),
                mainModel.CurrentSettings().KeyId(),
                ActionType.DeleteRecord,
                selectedPerson,
                (AccountSet.AccountEntry)null
            );

            try
            {
                // Delete only marks the row, and SaveEntries persists the whole current mode. On
                // failure, RejectChanges restores the row along with any other pending change in
                // that mode.
                selectedPerson.Delete();

                EntryRepository.SaveEntries(mainModel.CurrentMode());

                return true;
            }
            catch (Exception ex)
            {
                m_log.Error(StringTable.DeletePersonError(), ex);
                MessageDisplay.ShowWarning(mainModel.ActiveForm(), ex.Message);

                mainModel.CurrentMode().RejectChanges();
            }

            return false;
        }

        /// <summary>
        /// Проверка наличия других записей того же вида
        /// </summary>
        private bool CheckOtherRecordsOfSameKind(string message, AccountSet.AccountEntry selectedPerson)
        {
            if (selectedPerson.SegmentKpp == 2 || selectedPerson.SegmentKpp == 3)
            {
                AccountingGroupsEnum group = AccountingGroupsEnum.Makings;
                if (selectedPerson.SegmentKpp == 3)
                {
                    group = AccountingGroupsEnum.Mortgage;
                }

                AccountDataSet.AccountRow account = AccountRepository.LoadAccountDataByGroup(mainModel.SessionId(), group, null).Accounts.FirstOrDefault();

                if (account != null
                    && AccountRepository2.HasRows(account.AccountId)
                    && mainModel.CurrentMode().MainTable
                        .Where(r => r.KeyId != selectedPerson.KeyId && r.SegmentKpp == selectedPerson.SegmentKpp)
                        .ToList().Count == 0)
                {
                    MessageDisplay.ShowInformation(
                        mainModel.ActiveForm(),
                        string.Format(message, selectedPerson.SegmentKpp == 2 ? StringTable.MakingsGroupName() : StringTable.MortgageGroupName())
                    );
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Вариант выполнения для нескольких записей в таблице
        /// </summary>
        private bool ExecuteForIdsList(IList<Guid> selectedRows)
        {
            Dictionary<Guid, int> referencedIdsList = null;
            try
            {
                referencedIdsList = mainModel.Store().GetReferenceCounts(mainModel.TenantId());
            }
            catch (Exception ex)
            {
                m_log.Error(StringTable.PersonCheckingUseError(), ex);
                MessageDisplay.ShowWarning(mainModel.ActiveForm(), StringTable.PersonCheckingUseError());

                return false;
            }

            IList<AccountSet.AccountEntry> groupingListRows = mainModel.CurrentMode().MainTable
                .Where(r => selectedRows.Contains(r.KeyId))
                .ToList();

            if (!groupingListRows.Any())
            {
                return false;
            }

            // A row counts as referenced when its key is present in the dictionary, whatever count
            // that key maps to.
            IList<AccountSet.AccountEntry> removeRowsList = groupingListRows
                .Where(r => referencedIdsList.ContainsKey(r.KeyId))
                .ToList();
            // Walks backwards so that RemoveAt does not shift the indexes still to be visited.
            // Afterwards groupingListRows holds only the rows that will be deleted.
            for (int i = groupingListRows.Count() - 1; i >= 0; i--)
            {
                if (removeRowsList.Contains(groupingListRows[i]))
                {
                    groupingListRows.RemoveAt(i);
                }
            }

            // There are three outcomes. If every selected row is referenced, a warning is shown
            // and nothing is deleted. If none is referenced, a plain confirmation is asked. A mix
            // asks one confirmation that lists the rows that will stay; for example, 5 selected
            // with 2 referenced deletes 3 and lists the 2 by code and name.
            if (groupingListRows.Count() == 0 && removeRowsList.Count() > 0)
            {
                MessageDisplay.ShowWarning(mainModel.ActiveForm(), this.HelpMessageDeleteReferenced(removeRowsList.Count()));

                return false;
            }

            if (groupingListRows.Count() > 0 && removeRowsList.Count() == 0)
            {
                if (!MessageDisplay.ConfirmYesNo(mainModel.ActiveForm(), this.HelpMessageDelete(groupingListRows.Count())))
                {
                    return false;
                }
            }
            else
            {
                string infoDeleted = this.HelpMessageDelete(groupingListRows.Count());
                string infoDeleteReferenced = this.HelpMessageDeleteReferenced(removeRowsList);

                var sb = new StringBuilder();
                sb.AppendLine(infoDeleted).AppendLine();
                sb.Append(infoDeleteReferenced);

                if (!MessageDisplay.ConfirmYesNo(mainModel.ActiveForm(), sb.ToString()))
                {
                    return false;
                }
            }

            // All rows are marked first and saved in one call, so a failed save rejects every
            // deletion in the batch.
            foreach (var item in groupingListRows)
            {
                item.Delete();
            }

            try
            {
                EntryRepository.SaveEntries(mainModel.CurrentMode());

                return true;
            }
            catch (Exception ex)
            {
                m_log.Error(StringTable.DeletePersonsError(), ex);
                MessageDisplay.ShowWarning(mainModel.ActiveForm(), StringTable.DeletePersonsError());

                mainModel.CurrentMode().RejectChanges();

                return false;
            }
        }

        /// <summary>
        /// Отчет для записей, которые НЕ будут удалены
        /// </summary>
        private string HelpMessageDeleteReferenced(int removerCount)
        {
            var sb = new StringBuilder();

            sb.AppendFormat(
                StringTable.DeletedReferencedMessage(),
                removerCount
            );
            sb.AppendFormat(
                StringTable.DeletedReferencedMessage2(),
                TextUtils.SelectPluralForm(
                    removerCount,
                    StringTable.RecordCountCase1(),
                    StringTable.ReferencedRecordCountCase2(),
                    StringTable.ReferencedRecordCountCase2()
                )
            );
            sb.AppendFormat(
                StringTable.DeletedReferencedMessage3(),
                TextUtils.SelectPluralForm(
                    removerCount,
                    StringTable.CountMessage3Case1(),
                    StringTable.CountMessage3Case2(),
                    StringTable.CountMessage3Case3()
                )
            );
            sb.Append(StringTable.DeletedReferencedMessageEnd());

            return sb.ToString();
        }

        /// <summary>
        /// Отчет для записей которые удаляются
        /// </summary>
        private string HelpMessageDelete(int delCount)
        {
            var sb = new StringBuilder();

            sb.AppendFormat(
                StringTable.DeleteCountMessage1(),
                TextUtils.SelectPluralForm(
                    delCount,
                    StringTable.RecordCountCase1(),
                    StringTable.DeletedRecordCountCase2(),
                    StringTable.DeletedRecordCountCase2()
                )
            );
            sb.AppendFormat(
                StringTable.DeleteCountMessage2(),
                delCount
            );
            sb.AppendFormat(
                StringTable.DeleteCountMessage3(),
                TextUtils.SelectPluralForm(
                    delCount,
                    StringTable.CountMessage3Case1(),
                    StringTable.CountMessage3Case2(),
                    StringTable.CountMessage3Case3()
                )
            );
            sb.Append(StringTable.ConfirmChangesQuestion());
            sb.AppendFormat(
                StringTable.DeleteModeMessage(),
                mainModel.IsReadOnly() ? StringTable.RemoveOnlyNonReferenced() : StringTable.RemoveAllNonReferenced()
            );

            return sb.ToString();
        }

        /// <summary>
        /// Отчет для записей, которые НЕ будут удалены
        /// </summary>
        private string HelpMessageDeleteReferenced(IEnumerable<AccountSet.AccountEntry> removeRows)
        {
            var sb = new StringBuilder();

            sb.Append(StringTable.PersonNotRemoved());
            sb.Append(StringTable.PersonNotRemovedDetails());
            sb.AppendLine(StringTable.PersonNotRemovedInCase());
            sb.AppendLine(StringTable.PersonNotRemovedList());

            foreach (AccountSet.AccountEntry row in removeRows)
            {
                sb.AppendFormat(StringTable.PersonItemTemplate(), row.Code, row.Name)
                    .AppendLine();
            }

            return sb.ToString();
        }
    }
}
