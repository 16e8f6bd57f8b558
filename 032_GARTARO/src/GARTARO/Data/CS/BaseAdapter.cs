/*
 * Abstract base whose subclasses each supply their data as one DataTable.
 */
using System.Data;

namespace GARTARO.Data.CS
{
    public abstract class BaseAdapter
    {
        public abstract DataTable GetTable();
    }
}
