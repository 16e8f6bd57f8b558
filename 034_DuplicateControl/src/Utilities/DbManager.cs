/*
 * Holds a static database service reference that the commands share.
 */
using SELRERA.BLL;

namespace DuplicateControl.Utilities
{
    public static class DbManager
    {
        public static DbServiceManager DbService { get; set; }
    }
}
