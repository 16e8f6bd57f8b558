using System;
using System.Collections.Generic;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using OBVEVO.Data.BO;

namespace App.Procedures
{
    /// <summary>
    /// The report on the procedure's actions (Отчет_по_мероприятиям): each action with a written
    /// report (ActionStatus.document_body) done by the report date, in the order the data layer
    /// returns them.
    /// </summary>
    internal class MeasureReportData
    {
        public static ОтчетПоМероприятию[] Collect(Guid manProcId, DateTime dateReport)
        {
            var result = new List<ОтчетПоМероприятию>();
            foreach (var action in ActionStatusBO.GetByProcedure(manProcId, null).ActionStatus)
            {
                // Actions without a report text are skipped; an action with no done date is kept
                // with an empty date, one done after the report date is left out.
                if (!action.Isdocument_bodyNull() && action.document_body.Trim() != string.Empty)
                {
                    if (action.Isdone_dateNull() || !(action.done_date > dateReport))
                    {
                        result.Add(new ОтчетПоМероприятию
                        {
                            Дата_Мероприятия = action.Isdone_dateNull() ? string.Empty : action.done_date.ToShortDateString(),
                            Отчет = action.document_body
                        });
                    }
                }
            }
            return result.ToArray();
        }
    }
}
