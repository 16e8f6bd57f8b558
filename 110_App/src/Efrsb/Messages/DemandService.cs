/*
 * Builds, stores and queries demand rows in EfrsbDemandDS, each holding a message type and two
 * dates, a need date and an estimated date, for a procedure or a meeting item. InsertFromProcedure
 * and InsertFromItem each build a one-row dataset through the Create and Fill helpers, insert it,
 * and log and swallow any failure. The select, update, delete and move methods each create a new
 * EfrsbDemandDAO on the given connection and pass the optional transaction on.
 * ExecuteMessageCommand writes a procedure row's message number and date fields to the database,
 * and CopyMessageFields fills those same two fields from a demand row.
 */
namespace Efrsb.Messages
{
    using GARTARO.EFRSB.DB.DAO;
    using GARTARO.EFRSB.DB.Datasets;
    using App.Data4;
    using App.Efrsb.CreditorReport;
    using App.Resources;
    using AppointmentSync;
    using CreditorRegistry;
    using DataSync;
    using System;
    using System.Data;
    using System.Data.Common;
    using log4net;
    using System.Linq;

    #region Class: DemandService

    public class DemandService
    {
        #region Methods

        /// <summary>
        /// The caller sees no exception when building or inserting fails; it is only logged, and
        /// any rollback is up to the caller.
        /// </summary>
        public static void InsertFromProcedure(OBVEVO.Domain.Procedures.CourtProcedureInfo cpi, IDbConnection connection, IDbTransaction transaction = null)
        {
            try
            {
                EfrsbDemandDS ds = CreateDemandFromProcedure(cpi);
                Insert(ds, connection, transaction);
            }
            catch (Exception e)
            {
                Log.Error(StringTable.DemandCreateError(), e);
            }
        }

        /// <summary>
        /// Failures are handled as in InsertFromProcedure: logged, not rethrown.
        /// </summary>
        public static void InsertFromItem(CreditorMeetingDataSet.CreditorMeetingRow meeting, bool isResult, IDbConnection connection, IDbTransaction transaction = null)
        {
            try
            {
                EfrsbDemandDS ds = CreateDemandFromItem(meeting, isResult);
                Insert(ds, connection, transaction);
            }
            catch (Exception e)
            {
                Log.Error(StringTable.DemandCreateError(), e);
            }  
        }

        /// <summary>
        /// The whole dataset goes to the DAO's insert command, so rows built by the Create helpers,
        /// which are in the Added state, are what it receives.
        /// </summary>
        public static void Insert(EfrsbDemandDS ds, IDbConnection connection, IDbTransaction transaction = null)
        {
            EfrsbDemandDAO efrsbDemandDAO = new EfrsbDemandDAO(connection);
            efrsbDemandDAO.DoInsertCommand(ds, transaction);
        }

        public static EfrsbDemandDS SelectByProcedureAndMessageType(Guid manProcId, short msgType, IDbConnection connection, EfrsbDemandDS efrsbDemandDS = null, IDbTransaction transaction = null)
        {
            EfrsbDemandDAO efrsbDemandDAO = new EfrsbDemandDAO(connection);
            return efrsbDemandDAO.DoSelectCommandByManProcIdAndMessageType(manProcId, msgType, efrsbDemandDS: efrsbDemandDS, transaction: transaction);
        }

        /// <summary>
        /// Same DAO method name as the single-type lookup, called here with an array of message
        /// types; a given dataset and transaction are passed through unchanged.
        /// </summary>
        public static EfrsbDemandDS SelectByProcedureAndMessageTypes(Guid manProcId, short[] msgType, IDbConnection connection, EfrsbDemandDS efrsbDemandDS = null, IDbTransaction transaction = null)
        {
            EfrsbDemandDAO efrsbDemandDAO = new EfrsbDemandDAO(connection);
            return efrsbDemandDAO.DoSelectCommandByManProcIdAndMessageType(manProcId, msgType, efrsbDemandDS: efrsbDemandDS, transaction: transaction);
        }

        public static EfrsbDemandDS SelectByProcedureItemAndMessageType(Guid manProcId, Guid itemId, short messageType, IDbConnection connection, EfrsbDemandDS efrsbDemandDS = null, IDbTransaction transaction = null)
        {
            return new EfrsbDemandDAO(connection).DoSelectCommandByManProcIditemIdAndMessageType(manProcId, itemId, messageType, efrsbDemandDS: efrsbDemandDS, transaction: transaction);
        }

        public static void Update(EfrsbDemandDS ds, IDbConnection connection, IDbTransaction transaction = null)
        {
            EfrsbDemandDAO efrsbDemandDAO = new EfrsbDemandDAO(connection);
            efrsbDemandDAO.DoUpdateCommand(ds, transaction);
        }

        public static void DeleteAllByProcedure(Guid manProcId, IDbConnection connection, IDbTransaction transaction = null)
        {
            EfrsbDemandDAO efrsbDemandDAO = new EfrsbDemandDAO(connection);
            efrsbDemandDAO.DoDeleteAllCommandByManProcId(manProcId, transaction);
        }

