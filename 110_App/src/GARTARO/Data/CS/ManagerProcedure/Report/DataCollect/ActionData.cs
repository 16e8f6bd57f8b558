/*
 * Collects report entries for one manager procedure's actions, keeping those with non-blank B text
 * that either have G() true or fall on or before the report date.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using AppointmentSync;

namespace GARTARO.Data.CS.ManagerProcedure.Report.DataCollect
{
    internal class ActionData
    {
        public static ОтчетПоМероприятию[] Collect(Guid manProcId, DateTime dateReport)
        {
            List<ОтчетПоМероприятию> result = new List<ОтчетПоМероприятию>();
            var actions = ActionRepository.FindActionsByProcessOn(manProcId, null);
            foreach (var action in actions.A)
            {
                // An action is dropped when E() is true or its B text is empty or whitespace only.
                if (!action.E() && action.B.Trim() != string.Empty)
                {
                    // When G() is true, the date check is skipped and the entry gets an empty
                    // date.
                    if (action.G() || !(action.C > dateReport))
                    {
                        result.Add(
                            new ОтчетПоМероприятию
                            {
                                Дата_Мероприятия = action.G() ? string.Empty : action.C.ToShortDateString(),
                                Отчет = action.B
                            }
                        );
                    }
                }
            }
            return result.ToArray();
        }
    }
}
