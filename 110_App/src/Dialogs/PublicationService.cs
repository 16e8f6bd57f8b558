/*
 * Static helpers around a procedure's publication details. They load a PublicationRecord with
 * display adjustments, choose its newspaper in a search dialog, save booking details through
 * ProcedureService and write an audit entry. Each method works on its argument or the repository,
 * and none keeps state.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using App.Audit;
using App.Resources;
using App.Search;
using CreditorRegistry;
using DataSync;
using Dialogs2;
using PersonalPropertyReports;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.Logs;

namespace Dialogs
{
    /// <summary>
    /// Работа с реквизитами публикации.
    /// </summary>
    public class PublicationService
    {
        /// <summary>
        /// загружает реквизиты публикации по id
        /// </summary>
        public static PublicationRecord GetPublication(Guid aFindId)
        {
            // Null when nothing is found; the adjustments below run only on a loaded record.
            PublicationRecord publication = RecordRepository.GetAddressById(aFindId);
            if (publication != null)
            {
                string procedureName = publication.ProcedureName;
                // For three procedure names from StringTable, the debtor name is declined into the
                // genitive case, with the gender flag passed inverted as !sex.
                if (procedureName.Equals(StringTable.atv()) || procedureName.Equals(StringTable.CachedString956()) || procedureName.Equals(StringTable.CachedString955()))
                {
                    string debtorName = publication.DebtorName;
                    bool sex = publication.Sex;
                    publication.DebtorName = TitleDeclensionFormatter.A(debtorName, Padezh.Genitive, !sex);
                }
                // A loaded record without a newspaper gets a default title and id from
                // StringTable, so callers never see Guid.Empty there.
                if (publication.NewspaperId == Guid.Empty)
                {
                    publication.NewspaperTitle = StringTable.ClU();
                    publication.NewspaperId = Guid.Parse(StringTable.Clu());
                }
            }
            return publication;
        }

        /// <summary>
        /// выбирает издание публикации
        /// </summary>
        public static PublicationRecord EditPublication(PublicationRecord aProps, IWin32Window aOwner = null)
        {
            // The search dialog offers one source. On OK the first selected contact supplies the
            // newspaper id and a title, x when non-empty and otherwise h. The passed record itself
            // is changed and returned; on cancel it comes back untouched.
            ListSource[] sources = new ListSource[] { SourceCatalog.Source14 };
            SearchForm searchForm = new SearchForm(new ColumnSpec(StringTable.ClV(), sources, RecordState.Clean));
            if (searchForm.ShowDialog(aOwner) == DialogResult.OK)
            {
                PublicationRecord result = aProps;
                BankContactCollection.ContactRow contact = searchForm.CurrentPresenter.A(true).Cast<BankContactCollection.ContactRow>().FirstOrDefault();
                result.NewspaperId = contact.A;
                result.NewspaperTitle = string.IsNullOrEmpty(contact.x) ? contact.h : contact.x;
                return result;
            }
            return aProps;
        }

        /// <summary>
        /// Builds a new register entry with a fresh id, the current time and a fixed Appointment
        /// text.
        /// </summary>
        public static RegisterEntry CreateRecord(PublicationRecord aProps)
        {
            return new RegisterEntry()
            {
                Id = Guid.NewGuid(),
                Date = DateTime.Now,
                DebtorName = aProps.DebtorName,
                ProcedureName = aProps.ShortName,
                Appointment = StringTable.Clv(),
                ManprocId = aProps.ManprocId
            };
        }

        public static void SavePublication(PublicationRecord aProps, Guid aMainTag = default(Guid))
        {
            DateTime? publicationDate;
            // An unset PublicationDate, the DateTime default, is passed on as no date rather than
            // the year-one value.
            if (aProps.PublicationDate == default(DateTime))
            {
                publicationDate = null;
            }
            else
            {
                publicationDate = aProps.PublicationDate;
            }
            ProcedureService.UpdateBookingDetails(aProps.ManprocId, aProps.NewspaperNumber, aProps.PublicationNumber, publicationDate, aProps.NewspaperId, null);
        }

        public static void LogPublicationEdit(Guid aManprocId, Guid aUserId = default(Guid), ManagerProcedureDataSet.ManagerProcedureRow aPrevious = null)
        {
            // Reloads the procedure's current row so the audit records it next to aPrevious, which
            // may be null.
            ManagerProcedureDataSet.ManagerProcedureRow current = ProcedureService.LoadByIdentifier(aManprocId).A[0];
            AuditWriter.WriteAudit(aManprocId, aUserId, ActionType.EditRecord, current, aPrevious);
        }
    }
}
