/*
 * Writes bankruptcy procedure data, debtor details and data-exchange settings, either in a
 * ReadCommitted transaction opened by the public save methods or in one the caller supplies.
 * UpdateProcedure relinks a procedure and sets its owner. SaveProcedureGraph normalises and saves
 * the debtor and then the court procedure. SaveExchangeSettings stores two status-flag bytes and
 * rewrites the debtor's exchange-settings JSON. Private steps wrap repository errors in an
 * exception with a message, the transaction owners roll back on failure, and
 * DeleteProcedureDocuments removes document records and sends their files to the Recycle Bin.
 */
using System;
using System.Data;
using System.Globalization;
using GARTARO.Domain;
using App.Appointments;
using App.Dialogs2;
using CreditorRegistry;
using DataSync;
using Dialogs;
using Microsoft.VisualBasic.FileIO;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.Procedures;
using Constants = GARTARO.Domain.Constants;

namespace App.Persistence
{
    public sealed class ProcedureStore : DbServiceBase
    {
        readonly CourtRepository courtRepository;

        public ProcedureStore(IDbConnection connection)
            : base(connection)
        {
            courtRepository = new CourtRepository(connection);
        }
       
        public ProcedureResult UpdateProcedure(ProcedureResult result, Guid ownerId, Guid linkedId)
        {
            IDbTransaction dbTransaction = dbConnection.BeginTransaction(IsolationLevel.ReadCommitted);
            try
            {
                // SaveProcedureRecord runs before SaveProcedureOwner. Each returns the id it was
                // given, which is then handed to the result's B and a setters in turn.
                result.B(this.SaveProcedureRecord(result, linkedId, dbTransaction));
                result.a(this.SaveProcedureOwner(dbTransaction, result, ownerId));
                dbTransaction.Commit();
                return result;
            }
            catch (Exception x)
            {
                dbTransaction.Rollback();
                // Rollback comes before the wrapping, so the caller gets one exception whose inner
                // exception is the step's own wrapped error.
                throw new Exception("Не удалось вставить данные упрощенные процедуры банкротства", x);
            }
        }

        public void SaveProcedureGraph(CourtProcedureInfo procedure)
        {
            // transact starts as null and is begun inside the try, so if BeginTransaction itself
            // fails, Rollback is skipped; throw; then rethrows the original exception unwrapped.
            IDbTransaction transact = null;
            try
            {
                transact = dbConnection.BeginTransaction(IsolationLevel.ReadCommitted);
                SaveProcedureWithDebtor(procedure, transact);
                transact.Commit();
            }
            catch (Exception)
            {
                if (transact != null)
                    transact.Rollback();
                throw;
            }            
        }

        public void SaveProcedureWithDebtor(CourtProcedureInfo procedure, IDbTransaction transaction)
        {
            try
            {
                // The debtor is saved before the procedure. Both share the transaction, so when
                // the caller rolls back after a procedure failure, the debtor update is undone as
                // well.
                UpdateDebtor(transaction, procedure.Debtor);                
                UpdateCourtProcedure(transaction, procedure);
            }
            catch (Exception x)
            {
                throw new Exception("Неудалось обновить данные должника", x);
            }
        }

        public void SaveExchangeSettings(DataExchangeSettingsExtended settings, Guid debtorId, ProcedureResult result)
        {
            IDbTransaction transact = dbConnection.BeginTransaction(IsolationLevel.ReadCommitted);
            try
            {
                // Both flag bytes are derived the same way from DatamartAccept and GalteNorAccept,
                // and the JSON settings update runs last.
                UpdateInteractionStatus(transact, result, settings.DatamartAccept, settings.GalteNorAccept);
                UpdateFoundationStatus(transact, result, settings.DatamartAccept, settings.GalteNorAccept);
                UpdateExchangeSettings(transact, debtorId, settings);
                transact.Commit();
            }
            catch (Exception x)
            {
                transact.Rollback();
                throw new Exception("Ошибка при вставка данных об обмене данными с бд", x);
            }
        }

        public void DeleteProcedureDocuments(IDbTransaction transaction, Guid debtorId)
        {
            try
            {
                // For each of the debtor's documents (LoadDocumentList with false), the record is
                // deleted before its file is sent to the Recycle Bin, with only error dialogs
                // shown. A failure stops the loop, and files already sent to the Recycle Bin stay
                // there.
                foreach (CourtDocInfo fr in CourtDocRepository.LoadDocumentList(debtorId, false))
                {
                    CourtDocRepository.DeleteDocument(fr.ID);
                    FileSystem.DeleteFile(fr.FilePath, UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin);
                }
            }
            catch (Exception x)
            {
                throw new Exception("Ошибка при очистке документов должника", x);
            }
        }