        /// <summary>
        /// The DAO method is named item-then-procedure but takes manProcId first, matching this
        /// call's order.
        /// </summary>
        public static void DeleteByItemAndProcedure(Guid manProcId, Guid itemId, IDbConnection connection, IDbTransaction transaction = null)
        {
            EfrsbDemandDAO efrsbDemandDAO = new EfrsbDemandDAO(connection);
            efrsbDemandDAO.DoDeleteCommandByItemIdAndManProcId(manProcId, itemId, transaction);
        }

        /// <summary>
        /// Inserts run before updates, and each runs only when rows in that state exist; rows in
        /// the Deleted state are not handled here.
        /// </summary>
        public static void Save(EfrsbDemandDS ds, IDbConnection connection, IDbTransaction transaction = null)
        {
            if (ds.HasChanges(DataRowState.Added))
            {
                Insert(ds, connection, transaction);
            }
            if (ds.HasChanges(DataRowState.Modified))
            {
                Update(ds, connection, transaction);
            }
        }

        /// <summary>
        /// Unlike the insert helpers, a failure here is logged and then rethrown wrapped with the
        /// same message, so the caller can abort its transaction.
        /// </summary>
        public static void ExecuteMessageCommand(ManagerProcedureDataSet.ManagerProcedureRow concreteReq, IDbConnection connection, IDbTransaction transaction = null)
        {
            try
            {
                using (IDbCommand comm = connection.CreateCommand())
                {
                    comm.CommandText = StringTable.LocalText646();
                    if (transaction != null)
                        comm.Transaction = transaction;

                    // Typed-dataset properties throw when their column is null, so the null checks
                    // send DBNull instead; Column32 pairs with TextValue15 and Column29 with
                    // DateValue12, as in CopyMessageFields.
                    if (concreteReq.IsColumn32Null())
                        DbAdapterHelper.AddParameter(comm, StringTable.LocalText647(), DBNull.Value, DbType.String);
                    else
                        DbAdapterHelper.AddParameter(comm, StringTable.LocalText647(), concreteReq.TextValue15, DbType.String);

                    if (concreteReq.IsColumn29Null())
                        DbAdapterHelper.AddParameter(comm, StringTable.LocalText648(), DBNull.Value, DbType.DateTime);
                    else
                        DbAdapterHelper.AddParameter(comm, StringTable.LocalText648(), concreteReq.DateValue12, DbType.DateTime);

                    // IdentifierValue4 is the same procedure id that FillRowFromItem stores as
                    // manager_procedure_id.
                    DbAdapterHelper.AddParameter(comm, StringTable.LocalText649(), concreteReq.IdentifierValue4, DbType.Guid);
                    comm.ExecuteNonQuery();
                }
            }
            catch (Exception e)
            {
                string msg = StringTable.MessageFieldsUpdateError();
                Log.Error(msg, e);
                throw new Exception(msg, e);
            }
        }
        #endregion

        #region Helper Methods

        /// <summary>
        /// The returned row is added but not saved, so it stays in the Added state that Save checks
        /// for.
        /// </summary>
        public static EfrsbDemandDS CreateDemandFromProcedure(OBVEVO.Domain.Procedures.CourtProcedureInfo cpi)
        {
            EfrsbDemandDS ds = new EfrsbDemandDS();
            EfrsbDemandDS.EfrsbDemandRow row = ds.EfrsbDemand.NewEfrsbDemandRow();
            FillRowFromProcedure(row, cpi);
            ds.EfrsbDemand.AddEfrsbDemandRow(row);
            return ds;
        }

        public static EfrsbDemandDS CreateDemandFromItem(CreditorMeetingDataSet.CreditorMeetingRow meeting, bool isResult)
        {
            EfrsbDemandDS ds = new EfrsbDemandDS();
            EfrsbDemandDS.EfrsbDemandRow row = ds.EfrsbDemand.NewEfrsbDemandRow();
            FillRowFromItem(row, meeting, isResult);
            ds.EfrsbDemand.AddEfrsbDemandRow(row);
            return ds;
        }

        /// <summary>
        /// Procedure rows get message_type 1 and item_type 1 and no item_id.
        /// </summary>
        public static void FillRowFromProcedure(EfrsbDemandDS.EfrsbDemandRow row, OBVEVO.Domain.Procedures.CourtProcedureInfo cpi)
        {
            row.id = Guid.NewGuid();
            row.manager_procedure_id = cpi.ManProcId;
            row.debtor_id = cpi.Debtor.Id;
            var procedureKind = RecordHelper.FindAssetType(cpi.ProcedureType, null);
            row.message_type = (short)1;
            row.message_arbitral_decree_type = (short)MessageBuilder.MapProcedureKind(procedureKind);
            DateTime date;
            // The resolution date is used first and the order date second; DateTime.TryParse
            // follows the current culture, and if both fail the need date is DateTime.MinValue and
            // the estimate MinValue plus 30 days.
            if (!string.IsNullOrEmpty(cpi.DateResolution) && DateTime.TryParse(cpi.DateResolution, out date))
                row.date_need_occurrence = date;
            else
            {
                DateTime.TryParse(cpi.OrderDate, out DateTime outputDate);
                row.date_need_occurrence = outputDate;
            }
            // The estimate is 30 calendar days after the need date, not business days as for
            // meeting results.
            row.date_estimated = row.date_need_occurrence.AddDays(30);
            row.item_type = (short)1;
        }

