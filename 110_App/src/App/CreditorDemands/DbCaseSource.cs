/*
 * Builds CaseRecord objects for one manager from procedures stored in the local database, joining
 * each procedure to a debtor value by DebtorId. Records from here are marked archived, and their
 * type and start date come from the procedure row.
 */
using System;
using System.Collections.Generic;
using AmaCore;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using DataSync;

namespace App.CreditorDemands
{
    public class DbCaseSource
    {
        public List<CaseRecord> GetCases(ManagerDataSet.ManagerRow manager)
        {
            var procedures = ProcedureService.LoadDetailed(manager.Column01, null);

            if (procedures.ManagerProcedures.Count == 0)
                return new List<CaseRecord>();

            var debtorValues = DebtorRepository.GetDebtorNameMap();
            var cases = new List<CaseRecord>();

            foreach (ManagerProcedureDataSet.ManagerProcedureRow procedure in procedures.ManagerProcedures)
            {
                var debtorInn = string.Empty;
                // TryGetValue sets debtorInn to null when DebtorId has no entry in the map.
                debtorValues.TryGetValue(procedure.DebtorId, out debtorInn);
                var searchName = TextUtils.FormatNameInitials(manager.Column02, manager.Column04, manager.Column03);
                searchName = searchName.Trim();
                var searchValue = string.Empty;

                if (!manager.IsColumn30Null())
                    searchValue = manager.Column30;

                // Skips procedures whose debtor value equals the LocalText566 string-table entry,
                // as well as those the row marks as excluded.
                if (debtorInn != StringTable.LocalText566() && !procedure.IsExcluded())
                {
                    cases.Add(CreateCaseRecord(procedure, searchName, searchValue, debtorInn));
                }
            }

            return cases;
        }

        private CaseRecord CreateCaseRecord(ManagerProcedureDataSet.ManagerProcedureRow procedure, string searchName, string searchValue, string debtorInn)
        {
            var caseRecord = new CaseRecord();
            // IsActive is the inverse of FlagValue1. Assigning TypeId also resolves TypeName
            // through CaseRecord's GUID lookup.
            caseRecord.IsActive = !procedure.FlagValue1;
            caseRecord.SearchName = searchName;
            caseRecord.SearchValue = searchValue;
            caseRecord.DebtorName = procedure.DebtorName;
            caseRecord.DebtorInn = debtorInn;
            caseRecord.CaseNumber = procedure.CaseNumber;
            caseRecord.IsArchived = true;
            caseRecord.TypeId = procedure.ProcedureTypeId;

            // Typed row accessors throw on a database null, so DateValue1 is read only after the
            // null check; otherwise StartDate stays null.
            if (!procedure.IsDateValue1Null())
                caseRecord.StartDate = procedure.DateValue1;

            return caseRecord;
        }

    }
}
