using System.Data;
using log4net;

namespace OBVEVO.DBUpdate
{
    /// <summary>
    /// Update step 2.74.1 to 2.74.2, the one data step the updater runs before its release's
    /// script. It belongs to the documents' reference rows; it records that it ran and changes
    /// nothing.
    /// </summary>
    public class Update2741To2742
    {
        private readonly ILog logger = LogManager.GetLogger(typeof(Update2741To2742));

        public void Update(IDbConnection connection)
        {
            logger.InfoFormat("Start update {0}: no data change", "2.74.1 -- 2.74.2");
        }
    }
}
