/*
 * Reads and writes mass-payment data for one registry over a single shared IDbConnection. It loads
 * accounting groups and applicant details, builds the registry's claim list with remaining amounts
 * and displayed queue numbers, totals a creditor's payments, and saves a repayment registry.
 * GetPaymentClaims runs its reads in one ReadCommitted transaction, in a fixed order: applied
 * flag, payment records, claim rows, a date filter, then the remaining amount and the queue
 * mapping. ApplyRepayment maps displayed queues back to stored codes, then inserts each claim
 * through InsertRepaymentClaim in one transaction and rolls back on any failure. Stored queue
 * codes 11–15 mark current claims and are shown as 1–5.
 */
using GARTARO.Domain;
using AmaCore;
using App.Dialogs2;
using App.DocumentScanning;
using App.Resources;
using OBVEVO.Domain.Bank;
using OBVEVO.Domain.MassPayment;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

namespace App.Browsing
{
    /// <summary>
    /// Репозиторий, инкапсулирующий доступ к данным для массовых выплат
    /// </summary>
    internal sealed class MassPaymentRepository : IMassPaymentService
    {
        /// <summary>
        /// Shared by every method. The class never opens, closes or disposes it, so the caller owns
        /// its lifetime and state. Transactions are begun on it directly.
        /// </summary>
        private readonly IDbConnection Connection;

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="connection">Соединение с БД</param>
        public MassPaymentRepository(IDbConnection connection)
        {
            // No null check is made here, so a null connection only fails at the first command or
            // transaction created from it.
            Connection = connection;
        }

        #region Методы чтения

        /// <summary>
        /// Получение информации по бюджетным группам заявителя
        /// </summary>
        /// <param name="applicantId">Идентификатор заявителя</param>
        /// <returns>Список бюджетных групп, к которым привязан заявитель</returns>
        public IList<AccountingEntry> LoadAccountingGroups(Guid applicantId)
        {
            // The SQL text is the concatenation of six fragments in a fixed order. Reordering or
            // dropping one changes the statement sent to the database.
            var strbCmdText = new StringBuilder();

            strbCmdText.Append(StringTable.SelectBudgetAssignmentsOfCreditor_1());
            strbCmdText.Append(StringTable.SelectBudgetAssignmentsOfCreditor_2());
            strbCmdText.Append(StringTable.SelectBudgetAssignmentsOfCreditor_3());
            strbCmdText.Append(StringTable.SelectBudgetAssignmentsOfCreditor_4());
            strbCmdText.Append(StringTable.SelectBudgetAssignmentsOfCreditor_5());
            strbCmdText.Append(StringTable.SelectBudgetAssignmentsOfCreditor_6());

            var assignments = new CreditorBudgetAssignments();
            // The mapping sends the adapter's default result table into the typed creditor-budget
            // table of the dataset. Without it, Fill would create a separate table and
            // CreditorBudgetAssignment would stay empty.
            var dataAdapter = DatabaseHelpers.CreateAdapter(Connection);
            dataAdapter.TableMappings.Add(StringTable.DefaultTableName(), StringTable.CreditorBudgetTableName());

            IDbCommand command;

            try
            {
                // The same command goes to both the adapter and a local variable, so the using
                // block disposes it once Fill has run.
                dataAdapter.SelectCommand = command = Connection.CreateCommand();
                using (command)
                {
                    dataAdapter.SelectCommand.CommandText = strbCmdText.ToString();
                    // The applicant id is bound under the LocalText649 parameter name. Most
                    // queries in this class bind their main id under that same name.
                    DatabaseHelpers.AddParameter(dataAdapter.SelectCommand, StringTable.LocalText649(), DatabaseHelpers.ToDbValue(applicantId));
                    dataAdapter.Fill(assignments);
                }
            }
            catch (Exception ex)
            {
                // Any load failure is rethrown as a plain Exception whose message is built from
                // LoadBudgetGroupsError and the cause's message text. The cause itself is not
                // attached as the inner exception.
                throw new Exception(string.Format(StringTable.LoadBudgetGroupsError(), ex.Message));
            }

            var result = new List<AccountingEntry>();

            // Each row of the filled typed table becomes one AccountingEntry, in the order the
            // query returned the rows.
            foreach (CreditorBudgetAssignments.FundingRow row in assignments.CreditorBudgetAssignment)
            {
                var item = new AccountingEntry();

                item.ParentId = row.AccountingGroupId;
                item.Label = row.Name;
                item.EntryId = row.Id;

                // A null group code, or a number with no AccountingGroupsEnum member, becomes
                // NotDefined instead of an undefined enum value. For example, a stored code absent
                // from the enum yields NotDefined.
                if (!row.IsAccountingGroupsNull() && Enum.IsDefined(typeof (AccountingGroupsEnum), row.AccountingGroups))
                {
                    item.Group = (AccountingGroupsEnum) row.AccountingGroups;
                }
                else
                {
                    item.Group = AccountingGroupsEnum.NotDefined;
                }

                result.Add(item);
            }

            // An empty list is returned when the applicant has no assignment rows.
            return result;
        }

