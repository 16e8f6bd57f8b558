using System.Data;
using log4net;

namespace OBVEVO.DBUpdate.AppointmentUpdate
{
    /// <summary>
    /// Update step 3.99.2 to 3.99.3 of the planning tasks; it records that it ran and changes
    /// nothing.
    /// </summary>
    public class UpdateAppointments3992to3993
    {
        private readonly ILog _log = LogManager.GetLogger(typeof(UpdateAppointments3992to3993));

        public void Update(IDbConnection connection)
        {
            _log.InfoFormat("Start update appointments {0}: no data change", "3.99.2 -- 3.99.3");
        }
    }
}
