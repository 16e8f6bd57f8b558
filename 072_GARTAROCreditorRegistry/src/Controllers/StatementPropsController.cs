/*
 * Backs the statement editing form: it holds the current statement and manproc id, delegates
 * loading and saving to StatementDataController, and opens dialogs through the bridge. A
 * connection is kept for the controller's lifetime only when the bridge supplies an MS Access
 * connection; otherwise each action opens and disposes its own. Usage statistics are sent once per
 * statement on save, and again whenever EFRSB or revocation data differ from the last snapshot
 * recorded in the tracking fields. CreateNewStatement clears those snapshots, so a new statement
 * starts its reporting afresh.
 */
using GARTARO.CreditorRegistry.Data.DAO;
using GARTARO.CreditorRegistry.Models;
using GARTARO.DBHelpers;
using GARTARO.EFRSB.DB.Models;
using Interop.Datamart;
using log4net;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.Windows.Forms;

namespace GARTARO.CreditorRegistry.Controllers
{
    public class StatementPropsController
    {
        /// <summary>
        /// Non-null only when the bridge's main connection is MS Access; otherwise actions run on
        /// short-lived configuration connections.
        /// </summary>
        private IDbConnection _conn;
        private IStatementPropsBridge _bridge;

        internal Guid CurrentManprocId { get; set; }
        public CreditorStatementInfo CreditorStatement { get; private set; }


        /// <summary>
        /// MD5 hex of the serialized EFRSB info last seen; GetEfrsbInfo seeds it only while it is
        /// empty, so the first load is the baseline for change detection.
        /// </summary>
        private string _lastEfrsbDemandDataHash;
        /// <summary>
        /// Holds the serialized revocation fields themselves, not a digest, and is compared as a
        /// whole string.
        /// </summary>
        private string _lastRevocationDataHash;
        /// <summary>
        /// Keeps the save statistic to one send until CreateNewStatement resets it.
        /// </summary>
        private bool _isCreditorStatementSaveStatisticsWereSent;



        public static StatementPropsController CreateByIdStatement(Guid idStatement, IStatementPropsBridge bridge)
        {
            // A null conn makes LoadStatementById open and dispose its own configuration
            // connection; a null result makes the constructor throw.
            return new StatementPropsController(StatementDataController.LoadStatementById(idStatement, null), bridge);
        }

        ILog _log = LogManager.GetLogger(typeof(StatementPropsController));

        public StatementPropsController(CreditorStatementInfo CreditorStatement, IStatementPropsBridge bridge)
        {
            if (CreditorStatement == null)
                throw new ArgumentNullException("Не задан объект заявления кредитора.");
            Init(CreditorStatement, bridge);
        }
        public StatementPropsController(Guid manprocId, IStatementPropsBridge bridge)
        {
            var creditorStatement = CreateNewStatement(manprocId);
            Init(creditorStatement, bridge);
        }

        /// <summary>
        /// Needs a non-null bridge, because MainConnection is read from it during initialization.
        /// </summary>
        private void Init(CreditorStatementInfo CreditorStatement, IStatementPropsBridge bridge)
        {
            this.CreditorStatement = CreditorStatement;
            CurrentManprocId = CreditorStatement.ManProcId;
            _bridge = bridge;
            SaveOnlyMSAccessLink(bridge.MainConnection);
        }

        public CreditorStatementInfo GetById(Guid id)
        {
            CreditorStatementInfo creditorStatement = null;
            DoActionWithDbConnection(conn =>
            {
                creditorStatement = StatementDataController.LoadStatementById(id, conn);
            });
            return creditorStatement;
        }

        public void Save(CreditorStatementInfo creditorStatement)
        {
            if (creditorStatement == null)
                throw new ArgumentNullException(nameof(creditorStatement));
            DoActionWithDbConnection(conn =>
            {
                StatementDataController.SaveStatement(creditorStatement, conn);
            });

            // CreditorStatement is replaced only after the save succeeds, so an exception leaves
            // the previous instance in place.
            this.CreditorStatement = creditorStatement;
            CheckAndSendRAMSStatitisticsAboutSaveStament(creditorStatement);
        }

