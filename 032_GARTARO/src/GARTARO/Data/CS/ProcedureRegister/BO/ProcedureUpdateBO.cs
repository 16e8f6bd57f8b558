/*
 * Applies edits from a court-procedure register to stored debtor, procedure and data-exchange
 * records through RegisterTempDAO, using the connection held by the base class. Update,
 * UpdateDebtorProcedure and UpdateDataExchangeSettingsByManagerByProcedure each begin one
 * ReadCommitted transaction, pass it to every step, and commit only after all steps succeed.
 * Update re-points a manager procedure first to a manager and then to a debtor. Debtor and
 * procedure fields are normalized in place before they are written. Exchange settings become a
 * two-flag code, and the user's stored XML settings are rewritten. Failures are wrapped in
 * exceptions that keep the original as the inner exception.
 */
using System;
using System.Data;
using System.Globalization;
using GARTARO.Data.CS.ProcedureRegister.DAO;
using OBVEVO.Data;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.Procedures;
using Microsoft.VisualBasic.FileIO;
using OBVEVO.Data.BO;
using GARTARO.Data.CS.ProcedureRegister.Model;
using GARTARO.Domain;
using OBVEVO.Model.DataExchange;

namespace GARTARO.Data.CS.ProcedureRegister.BO
{
    public sealed class ProcedureUpdateBO : ProcedureBaseBO
    {
        /// <summary>
        /// Built over the same connection as the base class; every call to it receives the
        /// transaction explicitly.
        /// </summary>
        private readonly RegisterTempDAO _tempDAO;

        public ProcedureUpdateBO(IDbConnection connection) : base(connection)
        {
            _tempDAO = new RegisterTempDAO(connection);
        }
        
        public TempRecordsContainer Update(TempRecordsContainer container, Guid debtorId, Guid managerId)
        {
            // The transaction begins outside the try, so a failure to begin it propagates
            // unwrapped and nothing is rolled back.
            var transaction = _connection.BeginTransaction(IsolationLevel.ReadCommitted);
            try
            {
                // Manager comes before debtor, and each id is stored only after its write returns.
                // If the debtor step fails, container.ManagerId has already changed in memory even
                // though the database change is rolled back.
                container.ManagerId = UpdateManagerIdManagerProcedure(container, managerId, transaction);
                container.DebtorId = UpdateDebtorIdManagerProcedure(transaction, container, debtorId);
                transaction.Commit();
                return container;
            }
            catch (Exception ex)
            {
                transaction.Rollback();
                throw new Exception("Ошибка при обновлении ссылки на должника и управляющего", ex);
            }
        }

        public void UpdateDebtorProcedure(CourtProcedureInfo procedure)
        {
            // Starts as null so the catch can handle a failure in BeginTransaction itself, which
            // is why Rollback is called with ?.
            IDbTransaction transaction = null;
            try
            {
                transaction = _connection.BeginTransaction(IsolationLevel.ReadCommitted);
                UpdateDebtorProcedure(procedure, transaction);
                transaction.Commit();
            }
            catch (Exception)
            {
                transaction?.Rollback();
                throw;
            }
        }

        /// <summary>
        /// Overload for callers that own the transaction: it neither commits nor rolls back. The
        /// debtor row is written before the procedure row.
        /// </summary>
        public void UpdateDebtorProcedure(CourtProcedureInfo procedure, IDbTransaction tr)
        {
            try
            {
                UpdateDebtorInfo(tr, procedure.Debtor);
                UpdateProcedureInfo(tr, procedure);
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при обновлении данных должника и процедуры", ex);
            }
        }

        public void UpdateDataExchangeSettingsByManagerByProcedure(DataExchangeSettingsExtended settings, Guid userID,
            TempRecordsContainer container)
        {
            // The consent code, the parameter code and the user settings share one transaction, so
            // either all three change or none do.
            var transaction = _connection.BeginTransaction(IsolationLevel.ReadCommitted);
            try
            {
                UpdateDataExchangePublicOfferSettingsByManagerByProcedure(transaction, container,
                    settings.DatamartAccept, settings.GalteNorAccept);
                UpdateDataExchangeSettingsByManagerByProcedure(transaction, container, settings.DatamartAccept,
                    settings.GalteNorAccept);
                UpdateUserSettingsByManagerByProcedure(transaction, userID, settings);
                transaction.Commit();
            }
            catch (Exception ex)
            {
                transaction.Rollback();
                throw new Exception("Ошибка при обновлении параметров обмена по процедуре", ex);
            }
        }

