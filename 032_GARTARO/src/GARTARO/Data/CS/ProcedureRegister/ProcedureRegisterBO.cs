/*
 * Registers court procedures for debtors and manages the temporary records used while a procedure
 * is being set up. It hands reads and writes to helper BO and DAO classes, which all share the
 * inherited connection. Registration finds or inserts the debtor, links it to the manager, inserts
 * the procedure and then builds its activities, money operations and current claims. All of these
 * steps run in one ReadCommitted transaction, which is committed at the end or rolled back on any
 * error. Several methods wrap failures in an Exception with a Russian message, and StepLog writes
 * progress lines to log4net.
 */
using GARTARO.ActionLog;
using GARTARO.Data.CS.ProcedureRegister.BO;
using GARTARO.Data.CS.ProcedureRegister.DAO;
using GARTARO.Data.CS.ProcedureRegister.Model;
using log4net;
using OBVEVO.Data;
using System;
using System.Data;

namespace GARTARO.Data.CS.ProcedureRegister
{
    public class ProcedureRegisterBO : ProcedureBaseBO
    {
        private readonly Guid _managerId;

        /// <summary>
        /// Each instance takes the log4net logger for this type; StepLog is the only writer.
        /// </summary>
        private ILog _logger = LogManager.GetLogger(typeof(ProcedureRegisterBO));

        /// <summary>
        /// The connection goes to the base class, and each helper object created by the methods
        /// below is bound to that same connection.
        /// </summary>
        public ProcedureRegisterBO(IDbConnection connection, Guid managerId) :
            base(connection)
        {
            _managerId = managerId;
        }

