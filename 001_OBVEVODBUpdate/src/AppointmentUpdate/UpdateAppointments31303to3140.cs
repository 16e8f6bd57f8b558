using System.Data;
using log4net;

namespace OBVEVO.DBUpdate.AppointmentUpdate
{
    /// <summary>
    /// Update step 3.130.3 to 3.140 (and 3.140.1) of the planning tasks. What it changed in the
    /// tasks is not in the sources, so it records that it ran and changes nothing.
    /// </summary>
    public class UpdateAppointments31303to3140
    {
        private readonly ILog _log = LogManager.GetLogger(typeof(UpdateAppointments31303to3140));

        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            _log.InfoFormat("Start update appointments {0}: no data change", "3.130.3 -- 3.140");
        }
    }
}