        public void ClearCourtDocs(IDbTransaction trans, Guid manProcId)
        {
            try
            {
                // Each listed document's record is deleted before its file goes to the recycle
                // bin; the loop stops at the first failure, which is wrapped below.
                var docList = CourtDocumentsBO.GetCourtDocList(manProcId, false);

                foreach (var courtDoc in docList)
                {
                    CourtDocumentsBO.DeleteById(courtDoc.ID);
                    // The VisualBasic FileSystem call shows a dialog only on error and moves the
                    // file to the recycle bin instead of erasing it.
                    FileSystem.DeleteFile(courtDoc.FilePath, UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin);
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при удалении списка всех документов по процедуре", ex);
            }
        }

        private void UpdateDataExchangePublicOfferSettingsByManagerByProcedure(IDbTransaction trans,
            TempRecordsContainer container, bool DatamartAccept, bool GalteNorAccept)
        {
            // Two flags map to a bit-style code: Datamart adds 1 and GalteNor adds 2. For
            // example, both true gives 3 and only GalteNor gives 2. The final else-if always
            // matches when reached, so the initial 0 already covers it.
            byte settingsCode = 0;

            if (DatamartAccept && GalteNorAccept)
            {
                settingsCode = 3;
            }
            else if (!DatamartAccept && GalteNorAccept)
            {
                settingsCode = 2;
            }
            else if (DatamartAccept && !GalteNorAccept)
            {
                settingsCode = 1;
            }
            else if (!DatamartAccept && !GalteNorAccept)
            {
                settingsCode = 0;
            }

            try
            {
                _tempDAO.UpdateManagerConsent(trans, settingsCode, container);
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при обновление данных о согласии АУ с публичным офёртами: {0}", ex);
            }
        }

        private void UpdateDataExchangeSettingsByManagerByProcedure(IDbTransaction trans,
            TempRecordsContainer container, bool DatamartAccept, bool GalteNorAccept)
        {
            // Same mapping as the consent code: Datamart is 1, GalteNor is 2, and both give 3.
            byte settingsCode = 0;

            if (DatamartAccept && GalteNorAccept)
            {
                settingsCode = 3;
            }
            else if (!DatamartAccept && GalteNorAccept)
            {
                settingsCode = 2;
            }
            else if (DatamartAccept && !GalteNorAccept)
            {
                settingsCode = 1;
            }
            else if (!DatamartAccept && !GalteNorAccept)
            {
                settingsCode = 0;
            }

            try
            {
                _tempDAO.UpdateDataExchangeParameters(trans, settingsCode, container);
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при обновление данных о параметрах обмена по процедуре: {0}", ex);
            }
        }

        private void UpdateUserSettingsByManagerByProcedure(IDbTransaction trans, Guid userID,
            DataExchangeSettingsExtended settingsDx)
        {
            // The user is read inside the same transaction. If no row is found, or the row has no
            // stored settings, nothing is written.
            var userByID = UserBO.GetById(userID, trans);

            if (userByID.User.Count > 0)
            {
                var userRow = userByID.User[0];
                if (!userRow.Isdata_exchange_settingsNull())
                {
                    var settings = DataExchangeSettingsSerializer.DeserializeSettings(userRow.data_exchange_settings);
                    
                    // Only DownloadEfrsbMessage is taken from the incoming settings; every other
                    // stored value is kept as deserialized.
                    settings.DownloadEfrsbMessage = settingsDx.DownloadEfrsbMessage;

                    // Turning the download off also clears these five dependent automation flags.
                    // Turning it on leaves them as they were stored.
                    if (!settingsDx.DownloadEfrsbMessage)
                    {
                        settings.AddElrolorOutcomes = false;
                        settings.AutomationEfrsbMessageInManagerProcedureProps = false;
                        settings.AutomationEfrsbMessageInMeetingProps = false;
                        settings.AutomationEfrsbMessageInCreditorClaimAboutInclusion = false;
                        settings.AutomationEfrsbMessageInCreditorClaimAboutReceiving = false;
                    }

                    var xmlSettings = DataExchangeSettingsSerializer.SerializeSettings(settings);
                    
                    UserBO.UpdateUserDataExchangeOptions(userID, xmlSettings, trans);
                }
            }
        }

        private void UpdateDebtorInfo(IDbTransaction trans, CourtDebtorInfo debtor)
        {
            try
            {
                // Missing OGRN and SNILS become empty strings, so the DAO never receives null for
                // them.
                if (string.IsNullOrEmpty(debtor.Ogrn))
                {
                    debtor.Ogrn = string.Empty;
                }

                if (string.IsNullOrEmpty(debtor.Snils))
                {
                    debtor.Snils = string.Empty;
                }

                // Each address part gets the same null-to-empty treatment; Address itself must be
                // non-null here.
                debtor.Address.PostIndex = string.IsNullOrEmpty(debtor.Address.PostIndex)
                    ? ""
                    : debtor.Address.PostIndex;
                debtor.Address.Subject = string.IsNullOrEmpty(debtor.Address.Subject) ? "" : debtor.Address.Subject;
                debtor.Address.Area = string.IsNullOrEmpty(debtor.Address.Area) ? "" : debtor.Address.Area;
                debtor.Address.City = string.IsNullOrEmpty(debtor.Address.City) ? "" : debtor.Address.City;
                debtor.Address.Street = string.IsNullOrEmpty(debtor.Address.Street) ? "" : debtor.Address.Street;
                debtor.Address.House = string.IsNullOrEmpty(debtor.Address.House) ? "" : debtor.Address.House;
                debtor.Address.Building = string.IsNullOrEmpty(debtor.Address.Building) ? "" : debtor.Address.Building;
                debtor.Address.Housing = string.IsNullOrEmpty(debtor.Address.Housing) ? "" : debtor.Address.Housing;
                debtor.Address.Office = string.IsNullOrEmpty(debtor.Address.Office) ? "" : debtor.Address.Office;

                // FullName is split on single spaces and the first three parts fill the name
                // fields. For example, "A B C" gives LastName A, FirstName B and MiddleName C. "A
                // B" leaves MiddleName unchanged, and "A  B" gives an empty FirstName and
                // MiddleName B. Parts beyond the third are ignored.
                if (debtor.IsPhysical)
                {
                    var fullNameSplitted = debtor.FullName.Split(' ');

                    if (fullNameSplitted.Length > 0)
                    {
                        debtor.LastName = fullNameSplitted[0];
                    }

                    if (fullNameSplitted.Length > 1)
                    {
                        debtor.FirstName = fullNameSplitted[1];
                    }

                    if (fullNameSplitted.Length > 2)
                    {
                        debtor.MiddleName = fullNameSplitted[2];
                    }
                }

                _tempDAO.UpdateDebtor(trans, debtor, debtor.Id);
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при обновлении данных должника", ex);
            }
        }

        private void UpdateProcedureInfo(IDbTransaction trans, CourtProcedureInfo procedure)
        {
            try
            {
                // A missing finish date falls back to the next session date. This happens before
                // the time is appended, so FinishDate gets the date text only.
                if (string.IsNullOrEmpty(procedure.FinishDate) && !string.IsNullOrEmpty(procedure.NextSessionDate))
                {
                    procedure.FinishDate = procedure.NextSessionDate;
                }

                var hours = procedure.NextSessionTimeHours;
                var minutes = procedure.NextSessionTimeMinutes;

                // The time is appended only when both hours and minutes are present. The combined
                // text is parsed with the German culture, which reads day-first dates. The result
                // is then written back using the same German format.
                if (!string.IsNullOrEmpty(hours) && !string.IsNullOrEmpty(minutes))
                {
                    // For example, a day-first date followed by " 10:30" is parsed and then
                    // written back as the same date with "10:30:00". Text that cannot be parsed
                    // throws, and the exception is wrapped below.
                    var nextSessionDateTime =
                        Convert.ToDateTime(procedure.NextSessionDate + " " + hours + ":" + minutes,
                            CultureInfo.CreateSpecificCulture("de-DE"));
                    procedure.NextSessionDate = nextSessionDateTime.ToString(CultureInfo.CreateSpecificCulture("de-DE"));
                }

                // Parsing and formatting use the current culture, so a parsed value is re-rendered
                // in that culture's format. Empty or unparseable text, such as "abc", becomes the
                // fixed text "0.0".
                if (!string.IsNullOrEmpty(procedure.Cost))
                {
                    double cost = 0;
                    if (double.TryParse(procedure.Cost, out cost))
                    {
                        procedure.Cost = cost.ToString();
                    }
                    else
                    {
                        procedure.Cost = "0.0";
                    }
                }
                else
                {
                    procedure.Cost = "0.0";
                }

                // Receives the procedure after FinishDate, NextSessionDate and Cost have been
                // rewritten above.
                _tempDAO.UpdateManagerProcedure(trans, procedure);
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при обновлении данных процедуры", ex);
            }
        }

        /// <summary>
        /// Public, with an optional transaction; Update calls it inside its own transaction. It
        /// returns the id it was given so the caller can store it in the container.
        /// </summary>
        public Guid UpdateManagerIdManagerProcedure(
            TempRecordsContainer container,
            Guid managerId,
            IDbTransaction trans = null)
        {
            try
            {
                // This DAO call takes the transaction last, unlike the debtor update below.
                _tempDAO.UpdateManagerProcedureManager(container.ManProcId, managerId, trans);
                return managerId;
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при обновлении идентификатора АУ", ex);
            }
        }

        /// <summary>
        /// Returns the debtor id unchanged once the write succeeds; Update assigns it to
        /// container.DebtorId.
        /// </summary>
        private Guid UpdateDebtorIdManagerProcedure(
            IDbTransaction trans,
            TempRecordsContainer container,
            Guid debtorId)
        {
            try
            {
                _tempDAO.UpdateManagerProcedureDebtor(trans, container.ManProcId, debtorId);
                return debtorId;
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при обновлении идентификатора АУ", ex);
            }
        }
    }
}
