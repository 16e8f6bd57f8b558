/*
 * Loads a debtor's main bank account, together with the bank's details and the receiver's name and
 * INN, in one joined query. The row is mapped by the reader extension GetAccountRequisitesInfo.
 * The query runs on the inherited _conn, and its text first passes through
 * _dbParamExtension.FixCommandText. Every failure, including a mapping error, reaches the caller
 * as a PacketRequestDAOException.
 */
using GARTARO.PacketRequest.Data.Interfaces;
using OBVEVO.Domain.PacketRequest;
using System;
using System.Data;
using GARTARO.DBHelpers;

namespace GARTARO.PacketRequest.Data
{
    public class BankPacketRequestDAO: UnionPacketRequestDAO, IDebtorAccountDAO<AccountRequisitesInfo>
    {
        public BankPacketRequestDAO(IDbConnection conn) : base(conn)
        {}

        /// <summary>
        /// Получить основной счет должника
        /// </summary>
        public AccountRequisitesInfo GetMainAccountByDebtorId(Guid debtorId)
        {
            // The bank's details sit in the general Contact columns and are aliased to the names
            // the mapper switches on: lastname as title, shortname as stitle, firstname as bik,
            // middlename as correspond_account and inn as bank_inn. Only active accounts with
            // account_type 1 qualify, and TOP 1 keeps a single row.
            const string sql = "SELECT TOP 1 DA.*, C.lastname as title, C.shortname as stitle, C.firstname as bik, C.middlename as correspond_account, C.inn as bank_inn, " +
                                "D.fullname as receiver_name, D.inn as receiver_inn " +
                                "FROM (DeptorAccount DA INNER JOIN Contact C ON C.contact_id = DA.account_contact_id) " +
                                "INNER JOIN Deptor as D ON D.deptor_id = DA.deptor_id " +
                                "WHERE DA.is_active AND DA.account_type = 1 AND DA.deptor_id = @debtor_id";

            using (var cmd = _conn.CreateCommand())
            {
                try
                {
                    cmd.CommandText = _dbParamExtension.FixCommandText(sql);
                    cmd.AddParameterWithValue("@debtor_id", DbType.Guid, debtorId, _dbParamExtension);

                    AccountRequisitesInfo requisites = null;

                    using (var reader = cmd.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            requisites = reader.GetAccountRequisitesInfo();
                            if (requisites == null)
                                return null;

                            // If the bank's short title came back NULL or empty (the mapper turns
                            // NULL into ""), the full title is copied into it, so ShortTitle is
                            // filled whenever Title is.
                            if (String.IsNullOrEmpty((requisites.BankInfo as OrganizationInfo)?.ShortTitle))
                                (requisites.BankInfo as OrganizationInfo).ShortTitle =
                                    (requisites.BankInfo as OrganizationInfo)?.Title;
                        }
                    }

                    // Stays null when no account row matched.
                    return requisites;
                }
                catch (Exception exc)
                {
                    throw new PacketRequestDAOException("Ошибка при получении основного счета должника. ", exc);
                }
            }
        }
    }
}
