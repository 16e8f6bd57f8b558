/*
 * Tracks whether a debtor's Inn/Ogrn pair has changed since a control-person task was last saved
 * for a procedure. GetInnOgrnHash reduces the pair to an MD5 hex fingerprint. The save methods
 * store that fingerprint through DataExchangeDAO together with a task id, a load date, or both.
 * IsCurrentDebtorDataActual later recomputes the fingerprint from the current debtor data and
 * compares it with the stored one. All reads and writes are keyed by the procedure Guid, and the
 * three DAOs share the one connection passed to the constructor.
 */
using System;
using System.Data;
using System.Security.Cryptography;
using System.Text;

using GARTARO.Subsidiary.Data.DAO;
using GARTARO.Subsidiary.Data.Models;

namespace GARTARO.Subsidiary.Data.BO {
    public class MimelioControlPersonBO {

        private readonly IDbConnection _conn;
        private readonly DeptorDAO _debtorDAO;
        private readonly DataExchangeDAO _dataExchangeDAO;
        private readonly ManagerDAO _managerDAO;

        public MimelioControlPersonBO(IDbConnection conn) {
            _conn = conn;
            _debtorDAO = new DeptorDAO(_conn);
            _dataExchangeDAO = new DataExchangeDAO(_conn);
            _managerDAO = new ManagerDAO(_conn);
        }

        public ControlPersonTaskDataDB GetMimelioControlPersonSavedTaskData(Guid manprocId) {
            ControlPersonTaskDataDB data = null;

            data = _dataExchangeDAO.GetMimelioControlPersonSavedTaskData(manprocId);

            // A saved record counts as absent only when it has no hash, no load date and no task
            // id; any one of the three is enough for the record to be returned.
            if (string.IsNullOrEmpty(data.InnOgrnHash)) {
                if (!data.LoadDate.HasValue && !data.TaskId.HasValue) {
                    return null;
                }
            }

            return data;
        }

        public MimelioDebtorData GetMimelioDebtorData(Guid manprocId) {
            MimelioDebtorData res = null;
            res = _debtorDAO.GetDebtorInnOgrn(manprocId);

            // Returns null only when both Inn and Ogrn are empty; a single identifier is enough to
            // build a hash.
            if (!string.IsNullOrEmpty(res.Inn) || !string.IsNullOrEmpty(res.Ogrn)) {
                return res;
            }

            return null;
        }

        public bool IsCurrentDebtorDataActual(string lastHash, MimelioDebtorData debtorData) {
            return IsCurrentDebtorDataActual(lastHash, debtorData.Inn, debtorData.Ogrn);
        }

        public bool IsCurrentDebtorDataActual(string lastHash, string currentInn, string currentOgrn) {
            // This is an ordinal, case-sensitive comparison, so lastHash must be in the lowercase
            // hex form that GetInnOgrnHash produces; a null lastHash never matches.
            return GetInnOgrnHash(currentInn, currentOgrn) == lastHash;
        }

        public void SaveMimelioControlPersonSavedTaskData(Guid manprocId, uint taskId, string inn, string ogrn) {
            string hash = GetInnOgrnHash(inn, ogrn);
            _dataExchangeDAO.UpdateMimelioControlPersonInformation(taskId, hash, manprocId);
        }

        public void SaveMimelioControlPersonSavedTaskData(Guid manprocId, uint taskId, string inn, string ogrn, DateTime loadDate) {
            string hash = GetInnOgrnHash(inn, ogrn);
            _dataExchangeDAO.UpdateMimelioControlPersonInformation(taskId, hash, manprocId, loadDate);
        }

        /// <summary>
        /// Stores the hash and load date without a task id, through the DAO's separate update for
        /// the failed case.
        /// </summary>
        public void SaveMimelioControlPersonLoadDateIfFail(Guid manprocId, string inn, string ogrn, DateTime loadDate) {
            string hash = GetInnOgrnHash(inn, ogrn);
            _dataExchangeDAO.UpdateMimelioControlPersonLoadDateIfFail(hash, manprocId, loadDate);
        }

        public ControlPersonDocumentProcedureData GetMimelioDocumentProcedureData(Guid manprocId) {
            return _managerDAO.GetMimelioDocumentProcedureData(manprocId);
        }

        public void DeleteMimelioSavedTaskData(Guid manprocId) {
            _dataExchangeDAO.DeleteMimelioTaskData(manprocId);
        }

        private string GetInnOgrnHash(string inn, string ogrn) {
            MD5 md5Hash = MD5.Create();

            StringBuilder sb = new StringBuilder();
            // Example: inn "123" and ogrn "456" give the input "123_456"; a null part formats as
            // empty, so null and "" produce the same hash.
            string s = string.Format("{0}_{1}", inn, ogrn);

            byte[] data = Encoding.UTF8.GetBytes(s);

            // Each of the 16 MD5 bytes becomes two hex digits, giving a 32-character string.
            foreach (byte b in md5Hash.ComputeHash(data)) {
                sb.Append(b.ToString("x2").ToLower());
            }

            return sb.ToString();
        }
    }
}
