/*
 * Select takes the list by ref, so an implementation may replace the caller's ArrayList outright.
 */
using System.Collections;

namespace App.Import2
{
    public interface ISelectionHandler
    {
        void Select(ITypeProvider provider, ref ArrayList VList);
    }
}
