using System;

namespace PersonalPropertyReports {

    /// <summary>
    /// Exception из DAO для уровня DL
    /// </summary>
    internal class DaoException : Exception {
        /// <summary>
        /// Keeps the original exception as InnerException so the database error stays visible.
        /// </summary>
        internal DaoException(string error, Exception inner) : base(error, inner) {
        }
    }
}
