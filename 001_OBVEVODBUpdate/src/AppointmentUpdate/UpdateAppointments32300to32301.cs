using System;
using System.Data;
using log4net;
using OBVEVO.Data;

namespace OBVEVO.DBUpdate.AppointmentUpdate
{
    /// <summary>
    /// Update step 3.230.0 to 3.230.1 of the planning tasks, after
    /// UpdateAppointmentsAssigneeAndHistories32300: a task that step left without an author (no
    /// manager user was found for it) gets the program's manager user in the editions for one
    /// manager, and its assignee follows the author. In the edition for several users
    /// (isProPlus) such tasks stay unassigned, since no single user owns them.
    /// </summary>
    public class UpdateAppointments32300to32301
    {
        private readonly ILog _log = LogManager.GetLogger(typeof(UpdateAppointments32300to32301));
        private readonly bool _isProPlus;

        public UpdateAppointments32300to32301(bool isProPlus)
        {
            _isProPlus = isProPlus;
        }

        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            _log.InfoFormat("Start update appointments {0}", "3.230.0 -- 3.230.1");
            if (_isProPlus)
                return;
            DataTable users = StepCommands.Select(connection, updateTrans,
                "SELECT user_id FROM UserList WHERE manager_id IS NOT NULL ORDER BY login");
            if (users.Rows.Count == 0)
                return;
            Guid userId = (Guid)users.Rows[0]["user_id"];
            int count = StepCommands.Execute(connection, updateTrans,
                "UPDATE Appointments SET author_id = @author_id, assignee_id = @assignee_id WHERE author_id IS NULL OR author_id = @empty",
                "@author_id", userId, "@assignee_id", userId, "@empty", Guid.Empty);
            _log.InfoFormat("Задач без автора назначено пользователю {0}: {1}", userId, count);
        }
    }
}
