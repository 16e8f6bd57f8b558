using System;
using System.Data;
using System.Text.RegularExpressions;
using log4net;
using OBVEVO.Data;

namespace OBVEVO.DBUpdate.DebtorUpdate
{
    /// <summary>
    /// Update step to 4.400 of the debtors' names (Deptor.name, fullname): line breaks that came
    /// in with pasted names become single spaces, so a name stands on one line in the lists,
    /// documents and requests.
    /// </summary>
    public static class DebtorNameNewLineTo4400
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(DebtorNameNewLineTo4400));

        public static void UpdateDebtorNameNewLineTo4400(Version version, IDbConnection connection, IDbTransaction transaction)
        {
            if (!(version.Major == 4 && version.Minor == 400 && version.Build < 0))
                return;
            log.InfoFormat("Start update debtor names {0}", "4.300.1 -- 4.400");
            try
            {
                DataTable debtors = StepCommands.Select(connection, transaction,
                    "SELECT deptor_id, name, fullname FROM Deptor WHERE name LIKE @cr OR name LIKE @lf OR fullname LIKE @cr OR fullname LIKE @lf",
                    "@cr", "%\r%", "@lf", "%\n%");
                foreach (DataRow debtor in debtors.Rows)
                    StepCommands.Execute(connection, transaction, "UPDATE Deptor SET name = @name, fullname = @fullname WHERE deptor_id = @deptor_id",
                        "@name", OneLine(debtor["name"]), "@fullname", OneLine(debtor["fullname"]), "@deptor_id", debtor["deptor_id"]);
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при обновлении наименований должников", ex);
            }
        }

        /// <summary>The text with each run of line breaks (and the spaces around it) as one space; null stays null.</summary>
        internal static object OneLine(object value)
        {
            return value is string text ? Regex.Replace(text, @"\s*[\r\n]+\s*", " ").Trim() : value;
        }
    }
}
