/*
 * Builds appointment items for a manager procedure from a list of actions, using the separately
 * supplied status rows for the planned date. For each action with a zero deadline or no from_date,
 * it finds an open status row for the same action and procedure, passes that row's planned date to
 * AppointmentBO.CalculateAppointmentDateByAction, and emits an item only when the result is not
 * the empty-date marker. Items come back in the order of the selected actions, and nothing is
 * written to storage here.
 */
using GARTARO.Domain;
using log4net;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using System;
using System.Collections.Generic;
using System.Linq;

namespace OBVEVO.DBUpdate.AppointmentUpdate
{
    internal class ActionAppointmentCreator
    {
        /// <summary>
        /// Numeric value stored in AppointmentItem.Type for every item built by this class.
        /// </summary>
        private enum AppointmentType
        {
            Action = 1
        }

        private readonly ILog _log = LogManager.GetLogger(typeof(ActionAppointmentCreator));

        /// <summary>
        /// Returns an empty list when no action qualifies; at most one item is produced per action,
        /// and the passed-in lists are only read.
        /// </summary>
        internal List<AppointmentItem> CreateAppointmentByAction(ManagerProcedureDS.ManagerProcedureRow source, List<ActionDS.ActionRow> selectedActions, List<ActionStatus> rows)
        {
            var appointmentActions = new List<AppointmentItem>();

            foreach (ActionDS.ActionRow actionsRow in selectedActions)
            {
                ActionStatus query = null;

                // Actions that have a non-zero deadline and a from_date skip this branch and yield
                // no item.
                if ((actionsRow.deadline == 0) || actionsRow.Isfrom_dateNull())
                {
                    // A status row matches only if it is for this action and procedure, is not
                    // done, and its planned date is not the 1 January 1900 marker.
                    int count = rows.Where( s => s.ActionID == actionsRow.action_id && s.ManProcID == source.manproc_id && !IsEmptyDate(s.PlannedDate) && !s.IsDone).Count();
                    if( count > 0 )
                    {
                        // When several status rows match, the first one in list order supplies the
                        // planned date.
                        query = rows.FirstOrDefault( s => s.ActionID == actionsRow.action_id && s.ManProcID == source.manproc_id && !IsEmptyDate(s.PlannedDate) && !s.IsDone);
                        _log.DebugFormat("Создание задачи для мероприятия, у которого дата задана вручную.ActionID: {0}, ManProcID: {1}",actionsRow.action_id, query.ManProcID);
                    }
                    else
                    {
                        continue;
                    }
                    DateTime appointmentDate; 

                   if( query != null)
                    {
                        appointmentDate = AppointmentBO.CalculateAppointmentDateByAction(source, actionsRow, query.PlannedDate);
                    }
                    else
                    {
                        appointmentDate = AppointmentBO.CalculateAppointmentDateByAction(source, actionsRow, DateTime.MinValue);
                    }

                    // The calculated date is checked against the same 1 January 1900 marker; such
                    // an action is logged at debug level and skipped.
                    if(IsEmptyDate(appointmentDate))
                    {
                       _log.DebugFormat("Не удалось расчитать дату задачи по мероприятию. ActionID: {0}, ManProcID: {1}",actionsRow.action_id, source.manproc_id);
                       continue;
                    }
                    // AuthorID stays Guid.Empty and Priority stays 0, while the action's own
                    // priority goes into Tag and RefID links the item back to its action.
                    var appointment = new AppointmentItem
                                          {
                                              AuthorID = Guid.Empty,
                                              Description = actionsRow.recommendations,
                                              ShortDescription = actionsRow.name,
                                              ManProcID = source.manproc_id,
                                              DebtorID = source.deptor_id,
                                              Notes = string.Empty,
                                              LawText = actionsRow.description,
                                              Done = false,
                                              Type = (int)AppointmentType.Action,
                                              Debtor = source.d_name,
                                              RefID = actionsRow.action_id,
                                              Tag = actionsRow.priority,
                                              Priority = 0,
                                              AppointmentDate = appointmentDate,
                                              Casenumber = source.verdict_id
                                          };
                    appointmentActions.Add(appointment);
                }
            }

            return appointmentActions;
        }

        /// <summary>
        /// True only for exactly midnight on 1 January 1900; DateTime.Compare compares ticks, so
        /// any time of day on that date counts as a real date.
        /// </summary>
        static private bool IsEmptyDate(DateTime aDate)
        {
            DateTime bDate = new DateTime(1900, 1, 1);
            if (DateTime.Compare(aDate, bDate) == 0)
                return true;

            return false;
        }
    }
}
