/*
 * Reads and writes deposit rows in SPRAM. GetAllRecords turns the rows of a StringTable query into
 * ProcedureItem models. GetDepositInfo and UpdateDepositInfo read and replace the EXT_INF JSON of
 * one contract by CN_REFER. ReadOneModel maps a row and calls Deserialize, which substitutes a
 * default object when EXT_INF is empty, and rows whose info has TransferInFavorOfAU false are
 * dropped. Each public method takes an optional transaction, so DepositCache.MarkReceived can read
 * and write within one transaction, and wraps failures in DataMappingException.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using App.DocumentScanning;
using App.Resources;
using App.Shared;
using Newtonsoft.Json;
using OBVEVO.Domain.ManagerProcedure;

namespace App.Messages
{
    internal class DepositRecordRepository
    {
        private IDbConnection spramConnection;
        
        public DepositRecordRepository(IDbConnection connection)
        {
            spramConnection = connection;
        }

        /// <summary>
        /// Loads every matching row, narrowed to one region when regionCode has a value. Results
        /// are sorted by DateCloseProcedure, newest first, then by ProcedureName, so rows with no
        /// dates (DateTime.MinValue) come last.
        /// </summary>
        public List<ProcedureItem> GetAllRecords(Guid? regionCode = null, IDbTransaction transaction = null)
        {
            Guid depTypeDepositee = DatabaseHelpers.GetGuid(DatabaseHelpers.DocumentKind.TypeFive);
            Guid depStateOpen = DatabaseHelpers.GetGuid(DatabaseHelpers.DocumentKind.TypeFiveAlt);
            Guid depStateDeleted = DatabaseHelpers.GetGuid(DatabaseHelpers.DocumentKind.TypeSix);

            List<ProcedureItem> result = new List<ProcedureItem>();
            string query = StringTable.cmP();
            if (regionCode.HasValue)
            {
                // The region condition is appended only when a region is given, and its parameter
                // is bound only in the same case below, so the two must stay paired.
                query += StringTable.cmp();
            }

            try
            {
                using (IDbCommand command = this.spramConnection.CreateCommand())
                {
                    command.CommandText = query;
                    command.Transaction = transaction;

                    DatabaseHelpers.AddTypedParameter(command, "@retailDepositType_DepositeeType", DbType.Guid, depTypeDepositee);
                    DatabaseHelpers.AddTypedParameter(command, "@retailDepositState_Open", DbType.Guid, depStateOpen);
                    DatabaseHelpers.AddTypedParameter(command, "@retailDepositState_Closed", DbType.Guid, depStateDeleted);
                    DatabaseHelpers.AddTypedParameter(command, "currentDate", DbType.DateTime, DateTime.Now.Date);
                    if (regionCode.HasValue)
                    {
                        DatabaseHelpers.AddTypedParameter(command, "regionCode", DbType.Guid, regionCode.Value);
                    }

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            ProcedureItem model = ReadOneModel(reader);
                            // A null model means the row's info has TransferInFavorOfAU false;
                            // such rows are left out.
                            if (model != null)
                            {
                                result.Add(model);
                            }
                        }
                    }
                }
                return result.OrderByDescending(i => i.DateCloseProcedure).ThenBy(i => i.ProcedureName).ToList();
            }
            catch (Exception ex)
            {
                throw new DataMappingException(StringTable.cmQ(), ex);
            }
        }

        /// <summary>
        /// Returns null before reading further columns when TransferInFavorOfAU is false. Nullable
        /// columns are checked with IsDBNull, while PP_RN and the StringTable flag column are cast
        /// directly and must not be NULL.
        /// </summary>
        private ProcedureItem ReadOneModel(IDataReader reader)
        {
            ProcedureItem model = new ProcedureItem();

            string depositInfo = null;
            InfoAboutDeposit infoAboutDeposit = null;
            if (!reader.IsDBNull(reader.GetOrdinal("EXT_INF")))
            {
                depositInfo = reader["EXT_INF"].ToString();
            }
            infoAboutDeposit = Deserialize(depositInfo);

            if (!infoAboutDeposit.TransferInFavorOfAU)
                return null;

            model.ManProcId = (Guid)reader["PP_RN"];

            if (!reader.IsDBNull(reader.GetOrdinal("isreceivedfull")))
            {
                infoAboutDeposit.IsDepositActionsFinished = (bool)reader["isreceivedfull"];
            }
            else
            {
                // A NULL isreceivedfull counts as not finished.
                infoAboutDeposit.IsDepositActionsFinished = false;
            }

            string surname = null;
            if (!reader.IsDBNull(reader.GetOrdinal("CTN_SURNAME")))
            {
                surname = reader["CTN_SURNAME"].ToString();
            }

            string name = null;
            if (!reader.IsDBNull(reader.GetOrdinal("CTN_NAME")))
            {
                name = reader["CTN_NAME"].ToString();
            }

            DateTime? firstDate = null;
            if (!reader.IsDBNull(reader.GetOrdinal(StringTable.vo())))
            {
                firstDate = (DateTime)reader[StringTable.vo()];
            }

            DateTime? secondDate = null;
            if (!reader.IsDBNull(reader.GetOrdinal(StringTable.aoj())))
            {
                secondDate = (DateTime)reader[StringTable.aoj()];
            }

            bool isClosed = (bool)reader[StringTable.blN()];

            // Surname and name are joined by a space and trimmed, so a missing part leaves no
            // stray space: surname 'X' with a null name gives 'X', and both null give ''.
            model.ProcedureName = string.Concat(surname, " ", name).Trim();

            // The second date takes priority over the first. With neither, DateTime.MinValue is
            // used, which puts the item last in GetAllRecords' ordering.
            if (secondDate.HasValue || firstDate.HasValue)
            {
                model.DateCloseProcedure = secondDate.HasValue ? secondDate.Value : firstDate.Value;
            }
            else
            {
                model.DateCloseProcedure = DateTime.MinValue;
            }

            model.SumOnDeposit = infoAboutDeposit.TransferredToDeposit;
            model.IsReceived = infoAboutDeposit.IsReceived;
            model.IsClosed = isClosed;

            return model;
        }

        /// <summary>
        /// An empty or NULL EXT_INF yields a default with TransferInFavorOfAU true and
        /// TransferredToDeposit 25000, so such rows are kept rather than dropped. Malformed JSON
        /// throws from Json.NET and is wrapped by the calling method.
        /// </summary>
        private InfoAboutDeposit Deserialize(string depositInfo)
        {
            InfoAboutDeposit infoAboutDeposit = null;
            if (!string.IsNullOrEmpty(depositInfo))
            {
                infoAboutDeposit = JsonConvert.DeserializeObject<InfoAboutDeposit>(depositInfo);
            }
            else
            {
                infoAboutDeposit = new InfoAboutDeposit()
                {
                    TransferInFavorOfAU = true,
                    TransferredToDeposit = 25000
                };
            }
            return infoAboutDeposit;
        }

        /// <summary>
        /// Returns null when no row has the given CN_REFER. Otherwise it returns the parsed
        /// EXT_INF, or the Deserialize default when the column is empty. Only the first row read is
        /// used.
        /// </summary>
        public InfoAboutDeposit GetDepositInfo(Guid depositCode, IDbTransaction transaction = null)
        {
            string query = @"SELECT EXT_INF
                            FROM SPRAM.SF_CONTRA
                            WHERE CN_REFER = @depositCode";
            try
            {
                InfoAboutDeposit infoAboutDeposit = null;
                using (IDbCommand command = spramConnection.CreateCommand())
                {
                    command.CommandText = query;
                    command.Transaction = transaction;
                    DatabaseHelpers.AddTypedParameter(command, "@depositCode", DbType.Guid, depositCode);
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            string depositInfo = null;
                            if (!reader.IsDBNull(reader.GetOrdinal("EXT_INF")))
                            {
                                depositInfo = reader["EXT_INF"].ToString();
                            }

                            infoAboutDeposit = Deserialize(depositInfo);
                        }
                    }
                }
                return infoAboutDeposit;
            }
            catch (Exception ex)
            {
                throw new DataMappingException("Возникла ошибка при получении информации о средствах, потраченных на счетах физических лиц", ex);
            }
        }

        /// <summary>
        /// Replaces EXT_INF only and leaves isreceivedfull unchanged. A null depositInfo writes
        /// NULL, which a later read turns back into the 25000 default from Deserialize.
        /// </summary>
        public void UpdateDepositInfo(Guid depositCode, InfoAboutDeposit depositInfo, IDbTransaction transaction = null)
        {
            string query = @"UPDATE SPRAM.SF_CONTRA
                             SET EXT_INF = @depositExtInfo
                             WHERE CN_REFER = @depositCode";
            try
            {
                using (IDbCommand command = spramConnection.CreateCommand())
                {
                    command.CommandText = query;
                    command.Transaction = transaction;

                    if (depositInfo != null)
                    {
                        DatabaseHelpers.AddTypedParameter(command, "@depositExtInfo", DbType.String, JsonConvert.SerializeObject(depositInfo));
                    }
                    else
                    {
                        DatabaseHelpers.AddTypedParameter(command, "@depositExtInfo", DbType.String, DBNull.Value);
                    }
                    DatabaseHelpers.AddTypedParameter(command, "@depositCode", DbType.Guid, depositCode);

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DataMappingException("Возникла ошибка при получении информации о средствах, потраченных на счетах физических лиц", ex);
            }

        }

    }
}
