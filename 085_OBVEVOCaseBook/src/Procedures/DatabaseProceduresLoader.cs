/*
 * Builds Procedure records for one manager from that manager's procedure rows in the local
 * database, attaching each debtor's tax number from a lookup of all debtors. Each kept row goes
 * through CreateProcedureFromDatabaseInfo, which sets InAma to true and copies procedure_start
 * only when it is present.
 */
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Common;
using System.Collections.Generic;
using System;

namespace OBVEVO.CaseBook.Procedures
{
	public class DatabaseProceduresLoader
	{
        public List<Procedure> GetProcedures(Data.ManagerDS.ManagerRow managerRow)
        {
			var mps = ManagerProcedureBO.GetByManagerId(managerRow.manager_id);
			if (mps.ManagerProcedure.Count == 0)
				return new List<Procedure>();
			
			var innByDbtrid = DeptorBO.GetAllDebtorInns();

			var res = new List<Procedure>();
			foreach (ManagerProcedureDS.ManagerProcedureRow item in mps.ManagerProcedure)
			{
				var innDebt = string.Empty;
				// When the debtor is missing from the lookup, TryGetValue leaves innDebt null, and
				// such a row still passes the filter below.
				innByDbtrid.TryGetValue(item.deptor_id, out innDebt);

				var managerName = StringUtils.ShortName(managerRow.firstname, managerRow.middlename, managerRow.lastname);
				managerName = managerName.Trim();
				var managerInn = string.Empty;
				if (!managerRow.IsinnNull())
					managerInn = managerRow.inn; 
				// Rows without a verdict_id, which becomes the case number, and rows whose debtor
				// tax number is the nine-zero string are skipped.
				if (innDebt != "000000000" && !item.Isverdict_idNull())
				{					
					var proc = CreateProcedureFromDatabaseInfo(item, managerName, managerInn, innDebt);
					res.Add(proc);
				}
					
					
			}
			return res;

		}

		private Procedure CreateProcedureFromDatabaseInfo(ManagerProcedureDS.ManagerProcedureRow item, string managerName, string managerInn, string innDebt)
		{
			var att = new Procedure()
			{
				IsActive = !item.closed,
				ManagerName = managerName,
				ManagerInn = managerInn,
				DebtorName = item.d_name,
				Inn = innDebt,
				CaseNumber = item.verdict_id,
				InAma = true,
				ProcedureTypeId = item.procedure_id
			};				
			if (!item.Isprocedure_startNull())
			{
				att.RegistrationDate = item.procedure_start;
			}

			return att;
		}

	}

}