        /// <summary>
        /// Получение информации по включённым в реестр требованиям
        /// </summary>
        /// <param name="registryId">Идентификатор реестра</param>
        /// <param name="transaction">Транзакция</param>
        /// <returns>Информация по требованиям</returns>
        private IEnumerable<MassPaymentClaimInfo> GetClaimsInfo(Guid registryId, IDbTransaction transaction)
        {
            // Only the first fragment depends on the database provider. All later fragments are
            // shared by both variants.
            var strbCmdText = new StringBuilder();

            // The PostgreSQL fragment is used when DatabaseHelpers reports a PostgreSQL
            // connection. Any other connection gets the Oracle-named fragment.
            if (DatabaseHelpers.IsPostgres(Connection))
            {
                strbCmdText.Append(StringTable.SelectFromRegistryInclusionForRegistry_PostgreSQL_1());
            }
            else
            {
                strbCmdText.Append(StringTable.SelectFromRegistryInclusionForRegistry_Oracle_1());
            }

            strbCmdText.Append(StringTable.SelectFromRegistryInclusionForRegistry_2());
            strbCmdText.Append(StringTable.SelectFromRegistryInclusionForRegistry_3());
            strbCmdText.Append(StringTable.SelectFromRegistryInclusionForRegistry_4());
            // LocalText690 is spliced between fragments 4 and 5, so its position in the statement
            // matters.
            strbCmdText.Append(StringTable.LocalText690());
            strbCmdText.Append(StringTable.SelectFromRegistryInclusionForRegistry_5());
            strbCmdText.Append(StringTable.SelectFromRegistryInclusionForRegistry_6());
            strbCmdText.Append(StringTable.SelectFromRegistryInclusionForRegistry_7());
            strbCmdText.Append(StringTable.SelectFromRegistryInclusionForRegistry_8());
            strbCmdText.Append(StringTable.SelectFromRegistryInclusionForRegistry_9());
            strbCmdText.Append(StringTable.SelectFromRegistryInclusionForRegistry_10());
            strbCmdText.Append(StringTable.SelectFromRegistryInclusionForRegistry_11());
            strbCmdText.Append(StringTable.SelectFromRegistryInclusionForRegistry_12());
            strbCmdText.Append(StringTable.SelectFromRegistryInclusionForRegistry_13());
            strbCmdText.Append(StringTable.SelectFromRegistryInclusionForRegistry_14());

            // The reference type id is parsed before the try block. A value that is not a GUID
            // would throw FormatException unwrapped.
            var isAUTypeEtalonGuid = new Guid(StringTable.LocalText654());
            var result = new List<MassPaymentClaimInfo>();
            // Declared outside the try so that the catch block can close a reader that is still
            // open.
            IDataReader dataReader = null;

            try
            {
                using (var command = Connection.CreateCommand())
                {
                    command.CommandText = strbCmdText.ToString();
                    // Enlists the read in the caller's transaction, so it sees the same
                    // ReadCommitted snapshot rules as the other reads in GetPaymentClaims.
                    command.Transaction = transaction;

                    var registryIdParamater = command.CreateParameter();
                    registryIdParamater.ParameterName = StringTable.LocalText649();
                    registryIdParamater.DbType = DbType.Guid;
                    registryIdParamater.Value = registryId;
                    command.Parameters.Add(registryIdParamater);

                    using (dataReader = command.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            var item = new MassPaymentClaimInfo();
                            string surname = string.Empty;
                            string name = string.Empty;
                            string patName = string.Empty;

                            Guid? typeIdNullable;
                            typeIdNullable = null;
                            Guid? isFirstOrLastByPartsNullable;
                            isFirstOrLastByPartsNullable = null;
                            var bankDetails = new BankDetailsInfo();
                            bool isBankDetailsStructured = false;

                            // Columns are matched by name, not position, so the query may reorder
                            // them freely. Columns that match no branch are ignored.
                            for (int i = 0; i < dataReader.FieldCount; ++i)
                            {
                                // Пустые значения по null столбцам пропускаем
                                if (dataReader.IsDBNull(i))
                                {
                                    continue;
                                }

                                // Every branch below compares against a StringTable value. A
                                // renamed column silently leaves its property at its default.
                                string strColName = dataReader.GetName(i);

                                if (strColName == StringTable.CachedString708())
                                {
                                    item.DBClaimQueue = dataReader.GetInt32(i);
                                }
                                else if (strColName == StringTable.ClaimPartColumn())
                                {
                                    item.ClaimPart = dataReader.GetInt32(i);
                                }
                                else if (strColName == StringTable.LocalText699())
                                {
                                    item.ClaimSum = dataReader.GetDecimal(i);
                                }
                                else if (strColName == StringTable.LocalText696())
                                {
                                    item.ClaimId = dataReader.GetGuid(i);
                                }
                                else if (strColName == StringTable.LocalText697())
                                {
                                    item.CreditorRegistryId = dataReader.GetGuid(i);
                                }
                                else if (strColName == StringTable.LocalText704())
                                {
                                    surname = dataReader.GetString(i);
                                }
                                else if (strColName == StringTable.LocalText705())
                                {
                                    name = dataReader.GetString(i);
                                }
                                else if (strColName == StringTable.LocalText706())
                                {
                                    patName = dataReader.GetString(i);
                                }
                                else if (strColName == StringTable.ClaimGroupIdColumn())
                                {
                                    item.ClaimGroupId = dataReader.GetGuid(i);
                                }
                                else if (strColName == StringTable.LastByPartsColumn())
                                {
                                    // Only whether this column is non-null matters. The Guid read
                                    // here is used solely to force ClaimPart to 3 below.
                                    isFirstOrLastByPartsNullable = dataReader.GetGuid(i);
                                }
                                else if (strColName == StringTable.ClaimDateColumn())
                                {
                                    item.ClaimDateVal = dataReader.GetDateTime(i);
                                }
                                else if (strColName == StringTable.LocalText700())
                                {
                                    item.DateInVal = dataReader.GetDateTime(i);
                                }
                                else if (strColName == StringTable.LocalText707())
                                {
                                    typeIdNullable = dataReader.GetGuid(i);
                                }
                                else if (strColName == StringTable.LocalText702())
                                {
                                    item.INN = dataReader.GetString(i);
                                }
                                else if (strColName == StringTable.LocalText703())
                                {
                                    item.OGRN = dataReader.GetString(i);
                                }
                                else if (strColName == StringTable.IsBankDetailsStructuredColumn())
                                {
                                    // признак структурированного варианта
                                    isBankDetailsStructured = dataReader.GetBoolean(i);
                                }
                                else if (strColName == StringTable.UnstructuredBankDetailsColumn())
                                {
                                    bankDetails.UnstructuredDetails = dataReader.GetString(i);
                                }
                                else if (strColName == StringTable.BankBranchColumn())
                                {
                                    bankDetails.Branch = dataReader.GetString(i);
                                }
                                else if (strColName == StringTable.BankNameColumn())
                                {
                                    bankDetails.Name = dataReader.GetString(i);
                                }
                                else if (strColName == StringTable.BikColumn())
                                {
                                    bankDetails.BIK = dataReader.GetString(i);
                                }
                                else if (strColName == StringTable.CorrespondentAccountColumn())
                                {
                                    bankDetails.CorrespondentAccount = dataReader.GetString(i);
                                }
                                else if (strColName == StringTable.PaymentAccountColumn())
                                {
                                    bankDetails.PaymentAccount = dataReader.GetString(i);
                                }
                                else if (strColName == StringTable.DontTakeInMassRepaymentColumn())
                                {
                                    item.DontTakeInMassRepayment = dataReader.GetBoolean(i);
                                }
                                else if (strColName == StringTable.PurposeColumn())
                                {
                                    item.Commitment = dataReader.GetString(i);
                                }
                            }

                            // Structured details come from BankDetailsInfo.ToString over the
                            // separate parts. Otherwise the raw unstructured text is used, which
                            // may be null when that column was null.
                            item.BankDetails = isBankDetailsStructured ? bankDetails.ToString() : bankDetails.UnstructuredDetails;
                            // Non-physical creditors keep just the surname column as their display
                            // name.
                            item.CreditorName = surname;

                            // A claim counts as a physical creditor only when a type id was read
                            // and equals the parsed reference Guid. A null type column gives
                            // false.
                            item.IsCreditorPhysical = typeIdNullable.HasValue && typeIdNullable.Value == isAUTypeEtalonGuid;

                            if (item.IsCreditorPhysical)
                            {
                                // The three name parts go through the CachedString710 format and
                                // are then trimmed. Empty leading or trailing parts therefore
                                // leave no outer whitespace.
                                item.CreditorName = string.Format(StringTable.CachedString710(), surname, name, patName).Trim();
                            }

                            // A stored queue of 11 to 15 marks a current claim. For example, 13 is
                            // current, while 10 and 3 are not.
                            item.IsCurrent = item.DBClaimQueue >= 11 && item.DBClaimQueue <= 15;

                            // Any non-null LastByParts value overrides the ClaimPart column read
                            // above with 3. InsertRepaymentClaim checks for that value to choose
                            // its numbering query.
                            if (isFirstOrLastByPartsNullable.HasValue)
                            {
                                item.ClaimPart = 3;
                            }

                            result.Add(item);
                        }

                        // Closes explicitly inside the using block, which would also close the
                        // reader on disposal.
                        dataReader.Close();
                    }
                }
            }
            catch (Exception ex)
            {
                // Ensures the reader is closed before the failure is wrapped. Open readers can
                // block further commands on the same connection.
                if (dataReader != null && !dataReader.IsClosed)
                {
                    dataReader.Close();
                }

                throw new DataMappingException(StringTable.LoadClaimsError(), ex);
            }

            return result;
        }

        /// <summary>
        /// Отбор требований, дата которых не позже текущей или не установлена
        /// </summary>
        /// <param name="claims">Информация по требованиям</param>
        /// <returns>Отобранные требования</returns>
        private IEnumerable<MassPaymentClaimInfo> GetClaimsInfoWithCurrentMark(
            IEnumerable<MassPaymentClaimInfo> claims)
        {
            // Keeps claims whose relevant date is today or earlier, or that have no date. Current
            // claims are judged by ClaimDateVal and all others by DateInVal.
            var claimsList = new List<MassPaymentClaimInfo>();
            // minDate is only scratch space for each claim's date. maxDate is today's date at
            // midnight, and comparisons use .Date, so any time today passes while any time
            // tomorrow is excluded.
            var minDate = DateTime.Now;
            var maxDate = minDate.Date;

            foreach (var claim in claims)
            {
                if (claim.IsCurrent)
                {
                    if (claim.ClaimDateVal.HasValue)
                    {
                        minDate = claim.ClaimDateVal.Value;

                        if (minDate.Date <= maxDate)
                        {
                            claimsList.Add(claim);
                            // Skips the undated check that follows. A dated claim in the future
                            // reaches that check, fails it and is dropped.
                            continue;
                        }
                    }
                    // дата не установлена, фильтра по дате нет
                    if (!claim.ClaimDateVal.HasValue)
                    {
                        claimsList.Add(claim);                        
                    }
                }
                else
                {
                    // The same rule as for current claims, applied to the date-in value of
                    // non-current claims.
                    if (claim.DateInVal.HasValue)
                    {
                        minDate = claim.DateInVal.Value;

                        if (minDate.Date <= maxDate)
                        {
                            claimsList.Add(claim);
                            continue;
                        }
                    }
                    // дата не установлена, фильтра по дате нет
                    if (!claim.DateInVal.HasValue)
                    {
                        claimsList.Add(claim);
                    }
                }
            }

            // Input order is preserved. The result is a List, so later in-place updates act on the
            // same claim objects the caller receives.
            return claimsList;
        }

        /// <summary>
        /// Получение информации по требованиям реестра с остатками и очередями выплаты
        /// </summary>
        /// <param name="registryId">Идентификатор реестра</param>
        /// <returns>Информация по требованиям</returns>
        public IEnumerable<MassPaymentClaimInfo> GetPaymentClaims(Guid registryId)
        {
            // Declared outside the try so that the catch can roll back even if a later step fails.
            IDbTransaction transaction = null;

            try
            {
                // All reads share one ReadCommitted transaction, and each helper enlists its
                // command in it.
                transaction = Connection.BeginTransaction(IsolationLevel.ReadCommitted);
            
                // Read first because the queue mapping at the end depends on whether the registry
                // is applied.
                var isRegistryApplied = this.IsPaymentApplied(registryId, transaction);
                // Materialised so it can be turned into a dictionary keyed by claim id.
                var claimPayments = this.GetPaymentRecords(registryId, transaction).ToList();
                var claims = this.GetClaimsInfo(registryId, transaction);

                // The date filter must run on the list returned by GetClaimsInfo. Both methods
                // return lists, so the two passes below mutate the very objects that are returned.
                claims = this.GetClaimsInfoWithCurrentMark(claims);
                this.SetDBTypesToClaimQueue(claims, claimPayments);
                this.SetCurrentTypesOfClaimQueues(claims, isRegistryApplied);
                
                // Committed even though only reads were made, which ends the transaction on the
                // shared connection.
                transaction.Commit();

                return claims;
            }
            catch 
            {
                // The transaction is null only when BeginTransaction itself failed. The bare throw
                // keeps the original exception and its stack.
                if (transaction != null)
                {
                    transaction.Rollback();
                }

                throw;
            }
        }

