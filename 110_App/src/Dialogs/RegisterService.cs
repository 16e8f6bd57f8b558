/*
 * Static operations on the publication register: opening MassiveRegisterForm, building entries
 * from a printed incoming row, reading pages of entries and writing entries through
 * RecordRepository. Paging depends on the provider of DbConnectionManager.Connection. For OLE DB
 * all entries are loaded and sliced in memory, for PostgreSQL the repository returns the page, and
 * any other provider throws. Each result carries the page, all matching entries and the procedure
 * summaries.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using App.Data4;
using App.DocumentScanning;
using App.Forms;
using CreditorRegistry;

namespace Dialogs
{
    /// <summary>
    /// Работа с реестром публикаций.
    /// </summary>
    public class RegisterService
    {
        public static void OpenRegisterDialog(IDocumentPrinter aPrinter, Guid aMainTag, IWin32Window aOwner = null)
        {
            MassiveRegisterForm doc = new MassiveRegisterForm(aPrinter, aMainTag);
            doc.ShowDialog(aOwner);
        }

        public static RegisterEntry BuildRecord(IncomingMailDataSet.IncomingMailRow aBo, Guid aMessageId)
        {
            // Debtor and procedure names come from the procedure summary of aMessageId, and
            // Appointment and ItemId from the printed row. The Id is fresh, and callers may
            // overwrite it to update an existing row.
            ProcedureSummary summary = RecordRepository.GetAccountLinkById(aMessageId);
            return new RegisterEntry()
            {
                Id = Guid.NewGuid(),
                Appointment = aBo.C,
                Date = DateTime.Now,
                DebtorName = summary.DebtorName,
                ProcedureName = summary.ShortName,
                ItemId = aBo.A,
                ManprocId = aMessageId
            };
        }

        public static ProcedureRegisters GetPage(int iPageNumber, int aLimit = 10)
        {
            if (DatabaseHelpers.IsOleDb(DbConnectionManager.Connection))
            {
                // Pages are zero-based: page 2 with limit 10 skips 20 entries and returns entries
                // 21 to 30, newest first by Date.
                int iOffset = iPageNumber * aLimit;
                List<RegisterEntry> __CaMessages = RecordRepository.GetProfiles().OrderByDescending(ca => ca.Date).ToList();
                List<RegisterEntry> pageMessages = __CaMessages.Skip(iOffset).Take(aLimit).ToList();
                List<ProcedureSummary> procedures = RecordRepository.GetAccountLinks();
                return new ProcedureRegisters() { CurrentRegisters = pageMessages, Procedures = procedures, AllRegisters = __CaMessages };
            }
            else if (DatabaseHelpers.IsPostgres(DbConnectionManager.Connection))
            {
                // Paging and ordering are left to the repository; AllRegisters is not sorted here.
                List<RegisterEntry> pageMessages = RecordRepository.GetProfilePage(iPageNumber, aLimit);
                List<RegisterEntry> _CaMessages = RecordRepository.GetProfiles();
                List<ProcedureSummary> procedures = RecordRepository.GetAccountLinks();
                return new ProcedureRegisters() { CurrentRegisters = pageMessages, Procedures = procedures, AllRegisters = _CaMessages };
            }
            else
            {
                throw new System.Exception("Не корректная БД");
            }
        }

        public static ProcedureRegisters GetFilteredPage(int iPageNumber, string sNumber, string sName, int aLimit = 10)
        {
            if (DatabaseHelpers.IsOleDb(DbConnectionManager.Connection))
            {
                int iSkip = iPageNumber * aLimit;
                List<RegisterEntry> result = new List<RegisterEntry>();
                List<RegisterEntry> _CaMessages = RecordRepository.GetProfiles();
                // With both terms, the name term narrows both the procedure-name and the
                // debtor-name match.
                if (!string.IsNullOrEmpty(sNumber) && !string.IsNullOrEmpty(sName))
                {
                    // An entry matches when sNumber occurs, ignoring case, in ProcedureName or
                    // DebtorName, and sName occurs, with exact case, in Appointment.
                    result = _CaMessages.Where(testTag => (testTag.ProcedureName.ToLower().Contains(sNumber.ToLower())
                    || testTag.DebtorName.ToLower().Contains(sNumber.ToLower()))
                    && testTag.Appointment.Contains(sName)).ToList();
                }
                else if (!string.IsNullOrEmpty(sNumber))
                {
                    // Only sNumber given: ProcedureName is compared with exact case, DebtorName
                    // ignoring case.
                    result = _CaMessages.Where(testTag => testTag.ProcedureName.Contains(sNumber)
                    || testTag.DebtorName.ToLower().Contains(sNumber.ToLower())).ToList();
                }
                else if (!string.IsNullOrEmpty(sName))
                {
                    result = _CaMessages.Where(testTag => testTag.Appointment.Contains(sName)).ToList();
                }
                // With neither term, result stays empty, so the page and AllRegisters are empty.
                // The filtered list is not sorted before paging.
                List<RegisterEntry> pageMessages = result.Skip(iSkip).Take(aLimit).ToList();
                List<ProcedureSummary> procedures = RecordRepository.GetAccountLinks();
                return new ProcedureRegisters() { CurrentRegisters = pageMessages, Procedures = procedures, AllRegisters = result };
            }
            else if (DatabaseHelpers.IsPostgres(DbConnectionManager.Connection))
            {
                // Filtering and paging are done by the repository from the same two terms.
                List<RegisterEntry> pageMessages = RecordRepository.SearchProfilesPage(iPageNumber, sNumber, sName, aLimit);
                List<RegisterEntry> _CaMessages = RecordRepository.SearchProfiles(sNumber, sName);
                List<ProcedureSummary> procedures = RecordRepository.GetAccountLinks();
                return new ProcedureRegisters() { CurrentRegisters = pageMessages, Procedures = procedures, AllRegisters = _CaMessages };
            }
            else
            {
                throw new System.Exception("Не корректная БД");
            }
        }

        public static void DeleteRecordById(Guid aId)
        {
            // The second argument is passed as null here and in the two writers below.
            RecordRepository.DeleteProfile(aId, null);
        }

        public static void DeleteRecord(RegisterEntry aProps)
        {
            // Hands the entry to the repository's InsertProfile; ShowErrorMessage uses this to
            // store a new entry.
            RecordRepository.InsertProfile(aProps, null);
        }

        public static void UpdateRecord(RegisterEntry aProps)
        {
            RecordRepository.UpdateProfile(aProps, null);
        }
    }
}
