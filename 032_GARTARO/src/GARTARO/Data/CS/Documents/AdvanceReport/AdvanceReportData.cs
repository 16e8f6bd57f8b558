/*
 * Builds the advance report model for one manager procedure from the procedure, its debtor and
 * manager, plus a total taken from the accounting rows.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using static OBVEVO.Data.InternalDS;
using static OBVEVO.Data.ManagerProcedureDS;
using static OBVEVO.Data.DeptorDS;
using static OBVEVO.Data.ManagerDS;

namespace GARTARO.Data.CS.Documents.AdvanceReport
{
	public class AdvanceReportData
	{
		public static AdvanceReportModel GetReportData(
			Guid manProcId,
			List<AccountingSummaryRow> rowList,
			DateTime advanceDate)
		{
			var result = new AdvanceReportModel();

			// Takes the first row of each lookup; the debtor and manager ids come from the
			// procedure row.
			var managerprocedure = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure[0];
			var debtor = DeptorBO.GetById(managerprocedure.deptor_id).Deptor[0];
			var manager = ManagerBO.GetById(managerprocedure.manager_id).Manager[0];

			result.ShortManagerName = StringUtils.ShortName(
							manager.firstname,
							manager.middlename,
							manager.lastname);

			result.AdvanceReportDate = advanceDate;

			// Rows with a null amount are skipped and the sign is dropped, e.g. amounts -100, -50
			// and null give 150.
			result.Sum = Math.Abs(rowList
				.Where(e => !e.IsamountNull())
				.Sum(q => q.amount));

			result.DebtorName = debtor.fullname;
			result.ProcedureType = DBCommon.GetProcedureType(managerprocedure.procedure_id);
			result.OKPO = string.Empty;

			// OKPO stays empty unless IsPhysical is false.
			if (!result.IsPhysical)
				result.OKPO = debtor.okpo;

			return result;
		}
	}
}
