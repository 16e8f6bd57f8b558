using System.Data;
using log4net;

namespace OBVEVO.DBUpdate.ContactUpdate
{
    /// <summary>
    /// Update step 3.99.1 of the contacts (courts' addresses); it records that it ran and changes
    /// nothing.
    /// </summary>
    public class ContactUpdate
    {
        private readonly ILog log = LogManager.GetLogger(typeof(ContactUpdate));

        public void Update(IDbConnection connection)
        {
            log.InfoFormat("Start update contacts {0}: no data change", "3.99.0 -- 3.99.1");
        }
    }
}
