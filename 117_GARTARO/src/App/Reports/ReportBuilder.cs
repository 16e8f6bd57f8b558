/*
 * Collects the action-status rows of a procedure into ОтчетПоМероприятию entries, each carrying
 * the row's document body and its done date as short text. One overload fetches the rows by
 * procedure identifier, and the other reads them from an already loaded buffer. Both apply the
 * same filter and mapping, so for the same rows and reportDate they give the same entries in the
 * same order.
 */
using System;
using System.Collections.Generic;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using GARTARO.ReportPreviewPersonal.Report.Models;
using GARTARO.ReportPreviewPersonal.Models;

namespace App.Reports
{
	internal class ReportBuilder
	{
		public static ОтчетПоМероприятию[] LoadReports(Guid procedureId, DateTime reportDate)
		{
			var result = new List<ОтчетПоМероприятию>();
			var actionStatus = ActionStatusBO.GetByProcedure(procedureId, null).ActionStatus;
			foreach (var actionStatusRow in actionStatus)
			{
				// Rows whose body is null, empty or only whitespace give no entry.
				if (!actionStatusRow.Isdocument_bodyNull() && actionStatusRow.document_body.Trim() !=  string.Empty)
				{
                    // Rows done after reportDate are left out. A row with no done date is always
                    // kept, with an empty date string.
                    if (!actionStatusRow.Isdone_dateNull() && actionStatusRow.done_date > reportDate)
                    {
                        continue;
                    }
					// The date is formatted with ToShortDateString, so its text follows the
					// current culture.
					result.Add(new ОтчетПоМероприятию()
					{
						Дата_Мероприятия = actionStatusRow.Isdone_dateNull() ? string.Empty : actionStatusRow.done_date.ToShortDateString(),
						Отчет = actionStatusRow.document_body
					});
				}
			}
			return result.ToArray();
		}

		public static ОтчетПоМероприятию[] LoadReports(ManagerReportPreviewDataBuffer bufferData, DateTime reportDate)
		{
			var result = new List<ОтчетПоМероприятию>();
			var actionStatus = bufferData.ActionStatusDS.ActionStatus;
			foreach (var actionStatusRow in actionStatus)
			{
				if (!actionStatusRow.Isdocument_bodyNull() && actionStatusRow.document_body.Trim() != string.Empty)
				{
					// Same cutoff as the other overload: the comparison is strict, so a row done
					// after reportDate is dropped and one done exactly at reportDate is kept.
					if (!actionStatusRow.Isdone_dateNull() && actionStatusRow.done_date > reportDate)
					{
						continue;
					}
					result.Add(new ОтчетПоМероприятию()
					{
						Дата_Мероприятия = actionStatusRow.Isdone_dateNull() ? string.Empty : actionStatusRow.done_date.ToShortDateString(),
						Отчет = actionStatusRow.document_body
					});
				}
			}
			return result.ToArray();
		}
	}
}
