/*
 * Builds readable text about records in the session's main table, combining directory contact data
 * with the table row, for use in system log messages. Callers either set SelectedIds and call
 * DescribeSelected, or call DescribeAccounts to describe every row in the main table. Both go
 * through CreateForIdsList, which numbers each description when there is more than one id.
 * CreateForIdsList in turn calls CreateForId, which assembles the fields of one record. Null is
 * returned whenever there is nothing to describe.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using App.Resources;
using CreditorRegistry;

namespace App.Audit
{
    /// <summary>
    /// Содержит функциональность по генерации записи с описанием основных полей таблицы для передачи
    /// в сообщения системного журнала (SystemLog).
    /// </summary>
    class RecordDescriber
    {
        private IDocumentSession mainModel;
        private IEnumerable<Guid> selectedIds;

        /// <summary>
        /// Write-only from outside. The given sequence is kept as it is, so a lazy sequence is
        /// enumerated several times on each DescribeSelected call.
        /// </summary>
        public IEnumerable<Guid> SelectedIds
        {
            private get { return selectedIds; }
            set { selectedIds = value; }
        }

        public RecordDescriber(IDocumentSession model)
        {
            mainModel = model;
        }

        public string DescribeSelected()
        {
            if (SelectedIds != null && SelectedIds.Any())
            {
                IEnumerable<Guid> ids = SelectedIds;

                return CreateForIdsList(ids);
            }

            return null;
        }

        /// <summary>
        /// Checks each link of session, current mode and main table for null before reading ids,
        /// and returns null for an empty table. The id projection is lazy and is enumerated again
        /// inside CreateForIdsList.
        /// </summary>
        public string DescribeAccounts()
        {
            if (mainModel != null 
                && mainModel.CurrentMode() != null
                && mainModel.CurrentMode().MainTable != null
                && mainModel.CurrentMode().MainTable.Count > 0)
            {
                IEnumerable<Guid> ids = mainModel.CurrentMode().MainTable.Select(r => r.KeyId);

                return CreateForIdsList(ids);
            }

            return null;
        }

        /// <summary>
        /// A single id gives its description with no header, and that description may be null. For
        /// several ids, each block gets a numbered header from PersonCardRecord starting at 1, with
        /// one blank line between blocks. An id without a description still gets its header,
        /// because appending a null string adds nothing.
        /// </summary>
        private string CreateForIdsList(IEnumerable<Guid> ids)
        {
            int idsCount = ids != null ? ids.Count() : 0;

            if (idsCount == 0)
            {
                return null;
            }

            if (idsCount > 1)
            {
                int num = 1;

                StringBuilder sb = new StringBuilder();
                foreach (Guid id in ids)
                {
                    if (num > 1)
                    {
                        sb.AppendLine().AppendLine();
                    }

                    sb.AppendFormat(StringTable.PersonCardRecord(), num);

                    sb.Append(CreateForId(id));

                    num++;
                }

                return sb.ToString();
            }

            Guid personId = ids.First();

            return CreateForId(personId);
        }

        /// <summary>
        /// Returns null when the session is missing, when the id has no main-table row, or when the
        /// row's KeyPersonDirectory has no contact in the selection table.
        /// </summary>
        private string CreateForId(Guid personId)
        {
            if (mainModel == null)
            {
                return null;
            }

            AccountSet.AccountEntry selectedPersonGroup = null;
            if (mainModel.CurrentMode() != null && mainModel.CurrentMode().MainTable != null)
            {
                selectedPersonGroup = mainModel.CurrentMode().MainTable.FirstOrDefault(r => r.KeyId == personId);
            }

            BankContactCollection.ContactRow selectedPersonFromDirectory = null;
            if (selectedPersonGroup != null && mainModel.Selection() != null && mainModel.Selection().Table != null)
            {
                selectedPersonFromDirectory = mainModel.Selection().Table.FirstOrDefault(r => r.KeyId == selectedPersonGroup.KeyPersonDirectory);
            }

            // When the contact is not deleted and its CorrectPerson points to a different contact,
            // that contact is looked up as well. Example: contact A with CorrectPerson B shows B's
            // full name first and A's as the original, while the other identity fields still come
            // from A.
            BankContactCollection.ContactRow selectedPersonFromDirectory2 = null;
            if (selectedPersonFromDirectory != null && !selectedPersonFromDirectory.IsDeleted() && selectedPersonFromDirectory.CorrectPerson != selectedPersonFromDirectory.KeyId)
            {
                selectedPersonFromDirectory2 = mainModel.Selection().Table.FirstOrDefault(r => r.KeyId == selectedPersonFromDirectory.CorrectPerson);
            }

            if (selectedPersonGroup == null || selectedPersonFromDirectory == null)
            {
                return null;
            }

            var infoItems = new List<string>();

            if (selectedPersonFromDirectory2 != null)
            {
                infoItems.Add(StringTable.FullNameLabel() + selectedPersonFromDirectory2.FullName);
                infoItems.Add(StringTable.OriginalFullNameLabel() + selectedPersonFromDirectory.FullName);
            }
            else
            {
                infoItems.Add(StringTable.FullNameLabel() + selectedPersonFromDirectory.FullName);
            }

            // Each identity field is added only when it has text, so absent values leave no empty
            // label.
            if (!string.IsNullOrEmpty(selectedPersonFromDirectory.INN))
            {
                infoItems.Add(StringTable.InnLabel() + selectedPersonFromDirectory.INN);
            }
            if (!string.IsNullOrEmpty(selectedPersonFromDirectory.SNILS))
            {
                infoItems.Add(StringTable.SnilsLabel() + selectedPersonFromDirectory.SNILS);
            }
            if (!string.IsNullOrEmpty(selectedPersonFromDirectory.PassSeria))
            {
                infoItems.Add(StringTable.PassportSeriesLabel() + selectedPersonFromDirectory.PassSeria);
            }
            if (!string.IsNullOrEmpty(selectedPersonFromDirectory.PassNumber))
            {
                infoItems.Add(StringTable.PassportNumberLabel() + selectedPersonFromDirectory.PassNumber);
            }
            if (!string.IsNullOrEmpty(selectedPersonGroup.Name))
            {
                infoItems.Add(StringTable.TaxGroupLabel() + selectedPersonGroup.Name);
            }
            if (!selectedPersonGroup.BornYearIsEmpty())
            {
                infoItems.Add(StringTable.BirthYearLabel() + selectedPersonGroup.BornYear.ToString(StringTable.ShortDateFormat()));
            }
            // At most one registration line is added. It is the OkpoCode when RegistrationOrg is
            // set, otherwise RegistrationBySign when IsFizLico is set; both are formatted with the
            // ShortDateFormat string.
            if (selectedPersonGroup.RegistrationOrg && !selectedPersonGroup.OkpoCodeIsEmpty())
            {
                infoItems.Add(StringTable.OkpoLabel() + selectedPersonGroup.OkpoCode.ToString(StringTable.ShortDateFormat()));
            }
            else if (selectedPersonGroup.IsFizLico && !selectedPersonGroup.RegistrationBySignIsEmpty())
            {
                infoItems.Add(StringTable.OwnerRegistryLabel() + selectedPersonGroup.RegistrationBySign.ToString(StringTable.ShortDateFormat()));
            }

            // Segments 1 to 3 each get their own text, while a null or any other value gets the
            // default text, so this item is always present.
            if (!selectedPersonGroup.IsSegmentKppNull() && selectedPersonGroup.SegmentKpp == 1)
            {
                infoItems.Add(StringTable.SegmentKpp1Text());
            }
            else if (!selectedPersonGroup.IsSegmentKppNull() && selectedPersonGroup.SegmentKpp == 2)
            {
                infoItems.Add(StringTable.SegmentKpp2Text());
            }
            else if (!selectedPersonGroup.IsSegmentKppNull() && selectedPersonGroup.SegmentKpp == 3)
            {
                infoItems.Add(StringTable.SegmentKpp3Text());
            }
            else
            {
                infoItems.Add(StringTable.SegmentDefaultText());
            }

            // Items are joined with the separator from StringTable.LocalText487.
            return string.Join(StringTable.LocalText487(), infoItems);
        }
    }
}