        private  void UpdateInteractionStatus(IDbTransaction transaction, ProcedureResult result, bool datamartAccept, bool galteNorAccept)
        {
            // Flag code: 1 for datamart only, 2 for GalteNor only, 3 for both, 0 for neither.
            byte type = 0;
            if (datamartAccept & galteNorAccept)
                type = (byte)3;
            else if (!datamartAccept & galteNorAccept)
                type = (byte)2;
            else if (datamartAccept && !galteNorAccept)
                type = (byte)1;
            else if (!datamartAccept && !galteNorAccept)
                type = (byte)0;

            try
            {
                // The byte goes to SaveStatusFlags; UpdateFoundationStatus computes the same byte
                // for SaveFoundationFlags.
                this.courtRepository.SaveStatusFlags(transaction, type, result);
            }
            catch (Exception x)
            {
                throw new Exception("Не удалось обновить данные о взаимодействии с третьими лицами", x);
            }
        }

        private  void UpdateFoundationStatus(IDbTransaction transaction, ProcedureResult result, bool datamartAccept, bool galteNorAccept)
        {
            // Same 0 to 3 code as UpdateInteractionStatus: 1 for datamart, 2 for GalteNor, both
            // added together when both are accepted.
            byte type = 0;
            if (datamartAccept & galteNorAccept)
                type = (byte)3;
            else if (!datamartAccept & galteNorAccept)
                type = (byte)2;
            else if (datamartAccept && !galteNorAccept)
                type = (byte)1;
            else if (!datamartAccept && !galteNorAccept)
                type = (byte)0;
            try
            {
                this.courtRepository.SaveFoundationFlags(transaction, type, result);
            }
            catch (Exception x)
            {
                throw new Exception("Не удалось обновить данные о взаимодействии с третьими лицами", x);
            }
        }

        /// <summary>Вставка данных об обмене данными</summary>
        /// <param name="transaction">Транзакция</param>
        /// <param name="debtorId">Идентификатор должника</param>
        /// <param name="settings">Настройки обмена данными</param>
        private void UpdateExchangeSettings(IDbTransaction transaction, Guid debtorId, DataExchangeSettingsExtended settings)
        {
            QueryResult e11 = RecordCommands.LoadByIdWithTransaction(debtorId, transaction);
            // Only the first row is used. Nothing is written when the lookup returns no rows or
            // when ef.z() is true.
            if (e11.A.k > 0)
            {
                var ef = e11.A[0];
                if (!ef.z())
                {
                    UserDataExchangeSettings uds = SettingsJson.Deserialize(ef.I);
                    uds.DownloadEfrsbMessage = settings.DownloadEfrsbMessage;
                    // Turning message download off also clears five automation options; turning it
                    // on leaves them as they were.
                    if (!settings.DownloadEfrsbMessage)
                    {
                        uds.AddElrolorOutcomes = false;
                        uds.AutomationEfrsbMessageInManagerProcedureProps = false;
                        uds.AutomationEfrsbMessageInMeetingProps = false;
                        uds.AutomationEfrsbMessageInCreditorClaimAboutInclusion = false;
                        uds.AutomationEfrsbMessageInCreditorClaimAboutReceiving = false;
                    }
                    // The other settings are read from the stored JSON and written back with it.
                    string json = SettingsJson.Serialize(uds);
                    RecordCommands.UpdateLabel(debtorId, json, transaction);
                }
            }
        }

