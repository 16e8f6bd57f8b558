/*
 * Single method, GetProcessedCount, that returns a non-generic IList.
 */
using System.Collections;

namespace App.Import2
{
    public interface IListProvider
    {
        IList GetProcessedCount();
    }
}