        /// <summary>
        /// Заполнение свойства остатка требования с учётом платежей
        /// </summary>
        /// <param name="claims">Информация по требованиям в реестре</param>
        /// <param name="claimPayments">Платежи по требованиям</param>
        private void SetDBTypesToClaimQueue(IEnumerable<MassPaymentClaimInfo> claims, IEnumerable<Totals> claimPayments)
        {
            // ToDictionary throws ArgumentException on duplicate ids, so payment records must be
            // unique per claim id.
            var claimPaymentsDictionary = claimPayments.ToDictionary(item => item.Id, item => item);

            foreach (var claim in claims)
            {
                if (claimPaymentsDictionary.ContainsKey(claim.ClaimId))
                {
                    // The remainder is the claim sum minus the total paid. For example, a 1000
                    // claim with 250 paid gets ClaimRest 750.
                    claim.ClaimRest = claim.ClaimSum - claimPaymentsDictionary[claim.ClaimId].PaymentSum;
                }
                else
                {
                    // A claim with no payment record keeps its full sum as the remainder.
                    claim.ClaimRest = claim.ClaimSum;
                }
            }
        }

        /// <summary>
        /// Выставление очереди требования по значению очереди из БД
        /// </summary>
        /// <param name="claims">Требования выплат</param>
        /// <param name="isRegistryApplied">Проведен ли реестр</param>
        private void SetCurrentTypesOfClaimQueues(IEnumerable<MassPaymentClaimInfo> claims, bool isRegistryApplied)
        {
            foreach (var claim in claims)
            {
                // текущие очереди в БД хранятся в интервале 11 - 15
                if (claim.DBClaimQueue >= 11 &&
                    claim.DBClaimQueue <= 15)
                {
                    // Stored current codes 11–15 map to displayed queues 1–5. For example, 13
                    // becomes 3.
                    claim.ClaimQueue = claim.DBClaimQueue - 10;
                }
                else if (claim.DBClaimQueue == 10 && isRegistryApplied)
                {
                    claim.ClaimQueue = 3;
                }
                else if (claim.DBClaimQueue == 3 && isRegistryApplied)
                {
                    claim.ClaimQueue = 4;
                }
                else
                {
                    // Every other code, including 10 or 3 in an unapplied registry, is shown
                    // unchanged.
                    claim.ClaimQueue = claim.DBClaimQueue;
                }
            }
        }

        /// <summary>
        /// Выставление очереди требования для сохранения в БД
        /// </summary>
        /// <param name="claims">Требования выплат</param>
        /// <param name="isRegistryApplied">Проведен ли реестр</param>
        private void SetDBTypesToClaimQueues(IEnumerable<MassPaymentClaimInfo> claims, bool isRegistryApplied)
        {
            foreach (var claim in claims)
            {
                if (claim.IsCurrent)
                {
                    // Current claims are stored with 10 added. For example, displayed queue 2 is
                    // saved as 12.
                    claim.DBClaimQueue = claim.ClaimQueue + 10;
                }
                else if (isRegistryApplied)
                {
                    if (claim.ClaimQueue == 3)
                    {
                        claim.DBClaimQueue = 10;
                    }
                    else if (claim.ClaimQueue == 4)
                    {
                        claim.DBClaimQueue = 3;
                    }
                }
                else
                {
                    // In an unapplied registry, the stored code equals the displayed queue.
                    claim.DBClaimQueue = claim.ClaimQueue;
                }
            }
        }

        /// <summary>
        /// Проверка, проведён ли реестр
        /// </summary>
        /// <param name="registryId">Идентификатор реестра</param>
        /// <param name="transaction">Транзакция (null - вне транзакции)</param>
        /// <returns>Признак проведения реестра</returns>
        public bool IsPaymentApplied(Guid registryId, IDbTransaction transaction = null)
        {
            var selectCommandText = StringTable.SelectIsRegistryApplied();

            using (var command = Connection.CreateCommand())
            {
                command.CommandText = selectCommandText;

                // A null transaction leaves the command outside any transaction, which is the
                // default when the method is called from outside.
                if (transaction != null)
                {
                    command.Transaction = transaction;
                }

                var registryIdParameter = command.CreateParameter();
                registryIdParameter.ParameterName = StringTable.LocalText649();
                registryIdParameter.DbType = DbType.Guid;
                registryIdParameter.Value = registryId;
                command.Parameters.Add(registryIdParameter);

                var result = command.ExecuteScalar();

                // A missing row or a null value counts as not applied.
                if (result != null && result != DBNull.Value)
                {
                    // Compared as text with LocalText666. Any other value means not applied.
                    return result.ToString() == StringTable.LocalText666();
                }

                return false;
            }
        }

        /// <summary>
        /// Получение платежей по требованиям реестра
        /// </summary>
        /// <param name="registryId">Идентификатор реестра</param>
        /// <param name="transaction">Транзакция</param>
        /// <returns>Коллекция платежей</returns>
        public IEnumerable<Totals> GetPaymentRecords(Guid registryId, IDbTransaction transaction)
        {
            // Restricts the shared payment query with the SelectPaymentsByRegistryCondition
            // fragment.
            var claimsSelectCommandText = StringTable.SelectPaymentsByRegistryCondition();
            return this.GetClaimsByRegistry(registryId, transaction, claimsSelectCommandText);
        }

        private IEnumerable<Totals> GetClaimsByRegistry(Guid registryId, IDbTransaction transaction, string additionalTermins = "")
        {
            // A non-empty extra condition is wrapped through the AndTermin format. It is then
            // spliced between the base select and the closing fragment, so an empty one yields
            // just those two.
            if (!string.IsNullOrEmpty(additionalTermins))
            {
                additionalTermins = string.Format(StringTable.AndTermin(), additionalTermins);
            }

            string claimsSelectCommandText = StringTable.SelectAllPayments() + additionalTermins +
                                                 StringTable.SelectByIdEnd();

            var claims = new List<Totals>();
            IDataReader dataReader = null;

            try
            {
                using (var command = Connection.CreateCommand())
                {
                    command.CommandText = claimsSelectCommandText;
                    command.Transaction = transaction;

                    var registryIdParameter = command.CreateParameter();
                    registryIdParameter.DbType = DbType.Guid;
                    registryIdParameter.ParameterName = StringTable.LocalText649();
                    registryIdParameter.Value = registryId;
                    command.Parameters.Add(registryIdParameter);

                    using (dataReader = command.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            var claim = new Totals();
                            // Reads by position: column 0 is the claim id, column 1 the paid sum,
                            // and column 2 the parent group id. The query must keep that column
                            // order.
                            claim.Id = dataReader.GetGuid(0);

                            object objPaymentSum = dataReader.GetValue(1);
                            // A null sum becomes 0. The cast then expects the provider to return a
                            // decimal, and any other boxed type throws InvalidCastException, which
                            // is wrapped below.
                            if (!DatabaseHelpers.IsNull(objPaymentSum))
                            {
                                claim.PaymentSum = (decimal)objPaymentSum;
                            }
                            else
                            {
                                claim.PaymentSum = 0;
                            }

                            object objParentGroupId = dataReader.GetValue(2);
                            // A null parent group leaves ParentGroupId unset on the record.
                            if (!objParentGroupId.Equals(DBNull.Value))
                            {
                                claim.ParentGroupId = (Guid)objParentGroupId;
                            }

                            claims.Add(claim);
                        }

                        dataReader.Close();
                    }
                }
            }
            catch (Exception ex)
            {
                if (dataReader != null && !dataReader.IsClosed)
                {
                    dataReader.Close();
                }

                throw new DataMappingException(StringTable.LoadRegistryPaymentsError(), ex);
            }