        /// <summary>Обновление данных о должнике</summary>
        /// <param name="transaction">Транзакция</param>
        /// <param name="debtor">Данные о должнике</param>
        private void UpdateDebtor(IDbTransaction transaction, CourtDebtorInfo debtor)
        {
            try
            {
                // Blank OGRN and SNILS become string.Empty, and blank address parts become
                // Constants.Empty. The changes are made on the object passed in, so the caller
                // sees them too.
                if (string.IsNullOrEmpty(debtor.Ogrn))
                {
                    debtor.Ogrn = string.Empty;
                }
                if (string.IsNullOrEmpty(debtor.Snils))
                {
                    debtor.Snils = string.Empty;
                }
                debtor.Address.PostIndex = string.IsNullOrEmpty(debtor.Address.PostIndex) ? Constants.Empty : debtor.Address.PostIndex;
                debtor.Address.Subject = string.IsNullOrEmpty(debtor.Address.Subject) ? Constants.Empty : debtor.Address.Subject;
                debtor.Address.Area = string.IsNullOrEmpty(debtor.Address.Area) ? Constants.Empty : debtor.Address.Area;
                debtor.Address.City = string.IsNullOrEmpty(debtor.Address.City) ? Constants.Empty : debtor.Address.City;
                debtor.Address.Street = string.IsNullOrEmpty(debtor.Address.Street) ? Constants.Empty : debtor.Address.Street;
                debtor.Address.House = string.IsNullOrEmpty(debtor.Address.House) ? Constants.Empty : debtor.Address.House;
                debtor.Address.Building = string.IsNullOrEmpty(debtor.Address.Building) ? Constants.Empty : debtor.Address.Building;
                debtor.Address.Housing = string.IsNullOrEmpty(debtor.Address.Housing) ? Constants.Empty : debtor.Address.Housing;
                debtor.Address.Office = string.IsNullOrEmpty(debtor.Address.Office) ? Constants.Empty : debtor.Address.Office;
                // For a physical person, the full name is split on single spaces into last, first
                // and middle name. Extra words are ignored, and a shorter name leaves the
                // remaining fields unchanged; for example, a two-word name sets LastName and
                // FirstName and keeps MiddleName as it was.
                if (debtor.IsPhysical)
                {
                    //ФИО
                    string[] s = debtor.FullName.Split(' ');
                    if(s.Length > 0)
                        debtor.LastName = s[0];
                    if (s.Length > 1)
                        debtor.FirstName = s[1];
                    if (s.Length > 2)
                        debtor.MiddleName = s[2];
                }

                this.courtRepository.SaveDebtor(transaction, debtor, debtor.Id);
            }
            catch (Exception x)
            {
                throw new Exception("Не удалось обновить данные о должнике", x);
            }
        }

        private void UpdateCourtProcedure(IDbTransaction transaction, CourtProcedureInfo procedure)
        {
            try
            {
                // An empty FinishDate is filled from NextSessionDate before the time is merged in,
                // so it gets the date without the time.
                if (string.IsNullOrEmpty(procedure.FinishDate) && !string.IsNullOrEmpty(procedure.NextSessionDate))
                {
                    procedure.FinishDate = procedure.NextSessionDate;
                }
                string timeHours = procedure.NextSessionTimeHours;
                string timeMinuts = procedure.NextSessionTimeMinutes;
                if (!string.IsNullOrEmpty(timeHours) && !string.IsNullOrEmpty(timeMinuts))
                {
                    // The date and the hour and minute are joined as "date H:M" and parsed with
                    // ru-RU culture; for example, hours "14" and minutes "30" give that day at
                    // 14:30. The result is written back with ToString() in the current culture.
                    DateTime nsdt = Convert.ToDateTime((procedure.NextSessionDate + " " + timeHours + ":" + timeMinuts),
                        CultureInfo.CreateSpecificCulture("ru-RU"));
                    procedure.NextSessionDate = nsdt.ToString();
                }
                // Cost is normalised: a value that parses is rewritten with double.ToString() in
                // the current culture, and an empty or unparseable one becomes Constants.ZeroCost.
                // For example, "1500,50" under a comma-decimal culture becomes "1500,5".
                if (!string.IsNullOrEmpty(procedure.Cost))
                {
                    double cost = 0;
                    if (double.TryParse(procedure.Cost, out cost))
                    {
                        procedure.Cost = cost.ToString();
                    }
                    else
                    {
                        procedure.Cost = Constants.ZeroCost;
                    }
                }
                else
                {
                    procedure.Cost = Constants.ZeroCost;
                }
                this.courtRepository.SaveProcedure(transaction, procedure);
            }
            catch (Exception x)
            {
                throw new Exception("Не удалось обновить данные о судебной процедуре", x);
            }
        }

        public Guid SaveProcedureRecord(ProcedureResult result, Guid linkedId, IDbTransaction transact = null)
        {
            try
            {
                // The optional transaction is passed straight through, and linkedId is returned
                // exactly as given.
                this.courtRepository.UpdateLinkedIds(result.Id(), linkedId, transact);
                return linkedId;
            }
            catch (Exception x)
            {
                throw new Exception("Не удалось вставить данные упрощенные процедуры банкротства", x);
            }
        }

        private Guid SaveProcedureOwner(IDbTransaction transaction, ProcedureResult result, Guid ownerId)
        {
            try
            {
                // ownerId is returned exactly as given, so the caller can store it in the result.
                this.courtRepository.UpdateRecordOwner(transaction, result.Id(), ownerId);
                return ownerId;
            }
            catch (Exception x)
            {
                throw new Exception("Не удалось вставить данные упрощенные процедуры банкротства", x);
            }
        }  
    }

}
