/*
 * Searches the SPRAM database for deposits whose contract names match values from a ReportHeader
 * and, in IBR mode, whose address matches too. It can also write deposit details back as JSON.
 * FindDeposits builds one SQL text: a fixed base query plus an AND condition for each filled
 * search field. It picks the SQL text per condition through DatabaseHelpers.IsPostgres and binds
 * each search value as a parameter, with SplitAddress supplying the three address parts. Each
 * result pairs PP_RN with an InfoAboutDeposit parsed from EXT_INF, and SaveDepositInfo serializes
 * such an object back into EXT_INF together with isreceivedfull. Both public methods take an
 * optional transaction and wrap failures in DataMappingException.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using GARTARO.DBHelpers;
using App.DocumentScanning;
using App.Resources;
using App.Shared;
using Newtonsoft.Json;
using OBVEVO.Domain.ManagerProcedure;

namespace App.Messages
{
    /// <summary>
    /// Класс предназначен для работы с данными связанными с розничными вкладами.
    /// Позволяет выполнить поиск полученных средств или поиск связанной личной информации.
    /// </summary>
    internal class DepositInfoStore
    {
        /// <summary>
        /// Подключение в БД СПРАМ
        /// </summary>
        private IDbConnection spramConnection;

        /// <summary>
        /// Needed when _isIBR is false. FindDeposits then returns an empty list without it, or
        /// filters by BNK_SEC.BS_RN with it.
        /// </summary>
        private Guid? _regionCode;

        /// <summary>
        /// When true, no region condition is added, and JudgeName is used as an address filter
        /// instead.
        /// </summary>
        private bool _isIBR;

        /// <summary>
        /// Вид вклада - третье лицо.
        /// </summary>
        private readonly Guid retailDepositType_DepositeeType = new Guid(StringTable.CWm());

        /// <summary>
        /// Состояние вклада - Открыт.
        /// </summary>
        private readonly Guid retailDepositState_Open = new Guid(StringTable.Or());

        /// <summary>
        /// Состояние вклада - Закрыт.
        /// </summary>
        private readonly Guid retailDepositState_Closed = new Guid(StringTable.CWN());

        public DepositInfoStore(IDbConnection connection, bool isIBR,Guid? regionCode=null)
        {
            spramConnection = connection;
            _regionCode = regionCode;
            _isIBR = isIBR;
        }

        /// <summary>
        /// Загрузить список вкладов связанных с введеной личной информацией
        /// в <paramref name="searchCriteria"/>.
        /// Загружает из БД СПРАМ.
        /// </summary>
        public List<KeyValuePair<Guid, InfoAboutDeposit>> FindDeposits(ReportHeader searchCriteria, IDbTransaction transaction = null)
        {
            // ClaimNumber is mandatory: a null, empty or whitespace value returns an empty list
            // without touching the database.
            if (string.IsNullOrWhiteSpace(searchCriteria.ClaimNumber()))
                return new List<KeyValuePair<Guid, InfoAboutDeposit>>();

            // At least one of CaseId or CourtName must also be filled, so ClaimNumber alone never
            // reaches the query.
            if (string.IsNullOrWhiteSpace(searchCriteria.CaseId()) && string.IsNullOrWhiteSpace(searchCriteria.CourtName()))
                return new List<KeyValuePair<Guid, InfoAboutDeposit>>();

            // Outside IBR mode the region condition below reads _regionCode.Value, so a missing
            // region ends the search here with an empty list.
            if (!_isIBR && !_regionCode.HasValue)
                return new List<KeyValuePair<Guid, InfoAboutDeposit>>();

            // The command is created before the try and disposed by the using block further down.
            // Parameters are attached to it while the SQL text is still being built.
            var command = spramConnection.CreateCommand();

            StringBuilder query = null;
            // The base query returns DISTINCT pairs of PP_RN and EXT_INF. It covers contracts of
            // the type in retailDepositType_DepositeeType whose state is retailDepositState_Open
            // or retailDepositState_Closed. Persons must have the class code 'natural' and name
            // rows the deleted code 'act'. Each optional condition below is appended after ' AND
            // '.
            query = new StringBuilder(
                @"SELECT DISTINCT SF_PRPERSON.PP_RN, SF_CONTRA.EXT_INF FROM SPRAM.SF_CONTRA
                        INNER JOIN SPRAM.BNK_SEC ON SPRAM.BNK_SEC.BS_RN = SPRAM.SF_CONTRA.CN_SCBNKSEC
                        INNER JOIN SPRAM.SF_CONTRA_NAME ON SPRAM.SF_CONTRA_NAME.CTN_CONTRAREFER = SPRAM.SF_CONTRA.CN_REFER
                        INNER JOIN SPRAM.SF_PRPERSON ON SPRAM.SF_PRPERSON.PP_RN = SPRAM.SF_CONTRA_NAME.CTN_PRPERSONCODE
                        INNER JOIN SPRAM.CODE_VARIANTS cv_pp_ca on SPRAM.SF_PRPERSON.PP_CLASS = cv_pp_ca.CV_VARIANTID
                        INNER JOIN SPRAM.CODE_VARIANTS cv_ctn_d on SPRAM.SF_CONTRA_NAME.CTN_DELETED = cv_ctn_d.CV_VARIANTID
                        WHERE SPRAM.SF_CONTRA.CN_C_TYPECODE = @retailDepositType_DepositeeType
                        AND SPRAM.SF_CONTRA.CN_C_STCODE IN (@retailDepositState_Open, @retailDepositState_Closed)
                        AND cv_pp_ca.CV_CODEINT = 'natural'
                        AND cv_ctn_d.CV_CODEINT = 'act'");

            DBCommandsHelper.AddParameterWithValue(command, "@retailDepositType_DepositeeType", DbType.Guid, retailDepositType_DepositeeType);
            DBCommandsHelper.AddParameterWithValue(command, "@retailDepositState_Open", DbType.Guid, retailDepositState_Open);
            DBCommandsHelper.AddParameterWithValue(command, "@retailDepositState_Closed", DbType.Guid, retailDepositState_Closed);
            DBCommandsHelper.AddParameterWithValue(command, "@currentDate", DbType.DateTime, DateTime.Now.Date);

            if (!string.IsNullOrEmpty(searchCriteria.CaseId()))
            {
                query.Append(" AND ");
                // The like pattern is the CaseId value exactly as given. No % is added here, so
                // without wildcards from the caller this is an exact surname comparison.
                query.AppendLine("SPRAM.SF_CONTRA_NAME.CTN_SURNAME like @secondSurname_surname");
                DBCommandsHelper.AddParameterWithValue(command, "@secondSurname_surname", DbType.String, searchCriteria.CaseId());
            }

            if (!string.IsNullOrEmpty(searchCriteria.ReportPeriod()))
            {
                query.Append(" AND ");
                // Both condition texts and the parameter name come from StringTable. The branch
                // only chooses which of the two texts is appended.
                if (DatabaseHelpers.IsPostgres(spramConnection))
                {
                    query.AppendLine(StringTable.cmD());
                }
                else
                {
                    query.AppendLine(StringTable.cmd());
                }

                DBCommandsHelper.AddParameterWithValue(command, StringTable.aMZ(), DbType.String, searchCriteria.ReportPeriod());
            }

            if (!string.IsNullOrEmpty(searchCriteria.CourtName()))
            {
                query.Append(" AND ");
                if (DatabaseHelpers.IsPostgres(spramConnection))
                {
                    query.AppendLine(StringTable.cmE());
                }
                else
                {
                    query.AppendLine(StringTable.cme());
                }

                DBCommandsHelper.AddParameterWithValue(command, StringTable.cmF(), DbType.String, searchCriteria.CourtName());
            }

            if (!string.IsNullOrEmpty(searchCriteria.ClaimNumber()))
            {
                query.Append(" AND ");
                if (DatabaseHelpers.IsPostgres(spramConnection))
                {
                    // The inner regexp_replace puts a backslash before each regex metacharacter in
                    // CTN_SURNAME0, so the surname is used literally in a pattern anchored at the
                    // start of CTN_Name. The outer function's result is compared with the
                    // ClaimNumber value by like.
                    query.AppendLine("regexp_replace(spram.SF_CONTRA_NAME.CTN_Name,'^'||regexp_replace(CTN_SURNAME0, '([.|\\/{}?+*\\\\\\^$\\[\\])]){1}', '\\\\$1', 1, 0, 'mi')||'($|\\s)+')  like  @searchCriteria_MiddleName");
                }
                else
                {
                    query.AppendLine("public_func_replace(spram.SF_CONTRA_NAME.CTN_Name, concat('^', regexp_replace(CTN_SURNAME0, '([.|\\/{}?+*\\\\\\^$\\[\\])]){1}', '\\\\$1'))  like @searchCriteria_MiddleName");
                }

                DBCommandsHelper.AddParameterWithValue(command, "@searchCriteria_MiddleName", DbType.String, searchCriteria.ClaimNumber());
                DBCommandsHelper.AddParameterWithValue(command, " @searchCriteria_MiddleName1", DbType.String, searchCriteria.ClaimNumber());
            }

            if (!_isIBR)
            {
                query.Append(" AND ");
                query.AppendLine("SPRAM.BNK_SEC.BS_RN = @regionCode");
                // Value cannot throw here, because the early return above requires a region
                // whenever _isIBR is false.
                DBCommandsHelper.AddParameterWithValue(command, "@regionCode", DbType.Guid, _regionCode.Value);
            }

            // In IBR mode JudgeName is read as an address and split into region, district and
            // city. Each non-empty part adds its own like condition, so an empty address part adds
            // nothing.
            if (_isIBR && !string.IsNullOrEmpty(searchCriteria.JudgeName()))
            {
                StringBuilder specifiedAddress = new StringBuilder();

                string region = null;
                string disctrict = null;
                string city = null;

                SplitAddress(searchCriteria.JudgeName(), out region, out disctrict, out city);

                if (!string.IsNullOrEmpty(region))
                {
                    specifiedAddress.Append(" AND ");
                    if (DatabaseHelpers.IsPostgres(spramConnection))
                    {
                        // Builds ',ADDRESS1,ADDRESS2,ADDRESS3,ADDRESS4' with each part trimmed, so
                        // a pattern can match one part by the commas around it. The region value
                        // is bound as given, with no wildcards added.
                        specifiedAddress.Append("concat(concat(concat(concat(concat(concat(','||trim(spram.sf_prAddress.ADDRESS1),',') ||trim(spram.sf_prAddress.ADDRESS2)),',')||trim(spram.sf_prAddress.ADDRESS3)),',')||trim(spram.sf_prAddress.ADDRESS4)) like @addrPrAddress1");
                    }
                    else
                    {
                        specifiedAddress.Append("concat_ws(',', concat(',', spram.sf_prAddress.ADDRESS1), spram.sf_prAddress.ADDRESS2, spram.sf_prAddress.ADDRESS3, spram.sf_prAddress.ADDRESS4) like @addrPrAddress1");
                    }

                    DBCommandsHelper.AddParameterWithValue(command, "@addrPrAddress1", DbType.String, region);
                }

                if (!string.IsNullOrEmpty(disctrict))
                {
                    specifiedAddress.Append(" AND ");
                    if (DatabaseHelpers.IsPostgres(spramConnection))
                    {
                        specifiedAddress.Append("concat(concat(concat(concat(concat(concat(','||trim(spram.sf_prAddress.ADDRESS1),',') ||trim(spram.sf_prAddress.ADDRESS2)),',')||trim(spram.sf_prAddress.ADDRESS3)),',')||trim(spram.sf_prAddress.ADDRESS4)) like @addrPrAddress2");
                    }
                    else
                    {
                        specifiedAddress.Append("concat_ws(',',concat(',' , spram.sf_prAddress.ADDRESS1), spram.sf_prAddress.ADDRESS2, spram.sf_prAddress.ADDRESS3, spram.sf_prAddress.ADDRESS4) like @addrPrAddress2");
                    }

                    DBCommandsHelper.AddParameterWithValue(command, "@addrPrAddress2", DbType.String, disctrict);
                }

                if (!string.IsNullOrEmpty(city))
                {
                    specifiedAddress.Append(" AND ");
                    if (DatabaseHelpers.IsPostgres(spramConnection))
                    {
                        specifiedAddress.Append("concat(concat(concat(concat(concat(concat(','||trim(spram.sf_prAddress.ADDRESS1),',') ||trim(spram.sf_prAddress.ADDRESS2)),',')||trim(spram.sf_prAddress.ADDRESS3)),',')||trim(spram.sf_prAddress.ADDRESS4)) like @addrPrAddress3");
                    }
                    else
                    {
                        specifiedAddress.Append("concat_ws(',',concat(',' , spram.sf_prAddress.ADDRESS1), spram.sf_prAddress.ADDRESS3, spram.sf_prAddress.ADDRESS4) like @addrPrAddress3");
                    }

                    DBCommandsHelper.AddParameterWithValue(command, "@addrPrAddress3", DbType.String, city);
                }

                // The address conditions are collected separately and appended as one block after
                // the region condition.
                query.Append(specifiedAddress.ToString());
            }

            try
            {
                List<KeyValuePair<Guid, InfoAboutDeposit>> result = new List<KeyValuePair<Guid, InfoAboutDeposit>>();
                using (command)
                {
                    command.CommandText = query.ToString();
                    // A null transaction runs the command outside any transaction.
                    command.Transaction = transaction;
                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {

                            Guid key = DBCommandsHelper.ReadOrDefault<Guid>(reader, "PP_RN", default(Guid));
                            string depositInfo = DBCommandsHelper.ReadOrDefault<string>(reader, "EXT_INF", string.Empty);

                            // Rows with EXT_INF JSON are kept only when TransferInFavorOfAU is
                            // true. Rows without it are always kept, with a default object that
                            // has TransferInFavorOfAU true and TransferredToDeposit 25000, the
                            // same default DepositRecordRepository.Deserialize builds.
                            if (!string.IsNullOrEmpty(depositInfo))
                            {
                                InfoAboutDeposit infoAboutDeposit = JsonConvert.DeserializeObject<InfoAboutDeposit>(depositInfo);
                                if (infoAboutDeposit.TransferInFavorOfAU)
                                {
                                    result.Add(new KeyValuePair<Guid, InfoAboutDeposit>(key, infoAboutDeposit));
                                }
                            }
                            else
                            {
                                InfoAboutDeposit infoAboutDeposit = new InfoAboutDeposit()
                                {
                                    TransferInFavorOfAU = true,
                                    TransferredToDeposit = 25000
                                };
                                result.Add(new KeyValuePair<Guid, InfoAboutDeposit>(key, infoAboutDeposit));
                            }
                        }
                    }
                }
                return result;
            }
            catch (Exception ex)
            {
                // Any failure inside the try, including malformed JSON, surfaces as
                // DataMappingException with the original as inner exception.
                throw new DataMappingException("Возникла ошибка при получении списка вкладов", ex);
            }
        }

        /// <summary>
        /// Collapses runs of whitespace to one space, then tries the StringTable pattern
        /// case-insensitively. When it matches, groups 1 to 3 give region, district and city, and a
        /// group that did not take part yields an empty string.
        /// </summary>
        private void SplitAddress(string address, out string region, out string district, out string city)
        {
            string replacedAddress = Regex.Replace(address.Trim(), @"\s+", " ");
            string pattern = StringTable.bDW();
            Match m = Regex.Match(replacedAddress, pattern, RegexOptions.IgnoreCase);
            if (m.Success)
            {
                region = m.Groups[1].Value;
                district = m.Groups[2].Value;
                city = m.Groups[3].Value;

                return;
            }

            // Fallback: the first word is the region, the second the district, and the rest joined
            // by spaces the city. Example: 'A  B C D' becomes 'A B C D', so region 'A', district
            // 'B', city 'C D'. A single word leaves district and city empty.
            string[] addressSplitted = replacedAddress.Split(' ');
            region = addressSplitted.Length > 0 ? addressSplitted[0] : string.Empty;
            district = addressSplitted.Length > 1 ? addressSplitted[1] : string.Empty;
            city = addressSplitted.Length > 2 ? string.Join(" ", addressSplitted.Skip(2)) : string.Empty;
        }

        /// <summary>
        /// Overwrites EXT_INF with the JSON of depositInfo and sets isreceivedfull from
        /// IsDepositActionsFinished. A null depositInfo writes NULL and false. Unlike
        /// DepositRecordRepository.UpdateDepositInfo, this also writes isreceivedfull, the column
        /// ReadOneModel reads back into IsDepositActionsFinished.
        /// </summary>
        public void SaveDepositInfo(InfoAboutDeposit depositInfo, Guid depositCode, IDbTransaction transaction = null)
        {
            string query = @"UPDATE SPRAM.SF_CONTRA
                             SET EXT_INF = @depositExtInfo, isreceivedfull = @isreceivedfull
                             WHERE CN_REFER = @depositCode";

            try
            {
                using (var command = spramConnection.CreateCommand())
                {
                    command.CommandText = query;
                    command.Transaction = transaction;


                    if (depositInfo != null)
                    {
                        DBCommandsHelper.AddParameterWithValue(command, "@depositExtInfo", DbType.String, JsonConvert.SerializeObject(depositInfo));
                    }
                    else
                    {
                        DBCommandsHelper.AddParameterWithValue(command, "@depositExtInfo", DbType.String, DBNull.Value);
                    }

                    DBCommandsHelper.AddParameterWithValue(command, "@isreceivedfull", DbType.Boolean, depositInfo != null && depositInfo.IsDepositActionsFinished);
                    DBCommandsHelper.AddParameterWithValue(command, "@depositCode", DbType.Guid, depositCode);

                    // The affected row count is not checked, so an unknown depositCode updates
                    // nothing and raises no error.
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DataMappingException("Возникла ошибка сохранении информации о средствах, потраченных на счетах физических лиц", ex);
            }
        }
    }
}
