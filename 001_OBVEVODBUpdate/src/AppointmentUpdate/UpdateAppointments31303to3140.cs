using System.Data;
using log4net;

namespace OBVEVO.DBUpdate.AppointmentUpdate
{
    /// <summary>
    /// Update step 3.130.3 to 3.140 (run again for 3.140.1) of the planning tasks: a task gets an
    /// end (appointment_end_date), and a task entered before has its start as its end, as
    /// UpdateAppointmentsAssigneeAndHistories32300 later does for tasks still without one. Tasks
    /// that have an end keep it, so the second run changes nothing.
    /// </summary>
    public class UpdateAppointments31303to3140
    {
        private readonly ILog _log = LogManager.GetLogger(typeof(UpdateAppointments31303to3140));

        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            _log.InfoFormat("Start update appointments {0}", "3.130.3 -- 3.140");
            int count = StepCommands.Execute(connection, updateTrans,
                "UPDATE Appointments SET appointment_end_date = appointment_date WHERE appointment_end_date IS NULL");
            _log.InfoFormat("Задачам задано окончание: {0}", count);
        }
    }
}
