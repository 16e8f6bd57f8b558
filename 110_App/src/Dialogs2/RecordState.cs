/*
 * COM-visible record states: clean, dirty or deleted, numbered 0 to 2.
 */
using System.Runtime.InteropServices;

namespace Dialogs2
{
    [ComVisible(true)]
    public enum RecordState
    {
        Clean = 0,
        Dirty = 1,
        Deleted = 2,
    }
}