        public CreditorStatementInfo SaveAndCreateNew(CreditorStatementInfo creditorStatement)
        {
            if (creditorStatement == null)
                throw new ArgumentNullException(nameof(creditorStatement));
            DoActionWithDbConnection(conn =>
            {
                StatementDataController.SaveStatement(creditorStatement, conn);
            });

            this.CreditorStatement = creditorStatement;
            CheckAndSendRAMSStatitisticsAboutSaveStament(creditorStatement);
            // The returned blank statement is not assigned to CreditorStatement, which keeps the
            // one just saved; the statistic trackers are reset for the new one.
            return CreateNewStatement(CurrentManprocId);
        }

        public ProcedureInfo GetCurrentProcedureInfo()
        {
            ProcedureInfo procedureInfo = null;
            DoActionWithDbConnection(conn =>
            {
                var acapStatementDAO = new ACAPStatementDAO(conn);
                procedureInfo = acapStatementDAO.GetProcedureByManProcId(CurrentManprocId, null);
            });
            return procedureInfo;
        }

        public bool OpenFormRevocationMark(CreditorStatementInfo statement, IWin32Window parentForm = null)
        {
            // This mutates the caller's statement: an unset stated amount is prefilled from
            // ClaimSum before the dialog opens, for example 0 becomes 15000 when ClaimSum is
            // 15000.
            if (statement.StatedClaimAmount == 0)
                statement.StatedClaimAmount = statement.ClaimSum;
            var isAccepted = _bridge.OpenStatementRevocationProps(statement, parentForm);
            if (isAccepted)
                CheckAndSendRAMSStatisticsAboutRevocationData(statement);
            return isAccepted;
        }

        public CreditorStatementEfrsbInfo OpenEfrsbDemandProps(CreditorStatementInfo statement, IWin32Window parentForm = null)
        {
            CreditorStatementEfrsbInfo efrsbInfo = null;
            DoActionWithDbConnection(conn =>
            {
                efrsbInfo = _bridge.OpenEfrsbDemandProps(statement, conn, parentForm);
            });
            // The statistic check runs after the dialog closes and skips a null result.
            CheckAndSendRAMSStatisticsAboutEfrsbData(efrsbInfo);
            return efrsbInfo;
        }

        public CreditorStatementEfrsbInfo GetEfrsbInfo(Guid idStatement)
        {
            CreditorStatementEfrsbInfo efrsbInfo = null;
            DoActionWithDbConnection(conn =>
            {
                var acapStatementDAO = new ACAPStatementDAO(conn);
                efrsbInfo = acapStatementDAO.GetCreditorStatementEfrsbInfo(idStatement, null);
            });
            // Only the first call fills the baseline hash; later calls leave it, so changes made
            // through OpenEfrsbDemandProps are compared against the first loaded data.
            if (string.IsNullOrEmpty(_lastEfrsbDemandDataHash))
                _lastEfrsbDemandDataHash = GetMD5OfString(JsonConvert.SerializeObject(efrsbInfo));
            return efrsbInfo;
        }

        public void ShowError(string errorMessage, Exception ex, IWin32Window parentForm = null)
        {
            _bridge.ShowError(errorMessage, ex, parentForm);
        }

        private void CheckAndSendRAMSStatitisticsAboutSaveStament(CreditorStatementInfo statement)
        {
            if (statement == null)
                return;
            if (!_isCreditorStatementSaveStatisticsWereSent)
            {
                _isCreditorStatementSaveStatisticsWereSent = true;
                SendRAMSStatistics(DMStatisticSections.RegistrySaveCreditorStatement);
            }
        }

        private void CheckAndSendRAMSStatisticsAboutEfrsbData(CreditorStatementEfrsbInfo efrsbInfo)
        {
            if (efrsbInfo == null)
                return;
            // EFRSB data with neither a publication date nor a message number counts as empty and
            // is never reported.
            if(!efrsbInfo.PublicationDate.HasValue && string.IsNullOrEmpty(efrsbInfo.MessageNumber))   
                return;
            var newDataHash = GetMD5OfString(JsonConvert.SerializeObject(efrsbInfo));
            // When GetEfrsbInfo was never called, the baseline is null and the first non-empty
            // result always differs from it and is reported.
            if (newDataHash != _lastEfrsbDemandDataHash)
            {
                _lastEfrsbDemandDataHash = newDataHash;
                SendRAMSStatistics(DMStatisticSections.RegistryChangeEfrsbDemandData);
            }
        }

