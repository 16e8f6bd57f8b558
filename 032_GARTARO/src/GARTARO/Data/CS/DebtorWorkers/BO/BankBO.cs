/*
 * Wraps the bank and worker data-access objects with the logic that sits above them. BankBO turns
 * a search term into LIKE patterns, uses ILIKE on Npgsql connections, and asks its BankDAO for
 * matches. WorkerBO builds a blank worker with default nested objects for a new form. Before each
 * create or update it fills both addresses' RegionId from their region names, then hands the
 * worker to its WorkerDAO.
 */
using GARTARO.Data.CS.DebtorWorkers.DAO;
using GARTARO.Data.CS.DebtorWorkers.Models;
using System;
using System.Collections.Generic;
using System.Data;

namespace GARTARO.Data.CS.DebtorWorkers.BO
{
    public class BankBO
    {
        BankDAO<Bank> bankDAO;
        IDbConnection _conn;

        public BankBO(IDbConnection dbConnection)
        {
            _conn = dbConnection;
            // The DAO is built over the same connection, which is also kept in _conn so FindByTerm
            // can test its provider.
            bankDAO = new BankDAO<Bank>(_conn);
        }


        public IEnumerable<Bank> FindByTerm(string term)
        {
            Dictionary<string, object> param = new Dictionary<string, object>();
            // The last name matches anywhere in the column ("%term%"), while INN, first name and
            // OGRN match only as a prefix ("term%"). For term "77" the patterns are "%77%" and
            // "77%". A null term concatenates as empty, giving "%%" and "%".
            param.Add("@term_lastname", "%" + term + "%");
            param.Add("@term_inn", term + "%");
            param.Add("@term_firstname", term + "%");
            param.Add("@term_ogrn", term + "%");
            // ILIKE is PostgreSQL's case-insensitive LIKE and is used only on an Npgsql
            // connection. Other providers get plain LIKE with the same four parameters and the
            // same 25 passed to GetWhere.
            if(Common.IsNpgsqlConnection(_conn))
                return bankDAO.GetWhere("lastname ILIKE @term_lastname OR inn ILIKE @term_inn OR firstname ILIKE @term_firstname OR ogrn ILIKE @term_ogrn", param, 25);
            else
                return bankDAO.GetWhere("lastname LIKE @term_lastname OR inn LIKE @term_inn OR firstname LIKE @term_firstname OR ogrn LIKE @term_ogrn", param, 25);
        }
    }

    public class WorkerBO
    {
        WorkerDAO<Worker> workerDAO;

        public WorkerBO(IDbConnection dbConnection)
        {
            workerDAO = new WorkerDAO<Worker>(dbConnection);
        }

        public Worker GetWorkerById(Guid workerId)
        {
            return workerDAO.GetById(workerId);
        }

        public Worker GetEmptyWorker(Guid debtorId)
        {
            return new Worker()
            {
                DebtorId = debtorId,
                DateOfOrder = (DateTime?)null,
                Sex = true,
                DateOfNotificate = (DateTime?)null,
                BankDetails = new NonStructedBankDetails(),
                CurrentAddress = new Address(),
                PostAddress = new Address(),
                Passport = new Passport()
                {
                    PassportId = Guid.Parse("0000012C-0000-0000-0000-000000000000"),
                    TypeName = "Паспорт гражданина РФ"
                },
                Communication = new Communication()
            };
        }

        public bool UpdateWorker(Worker worker)
        {
            // RegionId is recomputed from the Region text on every save, so an earlier id is
            // replaced. Both addresses must be non-null here.
            worker.CurrentAddress.RegionId = GetRegionCode(worker.CurrentAddress.Region);
            worker.PostAddress.RegionId = GetRegionCode(worker.PostAddress.Region);
            workerDAO.Update(worker, null);
            // Always reports true; a failure surfaces only as an exception from the DAO.
            return true;
        }

        public Worker CreateWorker(Worker worker)
        {
            worker.CurrentAddress.RegionId = GetRegionCode(worker.CurrentAddress.Region);
            worker.PostAddress.RegionId = GetRegionCode(worker.PostAddress.Region);
            // Returns the object the DAO gives back, not necessarily the argument.
            worker = workerDAO.Create(worker, null);
            return worker;
        }

        /// <summary>
        /// Parses the helper's string into an int: "77" gives 77, while null, empty or non-numeric
        /// text such as "7a" gives null.
        /// </summary>
        private int? GetRegionCode(string regionName)
        {
            string code = OBVEVO.Data.RegionAddressHelper.CodeByRegion(regionName, false);
            if (!string.IsNullOrEmpty(code))
            {
                int regCode = 0;
                if (int.TryParse(code, out regCode))
                    return regCode;
            }
            return null;
        }
    }
}