        /// <summary>
        /// Builds the temporary records through a ProcedureCreateBO bound to the managerId
        /// argument, not the id stored at construction.
        /// </summary>
        public TempRecordsContainer CreateTempRecords(Guid managerId)
        {
            try
            {
                ProcedureCreateBO procedureCreateBo = new ProcedureCreateBO(_connection, managerId);
                return procedureCreateBo.CreateTempRecords();
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// This overload passes no transaction to ProcedureUpdateBO. Any failure reaches the caller
        /// as an Exception, with the original exception as its InnerException.
        /// </summary>
        public void UpdateDebtorProcedure(OBVEVO.Domain.Procedures.CourtProcedureInfo procedure)
        {
            try
            {
                ProcedureUpdateBO procedureUpdateBO = new ProcedureUpdateBO(_connection);
                procedureUpdateBO.UpdateDebtorProcedure(procedure);
            }

            catch (Exception ex)
            {
                throw new Exception("Ошибка при обновлении данных о должнике и процедуре", ex);
            }
        }

        /// <summary>
        /// Runs the debtor update, the manager–debtor link and CreateEnvironment in one
        /// transaction, so a failure in any step undoes the earlier ones. No link is written for an
        /// enterprise. For a non-enterprise, the link is inserted only if HasManagerDebtorLink
        /// finds none, so calling this twice does not add a second link.
        /// </summary>
        public void UpdateDebtorAndSaveProcedure(OBVEVO.Domain.Procedures.CourtProcedureInfo procedure, bool isEnterprise, Guid userId)
        {
            IDbTransaction tr = null;

            try
            {
                ProcedureUpdateBO procedureUpdateBO = new ProcedureUpdateBO(_connection);
                // The transaction opens only after the update BO is built. If BeginTransaction
                // throws, tr stays null and the catch skips Rollback.
                tr = _connection.BeginTransaction(IsolationLevel.ReadCommitted);

                procedureUpdateBO.UpdateDebtorProcedure(procedure, tr);

                if (!isEnterprise)
                {
                    Guid debtorid = procedure.Debtor.Id;
                    Guid manid = procedure.ManagerId;

                    AccountCreation.ProcedureDao f = new AccountCreation.ProcedureDao(_connection);
                    BankStatementImport.CourtRecordWriter b = new BankStatementImport.CourtRecordWriter(_connection);
                    bool manDeb = f.HasManagerDebtorLink(manid, debtorid, tr);

                    if (!manDeb)
                    {
                        StepLog(procedure.Debtor.ShortName, "Сохранение связки управляющий-должник в базу.");
                        b.InsertManagerDebtorLink(manid, debtorid, tr);
                        StepLog(procedure.Debtor.ShortName, "Данные о связке управляющий-должник успешно сохранены.");
                    }
                }

                StepLog(procedure.Debtor.ShortName, "Создание и сохранение данных о мероприятиях, ден. операциях и текущих требованиях по процедуре.");
                CreateEnvironment(procedure, userId, tr);
                StepLog(procedure.Debtor.ShortName, "Данные о мероприятиях, ден. операциях и текущих требованиях по процедуре успешно сохранены в базу данных.");

                // The commit comes after every step, so the link and the environment are never
                // stored without the debtor update.
                tr.Commit();
            }
            catch (Exception ex)
            {
                StepLog(procedure.Debtor.ShortName, "Откат всех сохраненных данных по процедуре, из-за ошибки.");
                if (tr != null)
                {
                    tr.Rollback();
                }
                throw new Exception("Ошибка при обновлении данных о должнике и процедуре", ex);
            }
        }

        /// <summary>
        /// Passes the exchange settings, the user and the temp container to ProcedureUpdateBO. Any
        /// failure is wrapped with a settings-specific message.
        /// </summary>
        public void UpdateDataExchangeSettings(
            GARTARO.Domain.DataExchangeSettingsExtended procExchangeSettings,
            Guid userID,
            TempRecordsContainer container)
        {
            try
            {
                ProcedureUpdateBO procedureUpdateBO = new ProcedureUpdateBO(_connection);
                procedureUpdateBO
                    .UpdateDataExchangeSettingsByManagerByProcedure(
                     procExchangeSettings, userID, container);
            }
            catch (Exception ex)
            {
                throw new Exception(
                    "Ошибка при обновлении параметров обмена по процедуре",
                    ex);
            }
        }

        /// <summary>
        /// Finds an existing debtor id by INN, trying the short name first and the full name
        /// second. If the short name gives Guid.Empty but the full name matches, the full-name id
        /// is returned. If neither matches, the method throws, and its own catch wraps that
        /// exception again, so callers see two nested messages.
        /// </summary>
        private Guid GetExistDebtor(string fullName, string shortName, string inn)
        {
            try
            {
                CheckTempBO checkTempBO = new CheckTempBO(_connection);

                Guid result = checkTempBO.GetDebtorByNameByInn(shortName, inn);

                if (result == Guid.Empty)
                {
                    result = checkTempBO.GetDebtorByNameByInn(fullName, inn);

                    if (result == Guid.Empty)
                    {
                        throw new Exception($"Не найден должник с наименованием {shortName} / {fullName} и ИНН {inn}");
                    }
                    else
                    {
                        return result;
                    }       
                }
                else
                {
                    return result;
                }
            }
            catch (Exception ex)
            {
                throw new Exception(
                    "Ошибка при получении существующего должника по ИНН и наименованию",
                    ex);
            }
        }

        /// <summary>
        /// Points the temporary records at the real debtor. If a debtor with the same names and INN
        /// already exists, Update rebinds the container to that debtor's id, the result is flagged
        /// IsDebtorAlreadyExist, and the temporary debtor record is deleted. Otherwise Update keeps
        /// the container's own DebtorId and the flag is set to false.
        /// </summary>
        public TempRecordsContainer UpdateTempRecordsId(
            OBVEVO.Domain.Procedures.CourtProcedureInfo selectedProcedure,
            TempRecordsContainer container)
        {
            try
            {
                CheckTempBO checkTempBO = new CheckTempBO(_connection);
                OBVEVO.Domain.Debtor.CourtDebtorInfo debtor = selectedProcedure.Debtor;
                TempRecordsContainer updatedTemp = container;

                ProcedureUpdateBO procedureUpdateBO =
                    new ProcedureUpdateBO(_connection);

                if (checkTempBO
                    .CheckDebtorAlreadyExist(debtor.FullName, debtor.ShortName, debtor.Inn))
                {
                    // The temporary debtor id is saved here so that record can still be deleted
                    // after Update rebinds the container to the existing debtor.
                    var tempId = updatedTemp.DebtorId;

                    var tId = this.GetExistDebtor(debtor.FullName, debtor.ShortName, debtor.Inn);

                    updatedTemp = procedureUpdateBO.Update(container,
                        tId, selectedProcedure.ManagerId);

                    updatedTemp.IsDebtorAlreadyExist = true;

                    var procedureDeleteBO = new ProcedureDeleteBO(_connection);

                    // The delete gets its own transaction, opened only for this step. It receives
                    // a container that holds nothing but the old DebtorId.
                    var tr = _connection.BeginTransaction(IsolationLevel.ReadCommitted);
                    try
                    {
                        procedureDeleteBO.DeleteDebtorRecord(tr,
                            new TempRecordsContainer
                            {
                                DebtorId =  tempId
                            });

                        tr.Commit();
                    }
                    catch (Exception)
                    {
                        tr.Rollback();
                    }
                }
                else
                {
                    updatedTemp = procedureUpdateBO.Update(container,
                        container.DebtorId, selectedProcedure.ManagerId);

                    updatedTemp.IsDebtorAlreadyExist = false;
                }

                return updatedTemp;
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка обновлении ссылки на должника, уже существующего в БД", ex);
            }
        }

        /// <summary>
        /// Passes the whole container to ProcedureDeleteBO and wraps any failure with a
        /// deletion-specific message.
        /// </summary>
        public void DeleteTempRecords(TempRecordsContainer container)
        {
            try
            {
                ProcedureDeleteBO procedureDeleteBO = new ProcedureDeleteBO(_connection);
                procedureDeleteBO.DeleteTempRecords(container);
            }
            catch (Exception ex)
            {
                throw new Exception(
                    "Ошибка при удалении временных записей",
                    ex);
            }
        }

        /// <summary>
        /// Registers a procedure in one transaction. The steps run in this order: find or insert
        /// the debtor, fill in missing names, link the manager, insert the procedure, then build
        /// its environment. After a rollback it rethrows the original exception, whereas the update
        /// methods wrap it.
        /// </summary>
        public void RegisterNewProcedure(
            OBVEVO.Domain.Procedures.CourtProcedureInfo procedureInfo,
            Guid userId,
            bool isEnterprise)
        {
            IDbTransaction tr = null;
            try
            {
                tr = _connection.BeginTransaction(IsolationLevel.ReadCommitted);
                AccountCreation.ProcedureDao f = new AccountCreation.ProcedureDao(_connection);
                BankStatementImport.CourtRecordWriter b = new BankStatementImport.CourtRecordWriter(_connection);
                OBVEVO.Domain.Debtor.CourtDebtorInfo debtorInfo = procedureInfo.Debtor;

                // If this lookup yields Guid.Empty, the insert branch below runs.
                procedureInfo.Debtor.Id = f.FindDebtorIdByInnAndName(debtorInfo.FullName, debtorInfo.ShortName, debtorInfo.Inn, tr);

                // For an individual with no last or first name, FullName is split on spaces. For
                // example, "A B C" gives LastName A, FirstName B and MiddleName C. A fourth word
                // is ignored, and a one-word name sets only LastName.
                if (debtorInfo.IsPhysical && string.IsNullOrEmpty(debtorInfo.LastName) && string.IsNullOrEmpty(debtorInfo.FirstName))
                {
                    char[] separators = new[] { ' ' };

                    string[] tokens =
                        debtorInfo.FullName.Split(separators);

                    if (tokens.Length > 0)
                        debtorInfo.LastName = tokens[0];
                    if (tokens.Length > 1)
                        debtorInfo.FirstName = tokens[1];
                    if (tokens.Length > 2)
                        debtorInfo.MiddleName = tokens[2];
                }

                // This runs before the insert and the contact check, so the deceased flag is
                // stored with a new debtor and stops its contact from being saved.
                if (procedureInfo.ProcedureType == DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor))
                {
                    debtorInfo.Deceased = true;
                }

                // There are three cases. With no existing debtor, a new one is inserted under a
                // fresh id. With an existing debtor that has zero procedures, its record is
                // updated in place. With an existing debtor that already has procedures, an
                // ApplicationException is thrown and the transaction rolls back.
                if (procedureInfo.Debtor.Id == Guid.Empty)
                {
                    procedureInfo.Debtor.Id = Guid.NewGuid();

                    StepLog(procedureInfo.Debtor.ShortName, "Сохранение данных о должнике в базу.");
                    b.InsertDebtor(procedureInfo.Debtor,tr);

                    // A contact is saved only for a newly inserted individual who is not deceased.
                    // Debtors that are only updated get no contact here.
                    if (debtorInfo.IsPhysical && !debtorInfo.Deceased)
                    {
                        App.DebtorContacts.ContactFactory
                            .SaveDebtorContact(debtorInfo, procedureInfo.ProcedureType, tr);

                    }
                  
                    StepLog(procedureInfo.Debtor.ShortName, "Данные о должнике успешно сохранены.");
                }
                else if (f.CountProceduresByDebtor(procedureInfo.Debtor.Id, tr) == 0)
                {
                    RegisterTempDAO registerTempDAO = new RegisterTempDAO(_connection);

                    StepLog(procedureInfo.Debtor.ShortName, "Сохранение данных о должнике в базу.");
                    registerTempDAO.UpdateDebtor(tr, procedureInfo.Debtor, procedureInfo.Debtor.Id);

                    StepLog(procedureInfo.Debtor.ShortName, "Данные о должнике успешно сохранены.");
                }
                else
                {
                    throw new ApplicationException("По указанному должнику уже создавалась процедура ранее.");
                }

                // As in UpdateDebtorAndSaveProcedure, the link is skipped for an enterprise and is
                // never duplicated.
                if (!isEnterprise)
                {
                    Guid debtorid = procedureInfo.Debtor.Id;
                    Guid manid = procedureInfo.ManagerId;

                    bool manDeb = f.HasManagerDebtorLink(manid, debtorid, tr);

                    if (!manDeb)
                    {
                        StepLog(procedureInfo.Debtor.ShortName, "Сохранение связки управляющий-должник в базу.");
                        b.InsertManagerDebtorLink(manid, debtorid, tr);
                        StepLog(procedureInfo.Debtor.ShortName, "Данные о связке управляющий-должник успешно сохранены.");
                    }
                }

                // A new id is assigned and InsertProcedure runs only when ManProcId is empty. A
                // preset id skips the insert and goes straight to CreateEnvironment.
                if (procedureInfo.ManProcId == Guid.Empty)
                {
                    procedureInfo.ManProcId = Guid.NewGuid();

                    StepLog(procedureInfo.Debtor.ShortName, "Сохранение данных процедуры в базу.");
                    b.InsertProcedure(procedureInfo, tr);
                    StepLog(procedureInfo.Debtor.ShortName, "Данные о процедуре успешно сохранены.");
                }

                // The environment is built in the same transaction, so an error here also rolls
                // back the debtor, the link and the procedure.
                CreateEnvironment(procedureInfo, userId, tr);

                tr.Commit();
            }
            catch
            {
                // The rollback and its log line run only if the transaction was opened. The bare
                // throw keeps the original exception and its stack trace.
                if (tr != null)
                {
                    StepLog(procedureInfo.Debtor.ShortName, "Откат всех сохраненных данных по процедуре, из-за ошибки.");
                    tr.Rollback();
                }

                throw;
            }
        }

        /// <summary>
        /// Builds the environment in a transaction of its own, committed on success and rolled back
        /// on error. To join a transaction the caller already holds, use the three-argument
        /// overload.
        /// </summary>
        public void CreateEnvironment(OBVEVO.Domain.Procedures.CourtProcedureInfo procedureInfo, Guid userId)
        {
            IDbTransaction tr = null;
            try
            {
                tr = _connection.BeginTransaction(IsolationLevel.ReadCommitted);
                CreateEnvironment(procedureInfo, userId, tr);
                tr.Commit();
            }
            catch
            {
                if (tr != null)
                {
                    tr.Rollback();
                }
                throw;
            }
        }

        /// <summary>
        /// Never commits or rolls back: the caller that opened tr owns it. Errors propagate without
        /// being wrapped.
        /// </summary>
        public void CreateEnvironment(OBVEVO.Domain.Procedures.CourtProcedureInfo procedureInfo, Guid userId, IDbTransaction tr)
        {
            AccountActions.ProcedureRegistrar e = new AccountActions.ProcedureRegistrar(_connection);
            StepLog(procedureInfo.Debtor.ShortName, "Создание и сохранение данных о мероприятиях, ден. операциях и текущих требованиях по процедуре.");
            e.RegisterProcedure(procedureInfo, userId, tr);
            StepLog(procedureInfo.Debtor.ShortName, "Данные о мероприятиях, ден. операциях и текущих требованиях по процедуре успешно сохранены в базу данных.");
        }

        /// <summary>
        /// The ProcedureRegistrar call here is made without any transaction.
        /// </summary>
        public void DeleteProcedureFolder(Guid manprocId)
        {
            AccountActions.ProcedureRegistrar e = new AccountActions.ProcedureRegistrar(_connection);
            e.DeleteProcedureFolder(manprocId);
        }

        /// <summary>
        /// If debtorName is null or empty, the message is logged without the quoted name. For
        /// example, ("", "x") logs "Регистрация процедуры  -  x".
        /// </summary>
        private void StepLog(string debtorName, string message)
        {
            if (!string.IsNullOrEmpty(debtorName))
            {
                _logger.
                    InfoFormat("Регистрация процедуры \"{0}\"  -  {1}", debtorName, message);
            }
            else
            {
                _logger.
                    InfoFormat("Регистрация процедуры  -  {0}", message);
            }
        }
    }
}