        public static void FillRowFromItem(EfrsbDemandDS.EfrsbDemandRow row, CreditorMeetingDataSet.CreditorMeetingRow meeting, bool isResult)
        {
            // A matching procedure row is required: with none, FirstOrDefault gives null and
            // reading its fields below throws, which InsertFromItem catches and logs.
            ManagerProcedureDataSet.ManagerProcedureRow procedure = ProcedureService.LoadByIdentifier(meeting.ManagerProcedureId).ManagerProcedure.FirstOrDefault();
            int stageValue = meeting.Stage;
            ProcedureStage stage;
            // A numeric string always parses, even for an undefined member, so stage ends up as
            // (ProcedureStage)meeting.Stage.
            Enum.TryParse(stageValue.ToString(), out stage);
            CommonMessageType type = MessageBuilder.MapMeetingStatus(stage, isResult);
            row.id = Guid.NewGuid();
            row.manager_procedure_id = procedure.IdentifierValue4;
            row.debtor_id = procedure.DebtorId;
            row.item_id = meeting.Id;
            row.message_type = (short)type;
            // Meeting rows get -1 here, while procedure rows get a kind mapped from the procedure
            // type.
            row.message_arbitral_decree_type = -1;
            FillRowFromItemAndMessageType(row, meeting, type);
            row.item_type = (short)MessageBuilder.MapItemType(type);
        }

        public static void FillRowFromItemAndMessageType(EfrsbDemandDS.EfrsbDemandRow row, CreditorMeetingDataSet.CreditorMeetingRow meeting, CommonMessageType msgType)
        {
            FillDatesByMessageType(row, meeting.EventDate, msgType);
        }

        /// <summary>
        /// For example, for an event on day 100, a result message needs day 100 and is estimated 5
        /// business days later, while a notice is estimated on day 99 and needed on day 56.
        /// </summary>
        public static void FillDatesByMessageType(EfrsbDemandDS.EfrsbDemandRow row, DateTime chooseDate, CommonMessageType msgType)
        {
            switch (msgType)
            {
                case CommonMessageType.MeetingResult:
                case CommonMessageType.CommitteeMeetingResult:
                case CommonMessageType.WorkersMeetingResult:
                case CommonMessageType.ParticipantsMeetingResult:
                    row.date_need_occurrence = chooseDate;
                    row.date_estimated = MessageBuilder.AddBusinessDays(row.date_need_occurrence, 5);
                    break;
                case CommonMessageType.MeetingNotice:
                case CommonMessageType.MeetingNoticeEdit:
                case CommonMessageType.CommitteeMeetingNotice:
                case CommonMessageType.CommitteeMeetingNoticeEdit:
                    // The need date for a notice is 44 days before the event: one day back for the
                    // estimate, then 43 more.
                    row.date_estimated = chooseDate.AddDays(-1);
                    row.date_need_occurrence = row.date_estimated.AddDays(-43);
                    break;
                // Other message types leave both dates as they are.
                default:
                    break;
            }
        }

        /// <summary>
        /// Nulls in the demand row are copied as nulls through the Set...ToNull methods, because
        /// reading a null typed column would throw.
        /// </summary>
        public static void CopyMessageFields(ManagerProcedureDataSet.ManagerProcedureRow procedure, EfrsbDemandDS.EfrsbDemandRow row)
        {
            if (row.Ismessage_numberNull())
                procedure.SetColumn32ToNull();
            else
                procedure.TextValue15 = row.message_number;
            if (row.Ismessage_dateNull())
                procedure.SetColumn29ToNull();
            else
                procedure.DateValue12 = row.message_date;
        }

        /// <summary>
        /// Passes the procedure id, old item id, new item id and message type to the DAO in that
        /// order, with the optional transaction.
        /// </summary>
        public static void MoveDemandToAnotherItem(Guid manProcId, Guid itemIdOld, Guid itemIdNew, short messageType, IDbConnection connection, IDbTransaction transaction = null)
        {
            new EfrsbDemandDAO(connection).MoveDemandOnAnotherItem(manProcId, itemIdOld, itemIdNew, messageType, transaction);
        }

        /// <summary>
        /// Shared by the error handlers in InsertFromProcedure, InsertFromItem and
        /// ExecuteMessageCommand.
        /// </summary>
        private static readonly ILog Log = LogManager.GetLogger(typeof(DemandService));

        #endregion
    }
    #endregion
}
