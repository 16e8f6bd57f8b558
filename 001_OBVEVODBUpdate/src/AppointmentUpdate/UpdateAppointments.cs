using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using GARTARO.Domain;
using log4net;
using OBVEVO.Data;
using OBVEVO.Data.BO;

namespace OBVEVO.DBUpdate.AppointmentUpdate
{
    /// <summary>
    /// Update step of release 3.96, which brought the planning tasks: every procedure gets a task
    /// for each of its unfinished actions whose date was planned by hand (ActionAppointmentCreator
    /// picks them) among the actions of its procedure type and its own, unless the procedure already has a task for that action.
    /// </summary>
    public class UpdateAppointments
    {
        private readonly ILog _log = LogManager.GetLogger(typeof(UpdateAppointments));

        public void Update(IDbConnection connection)
        {
            _log.InfoFormat("Start update appointments {0}", "3.96");
            var creator = new ActionAppointmentCreator();
            ManagerProcedureDS procedures = ManagerProcedureBO.GetAll(connection);
            foreach (ManagerProcedureDS.ManagerProcedureRow procedure in procedures.ManagerProcedure)
            {
                var actions = new ActionDS();
                StepCommands.Fill(actions, "Action", connection, null,
                    "SELECT * FROM ActionList WHERE procedure_id = @procedure_id AND (manproc_id IS NULL OR manproc_id = @manproc_id)",
                    "@procedure_id", procedure.procedure_id, "@manproc_id", procedure.manproc_id);
                List<ActionStatus> statuses = StepCommands.Select(connection, null,
                        "SELECT action_id, planned_date, done_action FROM ActionStatus WHERE manproc_id = @manproc_id AND planned_date IS NOT NULL",
                        "@manproc_id", procedure.manproc_id).Rows.Cast<DataRow>()
                    .Select(s => new ActionStatus
                    {
                        ManProcID = procedure.manproc_id,
                        ActionID = (Guid)s["action_id"],
                        PlannedDate = (DateTime)s["planned_date"],
                        IsDone = !s.IsNull("done_action") && (bool)s["done_action"]
                    }).ToList();
                HashSet<Guid> existing = new HashSet<Guid>(StepCommands.Select(connection, null,
                        "SELECT ref_id FROM Appointments WHERE manproc_id = @manproc_id AND ref_id IS NOT NULL", "@manproc_id", procedure.manproc_id)
                    .Rows.Cast<DataRow>().Select(r => (Guid)r["ref_id"]));

                foreach (AppointmentItem item in creator.CreateAppointmentByAction(procedure, actions.Action.ToList(), statuses))
                {
                    if (!existing.Add(item.RefID))
                        continue;
                    StepCommands.Execute(connection, null,
                        "INSERT INTO Appointments (appointment_id, author_id, short_description, description, manproc_id, debtor_id, notes, law_text, " +
                        "done, type, debtor, ref_id, tag, priority, appointment_date, casenumber) VALUES (@appointment_id, @author_id, @short_description, " +
                        "@description, @manproc_id, @debtor_id, @notes, @law_text, @done, @type, @debtor, @ref_id, @tag, @priority, @appointment_date, @casenumber)",
                        "@appointment_id", Guid.NewGuid(), "@author_id", item.AuthorID, "@short_description", item.ShortDescription,
                        "@description", item.Description, "@manproc_id", item.ManProcID, "@debtor_id", item.DebtorID, "@notes", item.Notes,
                        "@law_text", item.LawText, "@done", item.Done, "@type", item.Type, "@debtor", item.Debtor, "@ref_id", item.RefID,
                        "@tag", item.Tag, "@priority", item.Priority, "@appointment_date", item.AppointmentDate, "@casenumber", item.Casenumber);
                }
            }
        }
    }
}
