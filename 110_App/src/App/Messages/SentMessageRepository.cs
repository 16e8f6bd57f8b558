/*
 * Stores and reads creditor claim records through one shared IDbConnection, and reads related
 * procedure, review and message data from the same database. Every public method builds a command
 * with CreateCommand, binds its ids and values as parameters, runs it, and maps reader columns to
 * domain objects with the private Read helpers. All of them take an optional IDbTransaction, so a
 * caller can group several calls into one unit of work; InsertAdded opens and finishes its own
 * transaction when none is passed in. Any failure is rethrown as a new Exception with a
 * method-specific message and the original as its inner exception. InsertDemand and UpdateDates
 * derive the same estimated date from the receipt date, so the demand record and later date
 * updates stay consistent.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

using GARTARO.DBHelpers;
using GARTARO.EFRSB.DB.Datasets;
using GARTARO.EFRSB.DB.DAO;

using OBVEVO.Domain.Registry;

using AmaCore;
using App.Quarters;
using App.Resources;

namespace App.Messages
{
    internal class SentMessageRepository
    {
        /// <summary>
        /// Not bound as a parameter: written into the DeleteByItemId and MessageInfo query texts
        /// with string.Format, and stored as item_type on new demand rows, so changing it changes
        /// both the filters and the new data.
        /// </summary>
        private const int ItemTypeCode = 7;

        /// <summary>
        /// Written into the ReviewRecords query text with string.Format and stored as message_type
        /// on demand rows; a row inserted under one value is only found by queries formatted with
        /// that same value.
        /// </summary>
        private const int MessageTypeCode = 25;

        /// <summary>
        /// Day offset handed to PeriodCalendar.AddDays2 in InsertDemand and UpdateDates; both must
        /// use the same value or a demand's estimated date changes when its dates are updated.
        /// </summary>
        private const int EstimateDaysOffset = 5;

        /// <summary>
        /// Set once by the constructor and shared by every command, adapter and self-started
        /// transaction; this class never opens, closes or disposes it.
        /// </summary>
        private IDbConnection connection;

        /// <summary>
        /// Column list joined into the SELECT of GetById and GetDataSet; ReadClaim reads columns by
        /// these same StringTable names, so a column added here must also be read there to reach
        /// the CreditorClaim.
        /// </summary>
        private string[] claimColumns =
        {
        StringTable.CachedString727(),
        StringTable.CachedString747(),
        StringTable.CachedString730(),
        StringTable.CachedString728(),
        StringTable.CachedString729(),
        StringTable.CachedString731(),
        StringTable.LocalText701(),
        StringTable.ReasonDocNameColumn(),
        StringTable.ReasonDocNumberColumn(),
        StringTable.ReasonDocDateColumn(),
        StringTable.StatedClaimAmountColumn(),
        StringTable.ReviewSentColumn(),
        StringTable.DateReviewSentColumn(),
        StringTable.DateTimeCreatedColumn(),
        StringTable.LocalText699(),
    };

        public SentMessageRepository(IDbConnection oConnection)
        {
            // A null connection is rejected at construction, so no later method checks it.
            if (oConnection == null)
            {
                throw new ArgumentNullException(StringTable.ConnectionArgName());
            }

            this.connection = oConnection;
        }

        /// <summary>
        /// Returns true only when the query yields a positive count for the id, for example a
        /// scalar of 1 gives true and 0 gives false.
        /// </summary>
        public bool Exists(Guid id, IDbTransaction transaction = null)
        {
            string query = StringTable.SentItemExistsQuery();

            try
            {
                using (IDbCommand command = this.CreateCommand(query, transaction))
                {
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.SentItemIdParam(), DbType.Guid, id);

                    object scalarResult = command.ExecuteScalar();

                    // A query with no rows can give null and an aggregate over no rows can give
                    // DBNull; both are read as "not found" instead of letting Convert.ToInt32 run
                    // on them.
                    if (scalarResult == null || DBNull.Value.Equals(scalarResult))
                    {
                        return false;
                    }

                    return Convert.ToInt32(scalarResult) > 0;
                }
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.SentItemExistsError(), ex);
            }
        }

        /// <summary>
        /// Reads at most one claim; returns null when no row matches, and ignores any rows after
        /// the first.
        /// </summary>
        public CreditorClaim GetById(Guid id, IDbTransaction transaction = null)
        {
            // Same joined list as GetDataSet, so both return the same column set in the same
            // order.
            string columns = string.Join(StringTable.LocalText487(), this.claimColumns);

            string query = StringTable.SelectPrefix() + columns + StringTable.SentItemByIdFrom();

            try
            {
                CreditorClaim reportItem = null;

                using (IDbCommand command = this.CreateCommand(query, transaction))
                {
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.SentItemIdParam(), DbType.Guid, id);

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            reportItem = this.ReadClaim(reader);
                        }
                    }
                }

                return reportItem;
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.SentItemByIdError(), ex);
            }
        }

        /// <summary>
        /// Overwrites every stored field of the claim with the id oItem.Id; the id argument is not
        /// bound to the query. DateTimeCreated is not sent, so the creation time set by Insert is
        /// kept.
        /// </summary>
        public void Update(CreditorClaim oItem, Guid id, IDbTransaction transaction = null)
        {
            string query = StringTable.SentItemUpdateQuery();

            try
            {
                using (IDbCommand command = this.CreateCommand(query, transaction))
                {
                    // If the provider binds parameters by position, as OLE DB does, the order of
                    // these calls must match the placeholders in the update query, with the id
                    // last.
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, oItem.ManProcId);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.CreditorNameParam(), DbType.String, oItem.CreditorName);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.CreditorInnParam(), DbType.String, oItem.CreditorInn);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.CreditorOgrnParam(), DbType.String, oItem.CreditorOgrn);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.CreditorIsOrganizationParam(), DbType.Boolean, oItem.CreditorIsOrganization);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.ReceiptDateParam(), DbType.DateTime, oItem.ReceiptDate);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.ReasonDocNameParam(), DbType.String, oItem.ReasonDocName);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.ReasonDocNumberParam(), DbType.String, oItem.ReasonDocNumber);
                    // The nullable dates go through ToDbValue and not straight in, unlike
                    // ReceiptDate, which is always a plain DateTime.
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.ReasonDocDateParam(), DbType.DateTime, this.ToDbValue(oItem.ReasonDocDate));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.StatedClaimAmountParam(), DbType.Currency, oItem.StatedClaimAmount);
                    // The enum status is stored as its short number and turned back into the enum
                    // by the (short) read in ReadClaim.
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.ReviewSentParam(), DbType.Int16, Convert.ToInt16(oItem.ReviewSent));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.DateReviewSentParam(), DbType.DateTime, this.ToDbValue(oItem.DateReviewSent));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.ClaimSumParam(), DbType.Currency, oItem.ClaimSum);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.SentItemIdParam(), DbType.Guid, oItem.Id);

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.SentItemUpdateError(), ex);
            }
        }

        /// <summary>
        /// Returns the id the row was stored under. An empty id is replaced on the passed object
        /// itself, so the caller's CreditorClaim carries the new id afterwards.
        /// </summary>
        public Guid Insert(CreditorClaim oItem, IDbTransaction transaction = null)
        {
            if (oItem.Id == Guid.Empty)
            {
                oItem.Id = Guid.NewGuid();
            }

            string query = StringTable.SentItemInsertQuery();

            try
            {
                using (IDbCommand command = this.CreateCommand(query, transaction))
                {
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.SentItemIdParam(), DbType.Guid, oItem.Id);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, oItem.ManProcId);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.CreditorNameParam(), DbType.String, oItem.CreditorName);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.CreditorInnParam(), DbType.String, oItem.CreditorInn);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.CreditorOgrnParam(), DbType.String, oItem.CreditorOgrn);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.CreditorIsOrganizationParam(), DbType.Boolean, oItem.CreditorIsOrganization);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.ReceiptDateParam(), DbType.DateTime, oItem.ReceiptDate);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.ReasonDocNameParam(), DbType.String, oItem.ReasonDocName);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.ReasonDocNumberParam(), DbType.String, oItem.ReasonDocNumber);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.ReasonDocDateParam(), DbType.DateTime, this.ToDbValue(oItem.ReasonDocDate));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.StatedClaimAmountParam(), DbType.Currency, oItem.StatedClaimAmount);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.ReviewSentParam(), DbType.Int16, Convert.ToInt16(oItem.ReviewSent));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.DateReviewSentParam(), DbType.DateTime, this.ToDbValue(oItem.DateReviewSent));
                    // The creation time is always the local clock at insert time; any
                    // DateTimeCreated already on oItem is not used.
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.DateTimeCreatedParam(), DbType.DateTime, DateTime.Now);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.ClaimSumParam(), DbType.Currency, oItem.ClaimSum);

                    command.ExecuteNonQuery();

                    // Returned only after ExecuteNonQuery succeeds; a failed insert throws
                    // instead, even though oItem may already hold a newly generated id.
                    return oItem.Id;
                }
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.SentItemInsertError(), ex);
            }
        }

        /// <summary>
        /// Runs the delete once; no row count is checked, so deleting an id that does not exist
        /// completes without error.
        /// </summary>
        public void Delete(Guid id, IDbTransaction transaction = null)
        {
            string query = StringTable.SentItemDeleteQuery();

            try
            {
                using (IDbCommand command = this.CreateCommand(query, transaction))
                {
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.SentItemIdParam(), DbType.Guid, id);
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.SentItemDeleteError(), ex);
            }
        }

        /// <summary>
        /// Reads the procedure summary for the procedure id bound to the LocalText649 parameter;
        /// returns null when no row matches.
        /// </summary>
        public ProcedureSummary GetManager(Guid id, IDbTransaction transaction = null)
        {

            // The procedure type column text differs when the connection is MS Access, so the
            // SELECT is assembled per connection type on each call.
            string saleTypesColumn = DBCommandsHelper.IsMSAccess(this.connection)
                ? StringTable.AccessProcedureTypeColumn()
                : StringTable.ProcedureTypeColumn();

            string query = StringTable.ProcedureSummarySelect() + saleTypesColumn + StringTable.ProcedureSummaryFrom();

            try
            {
                ProcedureSummary concursItem = null;

                using (IDbCommand command = this.CreateCommand(query, transaction))
                {
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, id);

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            concursItem = this.ReadProcedureSummary(reader);
                        }
                    }
                }

                return concursItem;
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.ProcedureSummaryError(), ex);
            }
        }

        /// <summary>
        /// Returns every matching review record as a list, which is empty, not null, when no rows
        /// match.
        /// </summary>
        public IEnumerable<ReviewRecord> GetItems(Guid id, IDbTransaction transaction = null)
        {
            // The message type code is put into the query text itself; only the procedure id is a
            // parameter.
            string query = string.Format(StringTable.ReviewRecordsQuery(), MessageTypeCode);

            try
            {
                List<ReviewRecord> resultList = new List<ReviewRecord>();

                using (IDbCommand command = this.CreateCommand(query, transaction))
                {
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, id);

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            ReviewRecord item = this.ReadReviewRecord(reader);
                            resultList.Add(item);
                        }
                    }
                }

                return resultList;
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.ReviewRecordsError(), ex);
            }
        }

        /// <summary>
        /// Returns the MessageInfo2 of the first row matching the item id and ItemTypeCode, or null
        /// when there is none.
        /// </summary>
        public MessageInfo2 GetDebtorDetails(Guid id, IDbTransaction transaction = null)
        {
            string query = string.Format(StringTable.MessageInfoQuery(), ItemTypeCode);

            try
            {
                MessageInfo2 lotItem = null;

                using (IDbCommand command = this.CreateCommand(query, transaction))
                {
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.ItemIdParam(), DbType.Guid, id);

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            lotItem = this.ReadMessageInfo(reader);
                        }
                    }
                }

                return lotItem;
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.MessageInfoError(), ex);
            }
        }

        /// <summary>
        /// Deletes the rows for the item id whose type matches ItemTypeCode; other item types with
        /// the same id are left as they are.
        /// </summary>
        public void DeleteByItemId(Guid id, IDbTransaction transaction = null)
        {
            string query = string.Format(StringTable.DeleteByItemIdQuery(), ItemTypeCode);

            try
            {
                using (IDbCommand command = this.CreateCommand(query, transaction))
                {
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.ItemIdParam(), DbType.Guid, id);
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.DeleteByItemIdError(), ex);
            }
        }

        /// <summary>
        /// Returns the debtor id for a procedure id and never returns Guid.Empty for a missing row:
        /// it throws instead.
        /// </summary>
        public Guid GetDebtorId(Guid id, IDbTransaction transaction = null)
        {
            string query = StringTable.DebtorIdQuery();

            try
            {
                using (IDbCommand command = this.CreateCommand(query, transaction))
                {
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, id);

                    object queryResult = command.ExecuteScalar();

                    if (queryResult != null && !queryResult.Equals(DBNull.Value))
                    {
                        // A direct cast, so a scalar of any type other than Guid throws
                        // InvalidCastException, which is wrapped like every other failure.
                        return (Guid)queryResult;
                    }

                    // This exception, with the id in its message, is caught by the catch below and
                    // becomes the inner exception of the DebtorIdError exception the caller sees.
                    throw new Exception(string.Format(StringTable.DebtorNotFoundError(), id));
                }
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.DebtorIdError(), ex);
            }
        }

        /// <summary>
        /// Fills a typed MessageDataSet with the claims for the id bound to LocalText649, the same
        /// parameter that carries ManProcId in Insert and Update, so the set holds rows of one
        /// procedure.
        /// </summary>
        public MessageDataSet GetDataSet(Guid id, IDbTransaction transaction = null)
        {
            string columns = string.Join(StringTable.LocalText487(), this.claimColumns);

            string query = StringTable.SelectPrefix() + columns + StringTable.SentItemDataSetFrom();

            try
            {
                using (IDbCommand command = this.CreateCommand(query, transaction))
                {
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, id);

                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(this.connection);

                    MessageDataSet resultDataSet = new MessageDataSet();

                    // The adapter runs the command during Fill; the command is disposed when the
                    // using block ends, while the filled data set is still returned.
                    adapter.SelectCommand = command;

                    // Fill names its result table with the default name; this mapping sends those
                    // rows into the typed table named by SentItemTableName instead of a new
                    // untyped table.
                    adapter.TableMappings.Add(StringTable.DefaultTableName(), StringTable.SentItemTableName());

                    adapter.Fill(resultDataSet);

                    return resultDataSet;
                }
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.SentItemDataSetError(), ex);
            }
        }

        /// <summary>
        /// Inserts only rows in the Added state; modified, deleted and unchanged rows are skipped.
        /// Row states are not reset here, so calling it twice on the same set inserts the same rows
        /// twice.
        /// </summary>
        public void InsertAdded(MessageDataSet dataSet, IDbTransaction outerTransaction = null)
        {
            IDbTransaction transaction = outerTransaction;

            try
            {
                // With no outer transaction this method owns one for all rows, so either every
                // added row is stored or none is. BeginTransaction needs the connection to be open
                // already.
                if (transaction == null)
                {
                    transaction = this.connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }

                foreach (MessageDataSet.MessageRow addedRow in dataSet.Messages)
                {
                    if (addedRow.RowState == DataRowState.Added)
                    {
                        CreditorClaim reportItem = this.ToClaim(addedRow);
                        // Insert gives a claim with an empty id a new Guid; the data row itself
                        // keeps its old value, since only the copied CreditorClaim is changed.
                        this.Insert(reportItem, transaction);
                    }
                }

                // A transaction passed in by the caller is left open for the caller to commit or
                // roll back.
                if (outerTransaction == null)
                {
                    transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                // Rollback runs only for a transaction this method started; if BeginTransaction
                // itself failed, transaction is still null and there is nothing to roll back.
                if (outerTransaction == null && transaction != null)
                {
                    transaction.Rollback();
                }

                throw new Exception(StringTable.InsertAddedError(), ex);
            }
        }

        /// <summary>
        /// Adds one demand row tied to the claim through item_id and manager_procedure_id. The
        /// debtor lookup runs first in the same transaction, so a procedure with no debtor stops
        /// the insert with an exception.
        /// </summary>
        public void InsertDemand(CreditorClaim oItem, IDbTransaction transaction = null)
        {
            try
            {
                EfrsbDemandDS efrsbDemandDS = new EfrsbDemandDS();
                EfrsbDemandDS.EfrsbDemandRow row = efrsbDemandDS.EfrsbDemand.NewEfrsbDemandRow();

                row.id = Guid.NewGuid();
                // GetDebtorId throws when no debtor is found, so no demand row is added for such a
                // procedure.
                row.debtor_id = this.GetDebtorId(oItem.ManProcId, transaction);
                row.manager_procedure_id = oItem.ManProcId;
                row.item_id = oItem.Id;
                row.message_type = (short)MessageTypeCode;
                row.message_arbitral_decree_type = -1;
                row.date_need_occurrence = oItem.ReceiptDate;
                PeriodCalendar calendar = new PeriodCalendar(AppConfig.Instance().ActiveFolder());
                // Estimated date is the receipt date moved by EstimateDaysOffset through the
                // calendar of the active folder; UpdateDates repeats this so a changed receipt
                // date moves both dates.
                row.date_estimated = calendar.AddDays2(oItem.ReceiptDate, EstimateDaysOffset);
                row.item_type = ItemTypeCode;
                efrsbDemandDS.EfrsbDemand.AddEfrsbDemandRow(row);

                // The DAO stores the demand through the same connection and the caller's
                // transaction, if any.
                new EfrsbDemandDAO(this.connection).DoInsertCommand(efrsbDemandDS, transaction);
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.DemandInsertError(), ex);
            }
        }

        /// <summary>
        /// Recomputes the occurrence and estimated dates of the demand records for this claim and
        /// procedure from the claim's current ReceiptDate.
        /// </summary>
        public void UpdateDates(CreditorClaim oItem, IDbTransaction transaction = null)
        {
            string query = StringTable.UpdateDatesQuery();

            try
            {
                using (IDbCommand command = this.CreateCommand(query, transaction))
                {
                    // The occurrence date is the receipt date itself, matching
                    // date_need_occurrence as set in InsertDemand.
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.OccurrenceDateParam(), DbType.DateTime, oItem.ReceiptDate);

                    PeriodCalendar calendar = new PeriodCalendar(AppConfig.Instance().ActiveFolder());
                    DateTime estimatedDate = calendar.AddDays2(oItem.ReceiptDate, EstimateDaysOffset);

                    DBCommandsHelper.AddParameterWithValue(command, StringTable.EstimatedDateParam(), DbType.DateTime, estimatedDate);

                    DBCommandsHelper.AddParameterWithValue(command, StringTable.ItemIdParam(), DbType.Guid, oItem.Id);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, oItem.ManProcId);

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.UpdateDatesError(), ex);
            }
        }


        // .............................................................................................................
        // ---------------------------------- PRIVATE METHODS ------------------------------------------------

        private CreditorClaim ReadClaim(IDataReader reader)
        {
            // Column names match claimColumns; a column left out of the SELECT cannot be read
            // here.
            CreditorClaim reportItem = new CreditorClaim
            {
                Id = DBCommandsHelper.ReadOrDefault(reader, StringTable.CachedString727(), default(Guid)),
                ManProcId = DBCommandsHelper.ReadOrDefault(reader, StringTable.CachedString747(), default(Guid)),
                CreditorName = DBCommandsHelper.ReadOrDefault(reader, StringTable.CachedString730(), (string)null),
                CreditorInn = DBCommandsHelper.ReadOrDefault(reader, StringTable.CachedString728(), (string)null),
                CreditorOgrn = DBCommandsHelper.ReadOrDefault(reader, StringTable.CachedString729(), (string)null),
                CreditorIsOrganization = DBCommandsHelper.ReadOrDefault(reader, StringTable.CachedString731(), false),
                ReceiptDate = DBCommandsHelper.ReadOrDefault(reader, StringTable.LocalText701(), default(DateTime)),
                ReasonDocName = DBCommandsHelper.ReadOrDefault(reader, StringTable.ReasonDocNameColumn(), (string)null),
                ReasonDocNumber = DBCommandsHelper.ReadOrDefault(reader, StringTable.ReasonDocNumberColumn(), (string)null),
                ReasonDocDate = DBCommandsHelper.ReadOrDefault(reader, StringTable.ReasonDocDateColumn(), default(DateTime?)),
                StatedClaimAmount = DBCommandsHelper.ReadOrDefault(reader, StringTable.StatedClaimAmountColumn(), decimal.Zero),
            };

            // The status is read as a short, the width Update and Insert write it with, and then
            // cast to the enum; a stored number with no named enum member still casts without
            // error.
            short intVal = DBCommandsHelper.ReadOrDefault(reader, StringTable.ReviewSentColumn(), (short)0);
            reportItem.ReviewSent = (ReviewSentStatuses)intVal;
            reportItem.DateReviewSent = DBCommandsHelper.ReadOrDefault(reader, StringTable.DateReviewSentColumn(), default(DateTime?));
            reportItem.DateTimeCreated = DBCommandsHelper.ReadOrDefault(reader, StringTable.DateTimeCreatedColumn(), default(DateTime));
            reportItem.ClaimSum = DBCommandsHelper.ReadOrDefault(reader, StringTable.LocalText699(), decimal.Zero);

            return reportItem;
        }

        /// <summary>
        /// Builds the summary plus a short manager name: the LocalText704 value, NameSeparator,
        /// then the first letter of each of the two other name parts, each followed by InitialDot.
        /// </summary>
        private ProcedureSummary ReadProcedureSummary(IDataReader reader)
        {
            ProcedureSummary invitation =
                new ProcedureSummary
                {
                    ManProcId = DBCommandsHelper.ReadOrDefault(reader, StringTable.CachedString747(), default(Guid)),
                    DebtorName = DBCommandsHelper.ReadOrDefault(reader, StringTable.DebtorNameColumn(), string.Empty),
                    DebtorInn = DBCommandsHelper.ReadOrDefault(reader, StringTable.LocalText702(), string.Empty),
                    ProcedureTypeName = DBCommandsHelper.ReadOrDefault(reader, StringTable.ProcedureTypeNameColumn(), string.Empty)
                };

            string contactPersonPrefix = DBCommandsHelper.ReadOrDefault(reader, StringTable.LocalText704(), string.Empty);

            string contactPersonHalfName1 = DBCommandsHelper.ReadOrDefault(reader, StringTable.LocalText705(), string.Empty);
            // Only the first character is kept; an empty value gives an empty initial, but
            // InitialDot is still appended after it.
            contactPersonHalfName1 = contactPersonHalfName1.Length > 0 ? contactPersonHalfName1[0].ToString() : string.Empty;

            string contactPersonHalfName2 = DBCommandsHelper.ReadOrDefault(reader, StringTable.LocalText706(), string.Empty);
            contactPersonHalfName2 = contactPersonHalfName2.Length > 0 ? contactPersonHalfName2[0].ToString() : string.Empty;

            // For parts "Abc" and "Def" with prefix P, the result is P, NameSeparator, "A",
            // InitialDot, "D", InitialDot.
            invitation.ManagerName = contactPersonPrefix + StringTable.NameSeparator() + contactPersonHalfName1 + StringTable.InitialDot() + contactPersonHalfName2 + StringTable.InitialDot();

            invitation.IsClosed = DBCommandsHelper.ReadOrDefault(reader, StringTable.IsClosedColumn(), false);

            return invitation;
        }

        /// <summary>
        /// Maps one review row; IsClosed is read by hand because the column can arrive either as a
        /// bool or as a number, depending on the database.
        /// </summary>
        private ReviewRecord ReadReviewRecord(IDataReader reader)
        {
            ReviewRecord item = new ReviewRecord();
            item.Id = DBCommandsHelper.ReadOrDefault(reader, StringTable.CachedString727(), default(Guid));
            item.ProcedureId = DBCommandsHelper.ReadOrDefault(reader, StringTable.CachedString747(), default(Guid));
            item.DebtorName = DBCommandsHelper.ReadOrDefault(reader, StringTable.CachedString730(), (string)null);
            item.ManagerName = DBCommandsHelper.ReadOrDefault(reader, StringTable.ReasonDocNameColumn(), (string)null);
            item.Amount = DBCommandsHelper.ReadOrDefault(reader, StringTable.LocalText699(), decimal.Zero);
            item.ReviewDate = DBCommandsHelper.ReadOrDefault(reader, StringTable.LocalText701(), default(DateTime));
            short shortVal = DBCommandsHelper.ReadOrDefault(reader, StringTable.ReviewSentColumn(), (short)0);
            item.ReviewStatus = (ReviewSentStatuses)shortVal;
            // Stays false when the column is DBNull or holds a value that cannot be read as a
            // number.
            item.IsClosed = false;
            // GetOrdinal throws if the column is missing from the query, so the review query must
            // always select it.
            int isWatchedColumnPopulation = reader.GetOrdinal(StringTable.ReviewClosedColumn());
            if (!reader.IsDBNull(isWatchedColumnPopulation))
            {
                object isWatchedColumnValue = reader.GetValue(isWatchedColumnPopulation);
                if (isWatchedColumnValue is bool)
                {
                    item.IsClosed = (bool)isWatchedColumnValue;
                }
                else
                {
                    // A numeric value counts as closed only when it equals -1; 0, 1 and any other
                    // number leave IsClosed false.
                    int databaseValue = -1;
                    try
                    {
                        int boolAsInt = Convert.ToInt32(isWatchedColumnValue);
                        item.IsClosed = boolAsInt == databaseValue;
                    }
                    catch (FormatException)
                    {
                    }
                }
            }

            return item;
        }

        /// <summary>
        /// Reads only the message number and publication date from the current row.
        /// </summary>
        private MessageInfo2 ReadMessageInfo(IDataReader reader)
        {
            return
                new MessageInfo2
                {
                    MessageNumber = DBCommandsHelper.ReadOrDefault(reader, StringTable.MessageNumberColumn(), (string)null),
                    PublicationDate = DBCommandsHelper.ReadOrDefault(reader, StringTable.PublicationDateColumn(), default(DateTime?)),
                };
        }

        /// <summary>
        /// Copies a typed data set row into a CreditorClaim so the Insert path can be reused for
        /// data set rows.
        /// </summary>
        private CreditorClaim ToClaim(MessageDataSet.MessageRow row)
        {
            CreditorClaim reportItem = new CreditorClaim();

            reportItem.Id = row.Id;
            reportItem.ManProcId = row.ManProcId;
            reportItem.CreditorName = row.CreditorName;
            reportItem.CreditorInn = row.CreditorInn;
            reportItem.CreditorOgrn = row.CreditorOgrn;
            reportItem.ReceiptDate = row.ReceiptDate;
            reportItem.ReasonDocName = row.ReasonDocName;
            reportItem.ReasonDocNumber = row.ReasonDocNumber;
            reportItem.CreditorIsOrganization = row.CreditorIsOrganization;

            // Typed data set rows throw when a DBNull column is read through its property, so
            // nullable columns are tested first and left at the claim's own initial value when
            // null.
            if (!row.IsReasonDocDateNull())
            {
                reportItem.ReasonDocDate = row.ReasonDocDate;
            }

            // Read without a null test, so a row with a null ClaimSum throws here and fails the
            // whole InsertAdded call.
            reportItem.ClaimSum = row.ClaimSum;

            if (!row.IsStatedClaimAmountNull())
            {
                reportItem.StatedClaimAmount = row.StatedClaimAmount;
            }

            // The row's numeric status is cast to the enum, the same way ReadClaim does it.
            reportItem.ReviewSent = (ReviewSentStatuses) row.ReviewSent;

            if (!row.IsDateReviewSentNull())
            {
                reportItem.DateReviewSent = row.DateReviewSent;
            }

            // Copied here, but Insert replaces it with the current time when the row is stored.
            reportItem.DateTimeCreated = row.DateTimeCreated;

            return reportItem;
        }

        /// <summary>
        /// Routes nullable values through DBCommandsHelper.DbValue before they are bound, instead
        /// of passing the raw object.
        /// </summary>
        private object ToDbValue(object aObject)
        {
            return DBCommandsHelper.DbValue(aObject);
        }


        // Создаёт и возвращает (но НЕ запускает на выполнение) команду IDbCommand по заданным SQL и IDbTransaction
        private IDbCommand CreateCommand(string query, IDbTransaction transaction = null)
        {
            IDbCommand command = this.connection.CreateCommand();
            command.CommandText = query;

            command.Transaction = transaction;

            return command;
        }
    }
}