        private void CheckAndSendRAMSStatisticsAboutRevocationData(CreditorStatementInfo statementInfo)
        {
            if (statementInfo == null)
                return;
            // A ReviewSent value of 0 means nothing is reported, whatever the date or amount.
            if (statementInfo.ReviewSent == 0)
                return; 
            // The revocation data must carry a date or a positive amount; for example, no date and
            // an amount of 0 returns early, while no date and an amount of 500 continues.
            if (!statementInfo.DateReviewSent.HasValue && statementInfo.StatedClaimAmount <= 0)
                return;
            var newRevicationData = new Dictionary<string, object>()
            {
                {"Id", statementInfo.Id},
                {"ReviewSent", statementInfo.ReviewSent},
                {"DateReviewSent", statementInfo.DateReviewSent},
                {"StatedClaimAmount", statementInfo.StatedClaimAmount}
            };
            // Only Id, ReviewSent, DateReviewSent and StatedClaimAmount enter the snapshot, so
            // edits to other fields do not trigger a send.
            var newDataHash = JsonConvert.SerializeObject(newRevicationData);
            if (_lastRevocationDataHash != newDataHash)
            {
                _lastRevocationDataHash = newDataHash;
                SendRAMSStatistics(DMStatisticSections.RegistryChangeRevocationFormData);
            }
        }

        private void SendRAMSStatistics(DMStatisticSections section)
        {
            // Passes _conn as held, which is null unless an MS Access connection was kept.
            DMStatisticSender.Instance.SendStatisticByManprocId(_conn, this.CurrentManprocId, section);
        }

        /// <summary>
        /// Returns null for null or empty input; otherwise each of the 16 MD5 bytes becomes two
        /// uppercase hex digits, for example byte 10 becomes "0A", giving a 32-character string.
        /// </summary>
        private string GetMD5OfString(string dataStr)
        {
            if (string.IsNullOrEmpty(dataStr))
                return null;
            using (var md5 = MD5.Create())
            {
                var bytes = Encoding.UTF8.GetBytes(dataStr);
                var hash = md5.ComputeHash(bytes);
                var sb = new StringBuilder();
                for (int i = 0; i < hash.Length; i++)
                {
                    sb.Append(hash[i].ToString("X2"));
                }
                return sb.ToString();
            }
        }

        /// <summary>
        /// Resets all three trackers because they describe the statement being edited, so a new one
        /// starts with no baseline and an unsent save statistic.
        /// </summary>
        private CreditorStatementInfo CreateNewStatement(Guid manProcId)
        {
            _lastEfrsbDemandDataHash = null;
            _lastRevocationDataHash = null;
            _isCreditorStatementSaveStatisticsWereSent = false;
            return new CreditorStatementInfo
            {
                Id = Guid.NewGuid(),
                ManProcId = manProcId,
                ReasonDocName = "Договор",
                ReceiptDate = DateTime.Now.Date,
                CreditorIsOrganization = true
            };
        }

        /// <summary>
        /// When the connection is not MS Access it is not stored, and actions open configuration
        /// connections instead; a null connection is rejected only when the configured type is
        /// "MA".
        /// </summary>
        private void SaveOnlyMSAccessLink(IDbConnection conn)
        {
            if (conn != null && conn.IsMSAccess())
            {
                _conn = conn;
                return;
            }

            if (conn == null && DbConnectionUtils.GetConnectionTypeByConfig() == "MA")
                throw new ArgumentNullException("Подключение к базе данных MS Access не открыто.");
        }
        /// <summary>
        /// Callers capture results in locals from the lambda, because the action returns nothing. A
        /// connection opened here is disposed after the action, while the kept _conn stays open.
        /// </summary>
        private void DoActionWithDbConnection(Action<IDbConnection> actionWithDbConnection)
        {
            IDbConnection workingConn = null;
            try
            {
                workingConn = GetUsingConnection(this._conn);
                actionWithDbConnection(workingConn);
            }
            finally
            {

                if (_conn == null)
                    workingConn?.Dispose();
            }
        }

        /// <summary>
        /// Mirrors StatementDataController's helper without ref. A held but closed _conn throws
        /// instead of being reopened.
        /// </summary>
        private IDbConnection GetUsingConnection(IDbConnection conn, IDbTransaction tr = null)
        {
            IDbConnection workingConn = null;
            if (conn == null && tr != null && tr.Connection != null)
                conn = tr.Connection;
            if (conn != null && conn.State != ConnectionState.Open)
                throw new InvalidOperationException("Подключение к базе данных не открыто.");

            if (conn != null)
                workingConn = conn;
            else
                workingConn = DbConnectionUtils.GetAndOpenConnectionByConfig();
            return workingConn;
        }
    }
}