            return claims;
        }

        /// <summary>
        /// Получение суммы выплат для данного заявителя
        /// </summary>
        /// <param name="assignedCreditorRegistryId">Идентификатор назначения выплат (заявителя)</param>
        /// <returns>Сумма выплат</returns>
        public decimal GetPaymentTotal(Guid assignedCreditorRegistryId)
        {
            // Passes the stored codes 1, 2, 3, 10 and 11 through 15 as the queue filter.
            return this.GetPaymentTotal(assignedCreditorRegistryId, new[] {1, 2, 3, 10, 11, 12, 13, 14, 15});
        }

        /// <summary>
        /// Получение суммы выплат для данного заявителя по указанным очередям.
        /// Суммы с родительской группой учитываются по последнему значению в группе.
        /// </summary>
        /// <param name="assignedCreditorRegistryId">Идентификатор назначения выплат (заявителя)</param>
        /// <param name="claimQueues">Список идентификаторов типов очередей</param>
        /// <returns>Сумма выплат</returns>
        private decimal GetPaymentTotal(Guid assignedCreditorRegistryId, IEnumerable<int> claimQueues)
        {
            // The queue list becomes a SQL condition. When that is non-empty, it is wrapped
            // through the AndIn format and appended to the creditor's sum query.
            string termins = GetClaimTermins(claimQueues);

            if (!string.IsNullOrEmpty(termins))
            {
                termins = string.Format(StringTable.AndIn(), termins);
            }

            var claimSumSelectCommandText = StringTable.SelectPaymentSumsOfCreditor() +
                                                termins;

            // Keeps one sum per parent group. A later row of the same group replaces the earlier
            // one, so the query's row order decides which value counts.
            IDictionary<Guid, decimal> assignmentsByClaimGroups = new Dictionary<Guid, decimal>();
            IDataReader dataReader = null;

            try
            {
                decimal debitTotal = 0;
                using (var command = Connection.CreateCommand())
                {
                    command.CommandText = claimSumSelectCommandText;

                    var creditorRegistryId = command.CreateParameter();
                    creditorRegistryId.ParameterName = StringTable.LocalText649();
                    creditorRegistryId.DbType = DbType.Guid;
                    creditorRegistryId.Value = assignedCreditorRegistryId;
                    command.Parameters.Add(creditorRegistryId);

                    using (dataReader = command.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            dataReader.GetGuid(0);
                            var sum = dataReader.GetDecimal(1);
                            var parentGroupId = dataReader.GetValue(2);

                            // Rows without a parent group are added to the total directly. For
                            // example, rows (group G, 100), (group G, 150) and (no group, 40) give
                            // 40 + 150 = 190.
                            if (!parentGroupId.Equals(DBNull.Value))
                            {
                                var parentGroupIdToStore = (Guid)parentGroupId;

                                if (!assignmentsByClaimGroups.ContainsKey((Guid)parentGroupId))
                                {
                                    assignmentsByClaimGroups.Add(parentGroupIdToStore, sum);
                                }
                                else
                                {
                                    assignmentsByClaimGroups[parentGroupIdToStore] = sum;
                                }
                            }
                            else
                            {
                                debitTotal += sum;
                            }
                        }

                        dataReader.Close();

                        // суммируем значения по группам
                        foreach (var assignmentOfGroup in assignmentsByClaimGroups.Values)
                        {
                            debitTotal += assignmentOfGroup;
                        }
                    }
                }

                // Subtracts the sum already applied to other registries, using the same queue
                // filter. For example, 190 − 60 = 130. This query runs without a transaction.
                return debitTotal - this.GetPaymentSumAppliedToOtherRegistries(
                    assignedCreditorRegistryId,
                    claimQueues);
            }
            catch (Exception ex)
            {
                // Closes an open reader before wrapping the failure, including any failure from
                // the subtraction query.
                if (dataReader != null && !dataReader.IsClosed)
                {
                    dataReader.Close();
                }

                throw new DataMappingException(StringTable.CalculatePaymentSumError(), ex);
            }
        }

        /// <summary>
        /// Чтение информации о примененной к другим реестрам сумме выдачи
        /// </summary>
        /// <param name="assignedCreditorRegistryId">Идентификатор назначения выплат (заявителя)</param>
        /// <param name="claimQueues">Список типов очередей</param>
        /// <returns>Сумма, выданная заявителю по другим реестрам</returns>
        private decimal GetPaymentSumAppliedToOtherRegistries(
            Guid assignedCreditorRegistryId,
            IEnumerable<int> claimQueues)
        {
            // Builds the same queue condition as GetPaymentTotal, so both sums cover the same
            // queues.
            string termins = this.GetClaimTermins(claimQueues);

            if (!string.IsNullOrEmpty(termins))
            {
                termins = string.Format(StringTable.AndIn(), termins);
            }

            // The condition sits between the two fragments rather than at the end of the
            // statement.
            var selectCommandText = StringTable.SelectAppliedPaymentSumsOfCreditor_1() + termins +
                                    StringTable.SelectAppliedPaymentSumsOfCreditor_2();

            try
            {
                using (var command = Connection.CreateCommand())
                {
                    command.CommandText = selectCommandText;

                    var registryId = command.CreateParameter();
                    registryId.ParameterName = StringTable.LocalText649();
                    registryId.DbType = DbType.Guid;
                    registryId.Value = assignedCreditorRegistryId;
                    command.Parameters.Add(registryId);

                    var result = command.ExecuteScalar();

                    // A null aggregate gives 0. A null result with no row would make Equals throw,
                    // which the catch wraps. The cast expects a boxed decimal.
                    if (!result.Equals(DBNull.Value))
                    {
                        return (decimal) result;
                    }

                    return 0;
                }
            }
            catch (Exception ex)
            {
                throw new DataMappingException(StringTable.LoadAppliedPaymentSumError(), ex);
            }
        }

        #endregion

        #region Методы записи

        /// <summary>
        /// Сохранить реестр в БД
        /// </summary>
        /// <param name="repaymentRegistry">Реестр выдачи</param>
        /// <param name="repaymentRegistryId">Идентификатор реестра выдачи</param>
        public void ApplyRepayment(MassRepaymentInfo repaymentRegistry, Guid repaymentRegistryId)
        {
            // Takes the first entry whose group is OwnFoundsAU. Its ParentId becomes the account
            // group for paired debit operations. The registry id is passed as the applicant id.
            var budgetAssignment = this.LoadAccountingGroups(repaymentRegistryId).FirstOrDefault(item => item.Group == AccountingGroupsEnum.OwnFoundsAU);
            // LoadClaimantDetails reads the first details row. Both it and the group load run
            // before the transaction, so their failures are not wrapped or rolled back here.
            var applicantInfo = this.LoadClaimantDetails(repaymentRegistryId);

            var transaction = Connection.BeginTransaction(IsolationLevel.ReadCommitted);
            // Read inside the transaction so the queue mapping uses the same view as the inserts.
            var isRegistryApplied = this.IsPaymentApplied(repaymentRegistryId, transaction);

            // Rewrites DBClaimQueue on the caller's claim objects before the try. The objects keep
            // the stored codes even if saving fails later.
            this.SetDBTypesToClaimQueues(repaymentRegistry.Claims, isRegistryApplied);

            try
            {
                // Throws inside the try, so a missing budget assignment rolls the transaction back
                // and surfaces as DataMappingException.
                if (budgetAssignment == null)
                {
                    throw new InvalidOperationException(StringTable.BudgetAssignmentRequired());
                }

                // Claims are inserted in list order. A failure in any one rolls back every insert
                // made for this registry.
                foreach (var item in repaymentRegistry.Claims)
                {
                    this.InsertRepaymentClaim(
                        budgetAssignment.ParentId,
                        item,
                        applicantInfo,
                        repaymentRegistryId,
                        repaymentRegistry,
                        transaction);
                }

                transaction.Commit();
            }
            catch (Exception ex)
            {
                // The transaction is never null at this point, because it was begun before the
                // try.
                if (transaction != null)
                {
                    transaction.Rollback();
                }

                throw new DataMappingException(StringTable.SaveRegistryError(), ex);
            }
        }

        /// <summary>
        /// True only for a non-empty state equal to one of the six CommitmentState values. Null or
        /// empty gives false.
        /// </summary>
        private static bool IsMassPaymentScreenDisplaying(string state)
        {
            if (string.IsNullOrEmpty(state))
            {
                return false;
            }

            var stateValues = new[] {StringTable.CommitmentState1(), StringTable.CommitmentState2(), StringTable.CommitmentState3(), StringTable.CommitmentState4(), StringTable.CommitmentState5(), StringTable.CommitmentState6()};
            return stateValues.Contains(state);
        }

        /// <summary>
        /// True for a current claim whose creditor name exactly equals the applicant name and whose
        /// commitment is not one of those states.
        /// </summary>
        private bool IsNeedDefectiveClaimMark(MassPaymentClaimInfo claimInfo, string applicantName)
        {
            if (claimInfo.IsCurrent && claimInfo.CreditorName == applicantName && !IsMassPaymentScreenDisplaying(claimInfo.Commitment))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Добавление платежа по требованию реестра
        /// </summary>
        /// <param name="issuedToApplicantId">Идентификатор назначения выплат</param>
        /// <param name="claimInfo">Информация по требованию</param>
        /// <param name="applicantInfo">Информация о заявителе</param>
        /// <param name="repaymentRegistryId">Идентификатор реестра</param>
        /// <param name="repaymentRegistry">Информация по реестру</param>
        /// <param name="transaction">Транзакция</param>
        /// <returns>Идентификатор операции</returns>
        internal Guid InsertRepaymentClaim(
            Guid issuedToApplicantId,
            MassPaymentClaimInfo claimInfo,
            DocumentRecord applicantInfo,
            Guid repaymentRegistryId,
            MassRepaymentInfo repaymentRegistry,
            IDbTransaction transaction)
        {
            // The linked claim is fetched first. After the repayment row is inserted, a found link
            // gets its note updated.
            var claimLinkState = this.GetClaimGroupInfoByClaimId(claimInfo.ClaimId, transaction);

            int count = 0;
            // Non-current claims stored in queue 3 or 10 with part 3 are numbered by the
            // last-by-parts query. All others are numbered per queue and part. DBClaimQueue
            // already holds stored codes when this is called from ApplyRepayment.
            if (!claimInfo.IsCurrent &&
                (claimInfo.DBClaimQueue == 3 || claimInfo.DBClaimQueue == 10) &&
                claimInfo.ClaimPart == 3)
            {
                count = this.GetMassRepaymentMaxNumberForLastByParts(claimInfo, repaymentRegistryId, transaction);
            }
            else
            {
                count = this.GetMassRepaymentMaxNumberForClaim(claimInfo, repaymentRegistryId, transaction);
            }

            // A null WillBeRepaid is treated as zero, so a row is still inserted with a zero sum.
            var repaymentSum = claimInfo.WillBeRepaid ?? 0.00m;

            // Both provider variants are fetched here, and one is picked when the command is
            // built.
            var command = StringTable.InsertMassRepaymentOracle();
            var commandPartForPostgreSql = StringTable.InsertMassRepaymentPostgreSQL();
            
            // The row goes into a typed dataset so the adapter's Update can insert it through the
            // parameterised insert command.
            var repayment = new RepaymentDataSet();
            var repaymentRow = repayment.MTR.NewMTRRow();

            repaymentRow.GUID = Guid.NewGuid();
            repaymentRow.DST = claimInfo.ClaimId;
            // The next operation number is the current maximum plus one. For example, a maximum of
            // 4 gives 5, and no earlier operations give 1.
            repaymentRow.NUMOPER = count + 1;
            repaymentRow.ID_REQ_FROM_FSSP = string.Empty;
            repaymentRow.DATEOP = repaymentRegistry.RepaymentDate;
            repaymentRow.DATEJOUR = repaymentRegistry.RepaymentDate;
            repaymentRow.NUM_JOUR = string.Empty;
            // The repaid share of the whole claim. For example, 250 of 1000 gives 0.25, and a zero
            // claim sum gives 0 instead of dividing by zero.
            repaymentRow.VLD_VALUE = claimInfo.ClaimSum != 0 ? (repaymentSum/claimInfo.ClaimSum) : 0;
            // The remainder after this payment. For example, a rest of 750 minus 250 repaid gives
            // 500.
            repaymentRow.REQ_SUM_REST = claimInfo.ClaimRest - repaymentSum;
            repaymentRow.FVDO_NOTEPAY_REASON = string.Empty;
            repaymentRow.SUMOP = repaymentSum;
            // The journal id reuses the row's own GUID.
            repaymentRow.GUIDJOUR = repaymentRow.GUID;

            repayment.MTR.AddMTRRow(repaymentRow);

            // Accounting operations are written only when CreatingOutcomeType is not the enum's
            // default value. Otherwise GUIDOPER stays unset.
            if (repaymentRegistry.CreatingOutcomeType != default(MassPaymentCreatingOutcomeType))
            {
                var rowOutcomeCredit = new ItemRecord();
                rowOutcomeCredit.OwnerId = repaymentRegistry.SelectedAccountGroup.Id;
                // A missing selected account yields a null ParentRef, which becomes a null
                // AccountId in the operation row.
                rowOutcomeCredit.ParentRef = repaymentRegistry.SelectedAccount?.Id;
                // The credit is the negated repayment. For example, 250 becomes −250.
                rowOutcomeCredit.Total = -1 * repaymentSum;
                rowOutcomeCredit.Title = claimInfo.CreditorName;
                rowOutcomeCredit.CreatedAt = repaymentRegistry.RepaymentDate;
                // Operations are confirmed only for the Confirmed outcome type.
                rowOutcomeCredit.IsActive = repaymentRegistry.CreatingOutcomeType == MassPaymentCreatingOutcomeType.Confirmed;
                // Count becomes the operation type of the inserted row: 2 for a lone credit, and 3
                // when paired with a debit below.
                rowOutcomeCredit.Count = 2;

                var applicantName = this.GetFormattedApplicantName(applicantInfo);

                // A matching debit is added when the claim's group is assigned to this payment
                // target or the claim needs the defective mark. Both checks require a current
                // claim whose creditor name equals the applicant name.
                if (this.IsClaimGroupAssignedTo(claimInfo, applicantName, issuedToApplicantId, transaction) || this.IsNeedDefectiveClaimMark(claimInfo, applicantName))
                {
                    // One journal id ties the debit and the credit together.
                    var journalId = Guid.NewGuid();
                    rowOutcomeCredit.Count = 3;
                    rowOutcomeCredit.SessionId = journalId;

                    var rowOutcomeDebit = new ItemRecord();
                    // The debit goes to the budget assignment's account group with the positive
                    // amount, mirroring the credit.
                    rowOutcomeDebit.OwnerId = issuedToApplicantId;
                    rowOutcomeDebit.Total = repaymentSum;
                    rowOutcomeDebit.Title = claimInfo.CreditorName;
                    rowOutcomeDebit.CreatedAt = rowOutcomeCredit.CreatedAt;
                    rowOutcomeDebit.IsActive = rowOutcomeCredit.IsActive;
                    rowOutcomeDebit.Count = 3;
                    rowOutcomeDebit.SessionId = journalId;

                    // The debit is inserted first and its id is not kept. GUIDOPER always refers
                    // to the credit operation.
                    this.AddMassRepaymentDebitCreditOperation(rowOutcomeDebit, claimInfo, transaction);
                    repaymentRow.GUIDOPER = this.AddMassRepaymentDebitCreditOperation(rowOutcomeCredit, claimInfo, transaction);
                }
                else
                {
                    repaymentRow.GUIDOPER = this.AddMassRepaymentDebitCreditOperation(rowOutcomeCredit, claimInfo, transaction);
                }
            }

            try
            {
                using (var commandSql = Connection.CreateCommand())
                {
                    // The returned id is generated here and is separate from the repayment row's
                    // GUID and from the operation ids.
                    Guid claimOperationId = Guid.NewGuid();

                    if (DatabaseHelpers.IsPostgres(Connection))
                    {
                        commandSql.CommandText = commandPartForPostgreSql;
                    }
                    else
                    {
                        commandSql.CommandText = command;
                    }
                    
                    commandSql.Transaction = transaction;

                    // Each parameter is paired with a StringTable column name with size 0. The
                    // adapter's Update then takes the values from the repayment row.
                    DatabaseHelpers.AddSizedParameter(
                        commandSql,
                        StringTable.GuidParameter(),
                        DbType.Guid,
                        0,
                        StringTable.GuidColumn());

                    DatabaseHelpers.AddSizedParameter(
                        commandSql,
                        StringTable.DstParameter(),
                        DbType.Guid,
                        0,
                        StringTable.LocalText696());

                    DatabaseHelpers.AddSizedParameter(
                        commandSql,
                        StringTable.NumOperParameter(),
                        DbType.Int64,
                        0,
                        StringTable.NumOperColumn());

                    DatabaseHelpers.AddSizedParameter(
                        commandSql,
                        StringTable.IdReqParameter(),
                        DbType.String,
                        0,
                        StringTable.IdReqColumn());

                    DatabaseHelpers.AddSizedParameter(
                        commandSql,
                        StringTable.DateOpParameter(),
                        DbType.DateTime,
                        0,
                        StringTable.LocalText700());

                    DatabaseHelpers.AddSizedParameter(
                        commandSql,
                        StringTable.DateJourParameter(),
                        DbType.DateTime,
                        0,
                        StringTable.DateJourColumn());

                    DatabaseHelpers.AddSizedParameter(
                        commandSql,
                        StringTable.NumJourParameter(),
                        DbType.String,
                        0,
                        StringTable.NumJourColumn());

                    DatabaseHelpers.AddSizedParameter(
                        commandSql,
                        StringTable.VldValueParameter(),
                        DbType.Currency,
                        0,
                        StringTable.VldValueColumn());

                    DatabaseHelpers.AddSizedParameter(
                        commandSql,
                        StringTable.ReqSumRestParameter(),
                        DbType.Currency,
                        0,
                        StringTable.ReqSumRestColumn());

                    DatabaseHelpers.AddSizedParameter(
                        commandSql,
                        StringTable.NoteParameter(),
                        DbType.String,
                        0,
                        StringTable.NoteColumn());

                    DatabaseHelpers.AddSizedParameter(
                        commandSql,
                        StringTable.SumOpParameter(),
                        DbType.Currency,
                        0,
                        StringTable.SumOpColumn());

                    DatabaseHelpers.AddSizedParameter(
                        commandSql,
                        StringTable.GuidJourParameter(),
                        DbType.Guid,
                        0,
                        StringTable.GuidJourColumn());

                    DatabaseHelpers.AddSizedParameter(
                        commandSql,
                        StringTable.GuidOperParameter(),
                        DbType.Guid,
                        0,
                        StringTable.GuidOperColumn());

                    var daSql = DatabaseHelpers.CreateAdapter(Connection);
                    // Existing mappings are cleared before the default table is mapped onto the
                    // repayment table.
                    daSql.TableMappings.Clear();
                    daSql.TableMappings.Add(StringTable.DefaultTableName(), StringTable.RepaymentTableName());
                    daSql.InsertCommand = commandSql;
                    // The row was added with AddMTRRow and is in the Added state, so Update runs
                    // the insert command once for it.
                    daSql.Update(repayment);
                    
                    // Guid.Empty means the lookup found no linked claim, which is the default
                    // state of ClaimLinkState.
                    if (claimLinkState.GetLinkedClaimId() != Guid.Empty)
                    {
                        // Marks the linked claim with a note built from this operation's number
                        // and journal date.
                        this.SetCoOwnedToCurrent(
                            claimLinkState.GetLinkedClaimId(),
                            (int) repaymentRow.NUMOPER,
                            repaymentRow.DATEJOUR,
                            transaction);
                    }

                    return claimOperationId;
                }
            }
            catch (Exception ex)
            {
                throw new DataMappingException(StringTable.AddClaimPaymentError(), ex);
            }
        }

        /// <summary>
        /// Проверка, назначена ли группа требования данному назначению выплат
        /// </summary>
        /// <param name="claimInfo">Информация по требованию</param>
        /// <param name="applicantName">Имя заявителя</param>
        /// <param name="issuedToApplicantId">Идентификатор назначения выплат</param>
        /// <param name="transaction">Транзакция</param>
        /// <returns>Признак назначения</returns>
        private bool IsClaimGroupAssignedTo(
            MassPaymentClaimInfo claimInfo,
            string applicantName,
            Guid issuedToApplicantId,
            IDbTransaction transaction)
        {
            // Returns early for non-current claims or a name mismatch, which avoids the two
            // lookups below.
            if (!claimInfo.IsCurrent || claimInfo.CreditorName != applicantName)
            {
                return false;
            }

            var claimGroupId = this.GetClaimGroupId(claimInfo.ClaimId, transaction);

            // A claim without a group is never treated as assigned.
            if (claimGroupId == Guid.Empty)
            {
                return false;
            }

            var assignedCreditorRegistryId = this.GetAssignedCreditorRegistryIdByClaimGroup(claimGroupId, transaction);
            // Compares the group's assignment id with the target. Guid.Empty from the lookup
            // matches only an empty target.
            return issuedToApplicantId == assignedCreditorRegistryId;
        }

        /// <summary>
        /// Получить идентификатор группы требования
        /// </summary>
        /// <param name="claimId">Идентификатор требования</param>
        /// <param name="transaction">Транзакция</param>
        /// <returns>Идентификатор группы требования</returns>
        private Guid GetClaimGroupId(Guid claimId, IDbTransaction transaction)
        {
            var command = StringTable.SelectClaimGroupId();

            try
            {
                using (var cmd = Connection.CreateCommand())
                {
                    cmd.CommandText = command;

                    // The claim id is bound through DatabaseHelpers.AddParameter without an
                    // explicit DbType.
                    DatabaseHelpers.AddParameter(
                        cmd,
                        StringTable.DstParameter(),
                        (object)claimId);

                    cmd.Transaction = transaction;

                    object result = cmd.ExecuteScalar();

                    if (result != null && result != DBNull.Value)
                    {
                        // The cast expects the provider to return a boxed Guid.
                        return (Guid)result;
                    }

                    return Guid.Empty;
                }
            }
            catch (Exception ex)
            {
                // Failures here surface as a plain Exception with the cause as the inner
                // exception, not as DataMappingException.
                throw new Exception(StringTable.GetClaimGroupIdError(), ex);
            }
        }

        /// <summary>
        /// Получить идентификатор назначения выплат по группе требования
        /// </summary>
        /// <param name="claimGroupId">Идентификатор группы требований</param>
        /// <param name="transaction">Транзакция</param>
        /// <returns>Идентификатор назначения выплат</returns>
        private Guid GetAssignedCreditorRegistryIdByClaimGroup(Guid claimGroupId, IDbTransaction transaction)
        {
            var command = StringTable.SelectAssignedCreditorRegistryId();

            try
            {
                using (var cmd = Connection.CreateCommand())
                {
                    cmd.CommandText = command;

                    DatabaseHelpers.AddParameter(
                        cmd,
                        StringTable.MainGroupIdParameter(),
                        (object)claimGroupId);

                    cmd.Transaction = transaction;

                    object result = cmd.ExecuteScalar();

                    if (result != null && result != DBNull.Value)
                    {
                        return (Guid)result;
                    }

                    return Guid.Empty;
                }
            }
            catch (Exception ex)
            {
                throw new DataMappingException(StringTable.GetAssignedCreditorRegistryIdError(), ex);
            }
        }

        /// <summary>
        /// Получить максимальный номер платежа по требованию с учётом части требования
        /// </summary>
        /// <param name="claimInfo">Информация по требованию</param>
        /// <param name="repaymentRegistryId">Идентификатор реестра</param>
        /// <param name="transaction">Транзакция</param>
        /// <returns>Максимальный номер платежа</returns>
        private int GetMassRepaymentMaxNumberForClaim(
            MassPaymentClaimInfo claimInfo,
            Guid repaymentRegistryId,
            IDbTransaction transaction)
        {
            // The first three fragments are shared with the last-by-parts query. The last two
            // restrict this one to the claim and its part.
            var strbCmdText = new StringBuilder();
            strbCmdText.Append(StringTable.SelectMaxOperationNumber_1());
            strbCmdText.Append(StringTable.SelectMaxOperationNumber_2());
            strbCmdText.Append(StringTable.SelectMaxOperationNumber_3());
            strbCmdText.Append(StringTable.SelectMaxOperationNumber_ForClaim());
            strbCmdText.Append(StringTable.SelectMaxOperationNumber_ClaimPartCondition());

            try
            {
                using (var command = Connection.CreateCommand())
                {
                    command.CommandText = strbCmdText.ToString();
                    command.Transaction = transaction;

                    var registryId = command.CreateParameter();
                    registryId.ParameterName = StringTable.LocalText649();
                    registryId.DbType = DbType.Guid;
                    registryId.Value = repaymentRegistryId;
                    command.Parameters.Add(registryId);

                    var dbClaimQueue = command.CreateParameter();
                    dbClaimQueue.ParameterName = StringTable.DbClaimQueueParameter();
                    dbClaimQueue.DbType = DbType.Byte;
                    // Sent as a byte. The stored codes set in this class go up to 15, so they fit.
                    var claimQueue = (byte) claimInfo.DBClaimQueue;
                    dbClaimQueue.Value = claimQueue;
                    command.Parameters.Add(dbClaimQueue);

                    var claimPart = command.CreateParameter();
                    claimPart.ParameterName = StringTable.ClaimPartParameter();
                    claimPart.DbType = DbType.Byte;
                    // ClaimPart is passed as an int under a Byte DbType.
                    claimPart.Value = claimInfo.ClaimPart;
                    command.Parameters.Add(claimPart);

                    var result = command.ExecuteScalar();

                    if (result != null && result != DBNull.Value)
                    {
                        // The unboxing cast needs an Int32 result. Any other numeric type throws
                        // and is wrapped below.
                        return (int) result;
                    }

                    // No previous operation yields 0, so the caller numbers the new one 1.
                    return 0;
                }
            }
            catch (Exception ex)
            {
                throw new DataMappingException(StringTable.GetMaxOperationNumberError(), ex);
            }
        }

        /// <summary>
        /// Получить максимальный номер платежа по требованию, погашаемому последним по частям
        /// </summary>
        /// <param name="claimInfo">Информация по требованию</param>
        /// <param name="repaymentRegistryId">Идентификатор реестра, в котором выплачивается требование</param>
        /// <param name="transaction">Транзакция</param>
        /// <returns>Максимальный номер платежа</returns>
        private int GetMassRepaymentMaxNumberForLastByParts(MassPaymentClaimInfo claimInfo, Guid repaymentRegistryId, IDbTransaction transaction)
        {
            var strbCmdText = new StringBuilder();
            strbCmdText.Append(StringTable.SelectMaxOperationNumber_1());
            strbCmdText.Append(StringTable.SelectMaxOperationNumber_2());
            strbCmdText.Append(StringTable.SelectMaxOperationNumber_3());
            // Unlike the per-claim query, this one has no claim-part condition and ends with the
            // shared closing fragment.
            strbCmdText.Append(StringTable.SelectMaxOperationNumber_ForLastByParts());
            strbCmdText.Append(StringTable.SelectMaxOperationNumber_End());

            try
            {
                using (var command = Connection.CreateCommand())
                {
                    command.CommandText = strbCmdText.ToString();
                    command.Transaction = transaction;

                    var registryId = command.CreateParameter();
                    registryId.ParameterName = StringTable.LocalText649();
                    registryId.DbType = DbType.Guid;
                    registryId.Value = repaymentRegistryId;
                    command.Parameters.Add(registryId);

                    var dbClaimQueue = command.CreateParameter();
                    dbClaimQueue.ParameterName = StringTable.DbClaimQueueParameter();
                    dbClaimQueue.DbType = DbType.Byte;
                    // The queue code is assigned as an int here, not cast to a byte.
                    dbClaimQueue.Value = claimInfo.DBClaimQueue;
                    command.Parameters.Add(dbClaimQueue);

                    var result = command.ExecuteScalar();

                    if (result != null && result != DBNull.Value)
                    {
                        return (int) result;
                    }

                    return 0;
                }
            }
            catch (Exception ex)
            {
                throw new DataMappingException(StringTable.GetMaxOperationNumberError(), ex);
            }
        }

        /// <summary>
        /// Получить связанное требование и его очередь
        /// </summary>
        /// <param name="claimId">Идентификатор требования</param>
        /// <param name="transaction">Транзакция</param>
        /// <returns>Сведения о связанном требовании</returns>
        private ClaimLinkState GetClaimGroupInfoByClaimId(Guid claimId, IDbTransaction transaction)
        {
            var selectCommandTextOracle = StringTable.SelectClaimLinkOracle();
            var selectCommandTextPostgreSql = StringTable.SelectClaimLinkPostgreSQL();

            IDataReader dataReader = null;

            try
            {
                using (var command = Connection.CreateCommand())
                {
                    // The statement variant follows the provider, as in GetClaimsInfo.
                    if (DatabaseHelpers.IsPostgres(Connection))
                    {
                        command.CommandText = selectCommandTextPostgreSql;
                    }
                    else
                    {
                        command.CommandText = selectCommandTextOracle;
                    }

                    var dstParameter = command.CreateParameter();
                    dstParameter.ParameterName = StringTable.DstParameter();
                    dstParameter.DbType = DbType.Guid;
                    dstParameter.Value = claimId;
                    command.Parameters.Add(dstParameter);

                    command.Transaction = transaction;

                    using (dataReader = command.ExecuteReader())
                    {
                        // The default state has Guid.Empty and queue 0, which callers read as no
                        // linked claim.
                        var claimLinkState = default(ClaimLinkState);

                        // When several rows come back, the last row's values win.
                        while (dataReader.Read())
                        {
                            object obj = dataReader.GetValue(0);
                            claimLinkState.SetLinkedClaimId(dataReader.GetGuid(1));
                            // Column 0 is the queue code and column 1 the linked claim id. A null
                            // queue code becomes 0.
                            claimLinkState.SetQueueCode(obj != DBNull.Value ? (int) obj : 0);
                        }

                        dataReader.Close();

                        return claimLinkState;
                    }
                }
            }
            catch (Exception ex)
            {
                if (dataReader != null && !dataReader.IsClosed)
                {
                    dataReader.Close();
                }

                throw new DataMappingException(StringTable.GetClaimLinkError(), ex);
            }
        }

        /// <summary>
        /// Отметить выплату в связанном требовании
        /// </summary>
        /// <param name="linkedClaimId">Идентификатор связанного требования</param>
        /// <param name="operationNumber">Номер платежа</param>
        /// <param name="operationDate">Дата платежа</param>
        /// <param name="transaction">Транзакция</param>
        private void SetCoOwnedToCurrent(Guid linkedClaimId, int operationNumber, DateTime operationDate, IDbTransaction transaction)
        {
            var commandText = StringTable.UpdateLinkedClaim();

            try
            {
                using (var command = Connection.CreateCommand())
                {
                    command.Transaction = transaction;
                    command.CommandText = commandText;

                    var noteParameter = command.CreateParameter();
                    noteParameter.ParameterName = StringTable.NoteParameter();
                    noteParameter.DbType = DbType.String;
                    noteParameter.Size = 100;
                    // The note text is built from the operation number and the date formatted with
                    // DateFormat. The parameter size is 100.
                    noteParameter.Value = string.Format(StringTable.LinkedClaimNoteFormat(), operationNumber, operationDate.ToString(StringTable.DateFormat()));
                    command.Parameters.Add(noteParameter);

                    var idParameter = command.CreateParameter();
                    idParameter.ParameterName = StringTable.GuidParameter();
                    idParameter.DbType = DbType.Guid;
                    idParameter.Value = linkedClaimId;
                    command.Parameters.Add(idParameter);

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DataMappingException(StringTable.UpdateLinkedClaimError(), ex);
            }
        }

        /// <summary>
        /// Добавление операции прихода/расхода по требованию
        /// </summary>
        /// <param name="operationInfo">Данные операции</param>
        /// <param name="claimInfo">Информация по требованию</param>
        /// <param name="transaction">Транзакция</param>
        /// <returns>Идентификатор добавленной операции</returns>
        private Guid AddMassRepaymentDebitCreditOperation(
            ItemRecord operationInfo,
            MassPaymentClaimInfo claimInfo,
            IDbTransaction transaction)
        {
            // Builds one operation row from the ItemRecord and the claim, then inserts it through
            // a DataAdapter. The insert runs in the caller's transaction.
            var insertCommandText = StringTable.InsertClaimRecord();
            var operationTable = new PremiseForm();
            var operationRow = operationTable.Formulation.NewClaimRecordRow();

            operationRow.Id = Guid.NewGuid();
            operationRow.AccountGroupId = operationInfo.OwnerId;
            // ItemRecord.Count carries the operation type, 2 or 3 when called from
            // InsertRepaymentClaim.
            operationRow.OperationType = operationInfo.Count;
            operationRow.OperationDate = operationInfo.CreatedAt;
            // CreatedOn is the local time of insertion, while OperationDate and DocumentDate come
            // from the repayment date.
            operationRow.CreatedOn = DateTime.Now;
            operationRow.Amount = operationInfo.Total;
            operationRow.ClaimId = claimInfo.ClaimId;
            operationRow.IsConfirmed = operationInfo.IsActive;

            // Computed for every claim. Its index lookup throws for a ClaimQueue outside 1–5,
            // before the try block.
            var queueDescription = this.GetClaimQueueDescription(claimInfo);
            var purpose = string.Empty;

            // Current claims take their purpose from the database. All others use the queue
            // description as the purpose.
            if (claimInfo.IsCurrent)
            {
                purpose = this.GetClaimPurpose(claimInfo.ClaimId, transaction);
            }
            else
            {
                purpose = queueDescription;
            }

            operationRow.Purpose = purpose;
            operationRow.QueueDescription = queueDescription;
            operationRow.Comment = string.Empty;

            // No ParentRef means a null AccountId rather than an empty Guid.
            if (operationInfo.ParentRef.HasValue)
            {
                operationRow.AccountId = operationInfo.ParentRef.Value;
            }
            else
            {
                operationRow.SetAccountIdNull();
            }

            // The counterparty name is the creditor's display name passed through
            // TextUtils.ExpandAbbreviations.
            operationRow.CounterpartyName = TextUtils.ExpandAbbreviations(operationInfo.Title);
            operationRow.DocumentDate = operationInfo.CreatedAt;
            operationRow.SetReferenceNull();
            operationRow.IsCanceled = false;

            // An empty SessionId means the operation is unpaired, and its JournalId is stored as
            // null.
            if (operationInfo.SessionId != Guid.Empty)
            {
                operationRow.JournalId = operationInfo.SessionId;
            }
            else
            {
                operationRow.SetJournalIdNull();
            }

            // Inn is set only for a non-empty INN. Otherwise it keeps the row's default.
            if (!string.IsNullOrEmpty(claimInfo.INN))
            {
                operationRow.Inn = claimInfo.INN;
            }

            operationTable.Formulation.AddClaimRecordRow(operationRow);

            try
            {
                using (var command = Connection.CreateCommand())
                {
                    command.CommandText = insertCommandText;
                    command.Transaction = transaction;

                    // Parameters are paired with StringTable column names in the same way as the
                    // repayment insert.
                    DatabaseHelpers.AddSizedParameter(command, StringTable.MainGroupIdParameter(), DbType.Guid, 0, StringTable.MainGroupIdColumn());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.AccountGroupParameter(), DbType.Guid, 0, StringTable.AccountGroupColumn());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.OperationTypeParameter(), DbType.Int32, 0, StringTable.OperationTypeColumn());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.OperationDateParameter(), DbType.Date, 0, StringTable.OperationDateColumn());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.CreatedOnParameter(), DbType.Date, 0, StringTable.CreatedOnColumn());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.AmountParameter(), DbType.Currency, 0, StringTable.AmountColumn());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.PurposeParameter(), DbType.String, 0, StringTable.PurposeColumnName());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.QueueDescriptionParameter(), DbType.String, 0, StringTable.QueueDescriptionColumn());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.CommentParameter(), DbType.String, 0, StringTable.CommentColumn());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.AccountIdParameter(), DbType.Guid, 0, StringTable.AccountIdColumn());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.CounterpartyNameParameter(), DbType.String, 0, StringTable.CounterpartyNameColumn());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.DocumentDateParameter(), DbType.Date, 0, StringTable.DocumentDateColumn());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.ReferenceParameter(), DbType.String, 0, StringTable.ReferenceColumn());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.IsCanceledParameter(), DbType.Boolean, 0, StringTable.IsCanceledColumn());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.IsConfirmedParameter(), DbType.Boolean, 0, StringTable.IsConfirmedColumn());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.JournalIdParameter(), DbType.Guid, 0, StringTable.JournalIdColumn());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.ClaimIdParameter(), DbType.Guid, 0, StringTable.ClaimIdColumn());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.InnParameter(), DbType.String, 0, StringTable.InnColumn());

                    var daSql = DatabaseHelpers.CreateAdapter(Connection);
                    daSql.TableMappings.Add(StringTable.DefaultTableName(), StringTable.ClaimRecordTableName());
                    daSql.InsertCommand = command;
                    // The row is in the Added state, so Update inserts it once. The generated row
                    // Id is returned.
                    daSql.Update(operationTable);

                    return operationRow.Id;
                }
            }
            catch (Exception ex)
            {
                throw new DataMappingException(StringTable.AddClaimRecordError(), ex);
            }
        }

        /// <summary>
        /// Получить назначение платежа по требованию
        /// </summary>
        /// <param name="claimId">Идентификатор требования</param>
        /// <param name="transaction">Транзакция</param>
        /// <returns>Назначение платежа</returns>
        private string GetClaimPurpose(Guid claimId, IDbTransaction transaction)
        {
            var commandText = StringTable.SelectClaimPurpose();

            try
            {
                using (var command = Connection.CreateCommand())
                {
                    command.CommandText = commandText;
                    DatabaseHelpers.AddParameter(command, StringTable.DstParameter(), (object)claimId);
                    command.Transaction = transaction;

                    object result = command.ExecuteScalar();

                    // A missing row or null value gives an empty purpose.
                    if (result != null && result != DBNull.Value)
                    {
                        return result.ToString();
                    }

                    return string.Empty;
                }
            }
            catch (Exception ex)
            {
                throw new DataMappingException(StringTable.GetClaimPurposeError(), ex);
            }
        }

        /// <summary>
        /// Получить описание очереди требования
        /// </summary>
        /// <param name="claimInfo">Информация по требованию</param>
        /// <returns>Описание очереди</returns>
        private string GetClaimQueueDescription(MassPaymentClaimInfo claimInfo)
        {
            // Indexed by ClaimQueue − 1, so queues 1–5 map to the five names. For example, queue 3
            // uses QueueName3, and any other value throws IndexOutOfRangeException.
            var queueNames = new[] {StringTable.QueueName1(), StringTable.QueueName2(), StringTable.QueueName3(), StringTable.QueueName4(), StringTable.QueueName5()};
            var result = string.Empty;

            if (claimInfo.IsCurrent)
            {
                // Current claims use CurrentQueueFormat, and all others use RegistryQueueFormat.
                result = string.Format(StringTable.CurrentQueueFormat(), queueNames[claimInfo.ClaimQueue - 1]);
            }
            else
            {
                result = string.Format(StringTable.RegistryQueueFormat(), queueNames[claimInfo.ClaimQueue - 1]);
            }

            return result;
        }

        /// <summary>
        /// Получить информацию о заявителе
        /// </summary>
        /// <param name="applicantId">Идентификатор заявителя</param>
        /// <returns>Информация о заявителе</returns>
        public DocumentRecord LoadClaimantDetails(Guid applicantId)
        {
            // This command sets no transaction. ApplyRepayment calls it before beginning its own
            // transaction.
            string cmd = StringTable.SelectClaimantDetails();

            using (var command = Connection.CreateCommand())
            {
                command.CommandText = cmd;

                var applicantIdParameter = command.CreateParameter();
                applicantIdParameter.ParameterName = StringTable.LocalText649();
                applicantIdParameter.DbType = DbType.Guid;
                applicantIdParameter.Value = applicantId;
                command.Parameters.Add(applicantIdParameter);

                var details = new ClaimantDetailsDataSet();

                var daSql = DatabaseHelpers.CreateAdapter(Connection);
                daSql.TableMappings.Add(StringTable.DefaultTableName(), StringTable.ClaimantDetailsTableName());
                daSql.SelectCommand = command;
                // Fill puts the query result into the ClaimantDetails table through the mapping
                // above.
                daSql.Fill(details);

                var result = new DocumentRecord();
                // Only the first row is used, and no row throws IndexOutOfRangeException. Code
                // holds the surname, Name the first name and Region the patronymic, as
                // GetFormattedApplicantName expects.
                result.Code = details.ClaimantDetails[0].Surname;
                result.Description = details.ClaimantDetails[0].ClaimantId;
                result.Name = details.ClaimantDetails[0].FirstName;
                result.Region = details.ClaimantDetails[0].Patronymic;
                result.Key = details.ClaimantDetails[0].Inn;

                return result;
            }
        }

        /// <summary>
        /// Получить полное имя заявителя
        /// </summary>
        /// <param name="applicantInfo">Информация о заявителе</param>
        /// <returns>Имя заявителя</returns>
        private string GetFormattedApplicantName(DocumentRecord applicantInfo)
        {
            // A null applicant gives an empty name, so later name comparisons match only creditors
            // with an empty name.
            if (applicantInfo == null)
            {
                return string.Empty;
            }

            var result = new StringBuilder();

            // Parts are joined in the order surname, first name, patronymic, with NameSeparator
            // only between non-empty parts. For example, an empty first name joins the surname and
            // patronymic with one separator.
            if (applicantInfo.Code != string.Empty)
            {
                result.Append(applicantInfo.Code);
            }

            if (applicantInfo.Name != string.Empty)
            {
                if (result.Length > 0)
                {
                    result.Append(StringTable.NameSeparator());
                }

                result.Append(applicantInfo.Name);
            }

            if (applicantInfo.Region != string.Empty)
            {
                if (result.Length > 0)
                {
                    result.Append(StringTable.NameSeparator());
                }

                result.Append(applicantInfo.Region);
            }

            return result.ToString();
        }

        /// <summary>
        /// Выдать информацию о перечне типов очередей выплат
        /// </summary>
        /// <param name="claimQueues">Список идентификаторов типов очередей</param>
        /// <returns>Часть запроса к БД о типах очередей</returns>
        private string GetClaimTermins(IEnumerable<int> claimQueues)
        {
            // A null or empty queue list yields EmptyValue, and callers then add no queue filter.
            if (claimQueues == null || claimQueues.Count() == 0)
            {
                return StringTable.EmptyValue();
            }

            // For example, {1, 2, 3} becomes "1", "2" and "3". These are joined with ListSeparator
            // and placed into the ClaimQueuesCondition format.
            var values = claimQueues.Select(item => item.ToString()).ToArray();
            return string.Format(StringTable.ClaimQueuesCondition(), string.Join(StringTable.ListSeparator(), values));
        }

        #endregion

        /// <summary>
        /// A mutable value type returned by copy from GetClaimGroupInfoByClaimId. Its default has
        /// Guid.Empty as the linked id, which means no link.
        /// </summary>
        private struct ClaimLinkState
        {
            /// <summary>
            /// Holds the queue code read from column 0, or 0 when that column was null.
            /// </summary>
            private int queueCode;
            /// <summary>
            /// Holds the linked claim id from column 1. InsertRepaymentClaim compares it with
            /// Guid.Empty.
            /// </summary>
            private Guid linkedClaimId;

            public int GetQueueCode()
            {
                return queueCode;
            }

            public void SetQueueCode(int value)
            {
                queueCode = value;
            }

            public Guid GetLinkedClaimId()
            {
                return linkedClaimId;
            }

            public void SetLinkedClaimId(Guid value)
            {
                linkedClaimId = value;
            }
        }
    }
}
