/*
 * Builds a manager's procedure list from the local database. It reads the manager's procedure rows
 * and looks up each debtor's INN in one dictionary of all debtor INNs. Only rows that pass a
 * filter are mapped to Procedure objects, which are marked InAma and take IsActive from the row's
 * closed flag.
 */
using System;
using System.Collections.Generic;
using OBVEVO.Data;
using OBVEVO.Common;

namespace OBVEVO.DataExchange.Procedures
{
    public class DatabaseProceduresLoader
    {
        public List<Procedure> GetProcedures(ManagerDS.ManagerRow managerRow)
        {
            ManagerProcedureDS managerProceduresDS = OBVEVO.Data.BO.ManagerProcedureBO.GetByManagerId(managerRow.manager_id);
            // With no procedure rows it returns at once, before the debtor INN table is loaded.
            if (managerProceduresDS.ManagerProcedure.Count == 0)
                return new List<Procedure>();

            var debtorInns = OBVEVO.Data.BO.DeptorBO.GetAllDebtorInns();

            List<Procedure> result = new List<Procedure>();

            foreach (ManagerProcedureDS.ManagerProcedureRow row in managerProceduresDS.ManagerProcedure)
            {
                string debtorInn = string.Empty;
                // The result of TryGetValue is ignored. An unknown debtor leaves debtorInn at
                // whatever the lookup writes to its out argument, which for a standard dictionary
                // is null rather than the empty string set above.
                debtorInns.TryGetValue(row.deptor_id, out debtorInn);

                string managerName = StringUtils.ShortName(managerRow.firstname, managerRow.middlename, managerRow.lastname);
                managerName = managerName.Trim();
                string managerInn = string.Empty;
                if (!managerRow.IsinnNull())
                    managerInn = managerRow.inn;

                // A row is kept only when it has a verdict_id, because that value becomes the
                // CaseNumber. Both operands of & are evaluated, but both are plain checks, so the
                // result is the same as with &&.
                if (debtorInn != "000000000" & !row.Isverdict_idNull()) // Заплатка для стандартного должника
                    result.Add(GetProcedureFromDataRow(row, managerName, managerInn, debtorInn));
            }

            return result;
        }

        private Procedure GetProcedureFromDataRow(ManagerProcedureDS.ManagerProcedureRow row, string managerName, string managerInn, string debtorInn)
        {
            Procedure proc = new Procedure
            {
                IsActive = !row.closed,
                ManagerName = managerName,
                ManagerInn = managerInn,
                DebtorName = row.d_name,
                Inn = debtorInn,
                CaseNumber = row.verdict_id,
                InAma = true,
                ProcedureTypeId = row.procedure_id
            };

            // If procedure_start is null, RegistrationDate keeps the value that Procedure gives it
            // by default.
            if (!row.Isprocedure_startNull())
            {
                proc.RegistrationDate = row.procedure_start;
            }
            return proc;
        }
    }
}
