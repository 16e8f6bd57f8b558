/*
 * Marks one account per procedure as the main account. All accounts are loaded once and split by
 * manproc_id. For each procedure a main account is chosen by how closely its name matches
 * "основной", and its is_main flag is set through a direct UPDATE on the supplied connection.
 */
namespace OBVEVO.DBUpdate
{
    #region

    using System;
    using System.Data;
    using System.Linq;

    using log4net;

    using OBVEVO.Data;
    using OBVEVO.Data.BO;

    #endregion

    /// <summary>
    /// Обновление признака основого счёта после создания нового таблицы AccountProcedure.
    /// </summary>
    public class Update394To3941
    {
        /// <summary>
        /// The logger.
        /// </summary>
        private readonly ILog _logger = LogManager.GetLogger(typeof(Update394To3941));

        /// <summary>
        /// Обновление признака основого счёта.
        /// </summary>
        /// <param name="connection">IDbConnection</param>
        public void Update(IDbConnection connection)
        {
            _logger.InfoFormat("Start update json verson {0}", "3.94 -- 3.94.1");
            UpdateAccounts(connection);
        }

        /// <summary>
        /// Обновление признака основного счёта.
        /// </summary>
        /// <param name="d">IDbConnection</param>
        private void UpdateAccounts(IDbConnection d)
        {
            var Accounts = AccountBO.GetAllForSearch();
            // Each distinct manproc_id comes from the loaded rows, so every filtered group below
            // has at least one account.
            var manProcId = Accounts.Account.Select(x => x.manproc_id).Distinct();

            foreach (var manProcIdItem in manProcId)
            {
                var filteredAccounts = Accounts.Account.AsEnumerable().Where(x => x.manproc_id == manProcIdItem).ToList();

                // The checks run from best to weakest match on the lower-cased name: the exact
                // word, then containing the whole word, then containing the stem, and finally the
                // first account. For example, a name like "Основной счёт" is chosen at the second
                // step.
                var mainAccount = filteredAccounts.Where(x => x.account_name.ToLower() == "основной").ToList().FirstOrDefault()
                                  ??
                                  filteredAccounts.Where(x => x.account_name.ToLower().Contains("основной")).ToList().FirstOrDefault()
                                  ??
                                  filteredAccounts.Where(x => x.account_name.ToLower().Contains("основн")).ToList().FirstOrDefault()
                                  ??
                                  filteredAccounts.FirstOrDefault();

                if (mainAccount != null) UpdateAccount(mainAccount.account_id, d);
            }
        }

        /// <summary>
        /// Обновляет присзнак основного счета.
        /// </summary>
        /// <param name="accountId">Идентификатор счета.</param>
        /// <param name="d">IDbConnection</param>
        private static void UpdateAccount(Guid accountId, IDbConnection d)
        {
            // Only the chosen account is set to TRUE; is_main on the other accounts of the
            // procedure is left as it is.
            var sqlCommand = @"UPDATE Account SET is_main = TRUE WHERE account_id = @account_id";

            var dbCommand = d.CreateCommand();
            dbCommand.CommandText = sqlCommand;
            dbCommand.AddWithValue("@account_id", accountId);
            dbCommand.ExecuteNonQuery();
        }
    }
}
