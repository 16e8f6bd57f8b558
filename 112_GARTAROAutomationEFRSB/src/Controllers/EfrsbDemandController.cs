/*
 * Creates, reads, updates, moves and deletes EfrsbDemand rows, and reads EFRSB message XML into
 * models. A demand row is built in memory from one of three sources and then written through
 * EfrsbDemandDAO. From a court procedure it becomes one arbitral-decree row. From an assembly row
 * it becomes a meeting or meeting-result row, dated from the assembly date. From a creditor claim
 * it becomes a received-claim row and a registered-claim row. Most database methods create a fresh
 * DAO on the caller's connection and pass the optional transaction through; the creditor-claim
 * methods use DB.g_Connection with no transaction. EfrsbMessageParseHelper deserializes message
 * XML and extracts the arbitral decree type.
 */
using GARTARO.AutomationEFRSB.Models.MessageData;
using GARTARO.AutomationEFRSB.Models.MessageData.Demands;
using GARTARO.EFRSB.DB.DAO;
using GARTARO.EFRSB.DB.Datasets;
using Interop.Elrolor.Model;
using log4net;
using OBVEVO.Data;
using static OBVEVO.Data.AssemblyDS;
using OBVEVO.Data.BO;
using static OBVEVO.Data.ManagerProcedureDS;
using OBVEVO.Domain.Procedures;
using System;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Runtime;

namespace GARTARO.AutomationEFRSB.Controllers
{
  /// <summary>
  /// Stateless static methods; each database call builds its own EfrsbDemandDAO, so no connection
  /// or dataset is held between calls.
  /// </summary>
  public class EfrsbDemandController
  {
    private static readonly ILog _log = LogManager.GetLogger(typeof(EfrsbDemandController));

    #region CRUD


    /// <summary>
    /// Builds and inserts one arbitral-decree demand. Any exception, whether from building the row
    /// or from the insert, is logged and swallowed, so the caller cannot tell whether a row was
    /// written.
    /// </summary>
    public static void TryAddNewRowInDB(CourtProcedureInfo procedureInfo, IDbConnection conn, IDbTransaction? tr = null)
    {
      try
      {
        InsertNewRowInDB(GetEfrsbDemandDSWithNewRow(procedureInfo),  conn, tr);
      }
      catch (Exception e)
      {
        _log.Error("Произошла ошибка при попытке добавить запись", e);
      }
    }
    /// <summary>
    /// Same as the overload above, but for an assembly row. isResult is passed to GetMessageType to
    /// choose between the meeting notice and the meeting result message type.
    /// </summary>
    public static void TryAddNewRowInDB(AssemblyRow assemblyRow, bool isResult, IDbConnection conn, IDbTransaction? tr = null)
    {
      try
      {
        InsertNewRowInDB(GetEfrsbDemandDSWithNewRow(assemblyRow, isResult), conn, tr);
      }
      catch (Exception e)
      {
        _log.Error("Произошла ошибка при попытке добавить запись", e);
      }
    }

    /// <summary>
    /// Whatever rows the DAO insert command picks up from ds are written on conn, inside tr when
    /// one is given.
    /// </summary>
    public static void InsertNewRowInDB(EfrsbDemandDS ds,
                                        IDbConnection conn, IDbTransaction? tr = null)
    {
      EfrsbDemandDAO efrsbDemandDAO = new EfrsbDemandDAO(conn);
      efrsbDemandDAO.DoInsertCommand(ds, tr);
    }

    public static EfrsbDemandDS SelectRowByManProcIdAndMessageTypeFromDB(Guid manProcId, short messageType,
                                                                         IDbConnection conn, EfrsbDemandDS? ds = null, IDbTransaction? tr = null)
    {
      EfrsbDemandDAO efrsbDemandDAO = new EfrsbDemandDAO(conn);

      return efrsbDemandDAO.DoSelectCommandByManProcIdAndMessageType(manProcId, messageType, ds, tr);
    }

    /// <summary>
    /// Same as the single-type overload, but matches any of the message types in the array.
    /// </summary>
    public static EfrsbDemandDS SelectRowByManProcIdAndMessageTypeFromDB(Guid manProcId, short[] messageType,
                                                                         IDbConnection conn, EfrsbDemandDS? ds = null, IDbTransaction? tr = null)
    {
      EfrsbDemandDAO efrsbDemandDAO = new EfrsbDemandDAO(conn);

      return efrsbDemandDAO.DoSelectCommandByManProcIdAndMessageType(manProcId, messageType, ds, tr);
    }

    /// <summary>
    /// Narrows the selection further to one item id inside the procedure.
    /// </summary>
    public static EfrsbDemandDS SelectRowByManProcIdItemIdAndMessageTypeFromDB(Guid manProcId, Guid itemId,
                                                                               short messageType, IDbConnection conn,
                                                                               EfrsbDemandDS? ds = null, IDbTransaction? tr = null)
    {
      EfrsbDemandDAO efrsbDemandDAO = new EfrsbDemandDAO(conn);

      return efrsbDemandDAO.DoSelectCommandByManProcIditemIdAndMessageType(manProcId, itemId,
                                                                           messageType, ds, tr);
    }

    public static void UpdateRowInDB(EfrsbDemandDS ds,
                                     IDbConnection conn, IDbTransaction? tr = null)
    {
      EfrsbDemandDAO efrsbDemandDAO = new EfrsbDemandDAO(conn);
      efrsbDemandDAO.DoUpdateCommand(ds, tr);
    }

    public static void DeleteAllByManProcId(Guid manProcId, IDbConnection conn, IDbTransaction? tr = null)
    {
      EfrsbDemandDAO efrsbDemandDAO = new EfrsbDemandDAO(conn);
      efrsbDemandDAO.DoDeleteAllCommandByManProcId(manProcId, tr);
    }

    public static void DeleteByItemIdAndManProcId(Guid itemId, Guid manProcId, IDbConnection conn, IDbTransaction? tr = null)
    {
      EfrsbDemandDAO efrsbDemandDAO = new EfrsbDemandDAO(conn);

      efrsbDemandDAO.DoDeleteCommandByItemIdAndManProcId(itemId, manProcId, tr);
    }

    /// <summary>
    /// Insert runs before update, and each receives the whole dataset. A dataset whose only changes
    /// are deleted rows makes neither call.
    /// </summary>
    public static void UpdateAll(EfrsbDemandDS ds,
                                 IDbConnection conn, IDbTransaction? tr = null)
    {
      if (ds.HasChanges(DataRowState.Added))
      {
        InsertNewRowInDB(ds, conn, tr);
      }
      if (ds.HasChanges(DataRowState.Modified))
      {
        UpdateRowInDB(ds, conn, tr);
      }
    }

    /// <summary>
    /// Copies fedresurs_number and fedresurs_date from manProcRow into the ManagerProcedure row
    /// with the same manproc_id. Unlike the TryAdd methods, a failure is logged and then rethrown,
    /// wrapped in an Exception that carries the same message.
    /// </summary>
    public static void UpdateEfrsbDataInManProcRowInDB(ManagerProcedureRow manProcRow, IDbConnection conn, IDbTransaction? tr = null)
    {
      try
      {
        using IDbCommand? command = conn.CreateCommand();
        command.CommandText = "UPDATE ManagerProcedure SET fedresurs_number=@fedresurs_number, " +
                                                          "fedresurs_date=@fedresurs_date " +
                                                          "WHERE manproc_id=@manproc_id";
        // The command joins the transaction only when one is supplied; otherwise it runs on the
        // connection alone.
        if (tr != null)
          command.Transaction = tr;
        // Typed row getters throw on a DBNull column, so each nullable column is checked first and
        // sent as DBNull.Value.
        if (manProcRow.Isfedresurs_numberNull())
          command.AddParameterWithValue("@fedresurs_number", DBNull.Value, DbType.String);
        else
          command.AddParameterWithValue("@fedresurs_number", manProcRow.fedresurs_number, DbType.String);
        if (manProcRow.Isfedresurs_dateNull())
          command.AddParameterWithValue("@fedresurs_date", DBNull.Value, DbType.DateTime);
        else
          command.AddParameterWithValue("@fedresurs_date", manProcRow.fedresurs_date, DbType.DateTime);
        command.AddParameterWithValue("@manproc_id", manProcRow.manproc_id, DbType.Guid);


        // The affected row count is not checked, so an id that matches no row passes silently.
        command.ExecuteNonQuery();
      }
      catch (Exception e)
      {
        string msg = "Ошибка при попытке обновить номер и дату публикации в свойствах поцедуры.";
        _log.Error(msg, e);
        throw new Exception(msg, e);
      }
    }

    #endregion

    #region Work with DataSet
    /// <summary>
    /// The row is added to the table, so it is in the Added state, which is what InsertNewRowInDB
    /// and UpdateAll act on.
    /// </summary>
    public static EfrsbDemandDS GetEfrsbDemandDSWithNewRow(CourtProcedureInfo procedureInfo)
    {
      EfrsbDemandDS ds = new EfrsbDemandDS();
      EfrsbDemandDS.EfrsbDemandRow row = ds.EfrsbDemand.NewEfrsbDemandRow();
      SetEfrsbDemandRowFromProcedureData(row, procedureInfo);
      ds.EfrsbDemand.AddEfrsbDemandRow(row);
      return ds;
    }

    public static EfrsbDemandDS GetEfrsbDemandDSWithNewRow(AssemblyRow assemblyRow, bool isResult)
    {
      EfrsbDemandDS ds = new EfrsbDemandDS();
      EfrsbDemandDS.EfrsbDemandRow row = ds.EfrsbDemand.NewEfrsbDemandRow();
      SetEfrsbDemandRowFromProcedureData(row, assemblyRow, isResult);
      ds.EfrsbDemand.AddEfrsbDemandRow(row);
      return ds;
    }

    /// <summary>
    /// Fills a procedure-level demand: message type ArbitralDecree, with the decree subtype mapped
    /// from the procedure type. item_id is not set.
    /// </summary>
    public static void SetEfrsbDemandRowFromProcedureData(EfrsbDemandDS.EfrsbDemandRow row, CourtProcedureInfo procedureInfo)
    {
      row.id = Guid.NewGuid();
      row.manager_procedure_id = procedureInfo.ManProcId;
      row.debtor_id = procedureInfo.Debtor.Id;
      DBCommon.ManagerProcedureType manType = DBCommon.GetProcedureType(procedureInfo.ProcedureType);
      row.message_type = (short)MessageType.ArbitralDecree;
      row.message_arbitral_decree_type = (short)DataAboutMessageEfrsbController.GetArbitralDecreeByProcedure(manType);
      DateTime date;
      // DateResolution is used when it parses; otherwise OrderDate is tried.
      if (!string.IsNullOrEmpty(procedureInfo.DateResolution) && DateTime.TryParse(procedureInfo.DateResolution, out date))
        row.date_need_occurrence = date;
      else
      {
        DateTime orderDate;
        // The TryParse result is ignored. If OrderDate does not parse either, orderDate stays
        // DateTime.MinValue and date_estimated becomes MinValue plus 30 days.
        DateTime.TryParse(procedureInfo.OrderDate, out orderDate);
        row.date_need_occurrence = orderDate;
      }
      // Thirty plain calendar days, not the GetEstimatedDate helper used for the other message
      // types; for example, day D gives D+30.
      row.date_estimated = row.date_need_occurrence.AddDays(30);
      row.item_type = (short)GARTARO.EFRSB.DB.Models.ItemType.ProcedureProperty;
    }

    /// <summary>
    /// Loads the procedure row from the database to take its id and debtor. The message type, and
    /// from it the item type, comes from the assembly type and isResult.
    /// </summary>
    public static void SetEfrsbDemandRowFromProcedureData(EfrsbDemandDS.EfrsbDemandRow row, AssemblyRow assemblyRow, bool isResult)
    {
      ManagerProcedureRow manProcRow = ManagerProcedureBO.GetByManProcId(assemblyRow.manproc_id).
                                                            ManagerProcedure.FirstOrDefault();

      // The type value goes through its string form. When that text does not parse, assemblyType
      // keeps the enum's default value.
      System.Enum.TryParse(assemblyRow.type.ToString(), out AssemblyType assemblyType);
      MessageType messType = DataAboutMessageEfrsbController.GetMessageType(assemblyType, isResult);

      row.id = Guid.NewGuid();
      row.manager_procedure_id = manProcRow.manproc_id;
      row.debtor_id = manProcRow.deptor_id;
      row.item_id = assemblyRow.assembly_id;
      row.message_type = (short)messType;
      row.message_arbitral_decree_type = (short)ArbitralDecreeType.None;
      // Only the message types listed in SetDatesByAssembly get dates; any other type leaves both
      // date columns unset on this new row.
      SetDatesByAssembly(row, assemblyRow, messType);
      row.item_type = (short)DataAboutMessageEfrsbController.GetItemType(messType);
    }

    public static void SetDatesByAssembly(EfrsbDemandDS.EfrsbDemandRow row, AssemblyRow assemblyRow
                                        , MessageType messageType)
    {
      SetDatesByAssembly(row, assemblyRow.assembly_date, messageType);
    }

    /// <summary>
    /// Notice types: date_estimated is the day before the assembly, and date_need_occurrence is 43
    /// days before that. Assembly on day 100 gives 99 and 56. Result types: date_need_occurrence is
    /// the assembly date and date_estimated comes from GetEstimatedDate with 5. Other types leave
    /// the row's dates unchanged.
    /// </summary>
    public static void SetDatesByAssembly(EfrsbDemandDS.EfrsbDemandRow row, DateTime assemblyDate
                                        , MessageType messageType)
    {
      switch (messageType)
      {
        case MessageType.Meeting:
        case MessageType.MeetingWorker:
        case MessageType.Committee:
        case MessageType.MeetingParticipantsBuilding:
          row.date_estimated = assemblyDate.AddDays(-1);
          row.date_need_occurrence = row.date_estimated.AddDays(-43);
          break;
        case MessageType.MeetingResult:
        case MessageType.MeetingPartBuildResult://Сообщение о результатах рассмотрения обоснованности жалоб на решения собрания кредиторов
        case MessageType.CommitteeResult://Сообщение об утверждении результатов собрания кредиторов
        case MessageType.MeetingWorkerResult:
          row.date_need_occurrence = assemblyDate;
          row.date_estimated = DataAboutMessageEfrsbController.GetEstimatedDate(row.date_need_occurrence, 5);
          break;
      }
    }

    /// <summary>
    /// Changes only the in-memory procedure row, with a null on the demand side becoming null on
    /// the procedure side. UpdateEfrsbDataInManProcRowInDB writes these two fields to the database.
    /// </summary>
    public static void UpdateManProcRowByEfrsbDemandRow(ManagerProcedureDS.ManagerProcedureRow manProcRow,
                                                        EfrsbDemandDS.EfrsbDemandRow efrsbDemandRow)
    {
      if (efrsbDemandRow.Ismessage_numberNull())
        manProcRow.Setfedresurs_numberNull();
      else
        manProcRow.fedresurs_number = efrsbDemandRow.message_number;
      if (efrsbDemandRow.Ismessage_dateNull())
        manProcRow.Setfedresurs_dateNull();
      else
        manProcRow.fedresurs_date = efrsbDemandRow.message_date;
    }
    #endregion

    #region Move

    /// <summary>
    /// Hands the move straight to the DAO; which rows change for the given itemType is decided
    /// there.
    /// </summary>
    public static void MoveDemandDSOnAnotherItem(Guid oldItemId,
                                                 Guid newItemId,
                                                 Guid manProcId,
                                                 short itemType,
                                                 IDbConnection conn, IDbTransaction? tr = null)
    {
      EfrsbDemandDAO efrsbDemandDAO = new EfrsbDemandDAO(conn);
      efrsbDemandDAO.MoveDemandOnAnotherItem(oldItemId, newItemId, manProcId, itemType, tr);
    }


    #endregion

    #region Creditor claim

    /// <summary>
    /// Gives a creditor claim its two demands (claim received, claim registered) unless a demand of
    /// item type CreditorClaim already exists for the claim in this procedure.
    /// </summary>
    public static void CreateEfrsbDemandIfNotExist(Guid manProcId, Guid debtorId, CreditorRegistryDS.CreditorClaimRow claimRow)
    {
      // Uses the global connection without a transaction, unlike the methods that take conn and
      // tr.
      EfrsbDemandDAO efrsbDemandDAO = new EfrsbDemandDAO(DB.g_Connection);
      EfrsbDemandDS existing = efrsbDemandDAO.DoSelectCommandByManProcIditemIdAndItemType(
        manProcId, claimRow.claim_id, (short)GARTARO.EFRSB.DB.Models.ItemType.CreditorClaim);
      // The check is per claim and item type, not per message type, so even one existing row of
      // either kind stops both from being created.
      if (existing.EfrsbDemand.Any())
        return;
      EfrsbDemandDS ds = new EfrsbDemandDS();
      // The received-claim row is added first, then the registered-claim row; both go to the
      // database in a single DoInsertCommand call.
      AddCreditorClaimDemandRow(ds, manProcId, debtorId, claimRow, false);
      AddCreditorClaimDemandRow(ds, manProcId, debtorId, claimRow, true);
      efrsbDemandDAO.DoInsertCommand(ds);
    }

    /// <summary>
    /// Dates as in DataAboutMessageEfrsbController.SetDatesByCreditorClaim: the receipt date for the
    /// received claim, the inclusion date for the registered one; a missing date leaves both unset.
    /// </summary>
    private static void AddCreditorClaimDemandRow(EfrsbDemandDS ds, Guid manProcId, Guid debtorId,
                                                  CreditorRegistryDS.CreditorClaimRow claimRow, bool isCreditorsDemandRegistered)
    {
      EfrsbDemandDS.EfrsbDemandRow row = ds.EfrsbDemand.NewEfrsbDemandRow();
      row.id = Guid.NewGuid();
      row.manager_procedure_id = manProcId;
      row.debtor_id = debtorId;
      row.item_id = claimRow.claim_id;
      row.message_type = (short)(isCreditorsDemandRegistered ? MessageType.CreditorsDemandRegistered : MessageType.ReceivingCreditorDemand2);
      row.message_arbitral_decree_type = (short)ArbitralDecreeType.None;
      row.item_type = (short)GARTARO.EFRSB.DB.Models.ItemType.CreditorClaim;
      // Each row looks only at its own date column. A claim with receipt_date but no date_in gets
      // a dated received row and an undated registered row.
      bool hasDate = isCreditorsDemandRegistered ? !claimRow.Isdate_inNull() : !claimRow.Isreceipt_dateNull();
      if (hasDate)
      {
        row.date_need_occurrence = isCreditorsDemandRegistered ? claimRow.date_in : claimRow.receipt_date;
        row.date_estimated = DataAboutMessageEfrsbController.GetEstimatedDate(row.date_need_occurrence,
                                                                              DataAboutMessageEfrsbController.FIVE_WORKING_DAYS);
      }
      ds.EfrsbDemand.AddEfrsbDemandRow(row);
    }

    /// <summary>
    /// Writes a copy of every demand of ds for another claim: same values, new ids, item newItemId.
    /// A null or empty ds writes nothing.
    /// </summary>
    public static void CopyEfrsbDemandForNewItemInDB(EfrsbDemandDS ds, Guid newItemId)
    {
      if (ds == null || !ds.EfrsbDemand.Any())
        return;
      EfrsbDemandDS copies = new EfrsbDemandDS();
      foreach (EfrsbDemandDS.EfrsbDemandRow source in ds.EfrsbDemand)
      {
        // Reading ItemArray from a deleted row throws DeletedRowInaccessibleException, so deleted
        // rows are skipped.
        if (source.RowState == DataRowState.Deleted)
          continue;
        EfrsbDemandDS.EfrsbDemandRow copy = copies.EfrsbDemand.NewEfrsbDemandRow();
        // ItemArray copies every column, including id and item_id, which the next two lines
        // overwrite.
        copy.ItemArray = source.ItemArray;
        copy.id = Guid.NewGuid();
        copy.item_id = newItemId;
        copies.EfrsbDemand.AddEfrsbDemandRow(copy);
      }
      // Inserted on the global connection with no transaction.
      InsertNewRowInDB(copies, DB.g_Connection);
    }

    #endregion
  }
  /// <summary>
  /// Turns EFRSB message XML into message models; only the decree-type lookup catches errors.
  /// </summary>
  public class EfrsbMessageParseHelper
  {
    private static readonly ILog _log = LogManager.GetLogger(typeof(EfrsbMessageParseHelper));



    /// <summary>
    /// Возвращает тип судебного акта, указанный в сообщении
    /// </summary>
    /// <param name="xmlText">Xml сообщение</param>
    /// <returns></returns>
    public static ArbitralDecreeType GeTArbitralDecreeTypeFromXML(string xmlText)
    {
      // Null or empty XML, a deserialization error and a message without an arbitral decree all
      // give None, so callers cannot tell these cases apart.
      if (string.IsNullOrEmpty(xmlText))
        return ArbitralDecreeType.None;
      try
      {
        // Deserialization or extraction errors are caught below and turned into None.
        return GeеArbitralDecreeType(
                                        DeserializeXML<Models.MessageData.MessageDataModel>(xmlText));
      }
      catch (Exception e)
      {
        _log.Error("Произошла ошибка при получении номера судебного акта", e);
        return ArbitralDecreeType.None;
      }
    }

    /// <summary>
    /// Возвращает тип судебного акта, указанный в сообщении
    /// </summary>
    /// <param name="message">Модель сообщения, полученная из xml сообщения</param>
    /// <returns></returns>
    private static ArbitralDecreeType GeеArbitralDecreeType(Models.MessageData.MessageDataModel message)
    {
      // None is returned when the message, its MessageInfo or the inner MessageInfo is null, or
      // when the inner object is not an ArbitralDecreeModel.
      if (message?.MessageInfo?.MessageInfo is not ArbitralDecreeModel arbitralDecree)
        return ArbitralDecreeType.None;
      // If the parse fails or ArbitralDecreeInfo is null, type keeps its default value, which is
      // the enum's zero member and not None.
      System.Enum.TryParse(arbitralDecree.ArbitralDecreeInfo?.Id.ToString(), out ArbitralDecreeType type);
      return type;
    }


    /// <summary>
    /// Получение данных из сообщения о помещении в ЕФРСБ сообщения о принятии заявления кредитора 
    /// </summary>
    /// <param name="xmlText">Xml сообщение</param>
    /// <returns></returns>
    public static Models.MessageData.ReceivingCreditorDemand2_MessageData GetReceivingCreditorDemand2Message(string xmlText)
    {
      // There is no try/catch here: malformed XML or a null xmlText raises an exception in the
      // caller.
      return DeserializeXML<Models.MessageData.ReceivingCreditorDemand2_MessageData>(xmlText);
    }


    /// <summary>
    /// Получение данных из сообщения о включении в реестр требований кредиторов 
    /// (Отчет временного управляющего о выполненных мероприятиях процедуры наблюдения)
    /// </summary>
    /// <param name="xmlText">Xml сообщение</param>
    /// <returns></returns>
    public static Models.MessageData.CreditorsDemandRegistered_MessageData? GetCreditorsDemandRegisteredMessage(string xmlText)
    {
      // Like the method above, this throws on bad input; it returns null only when the
      // deserialized object is not of the requested type.
      return DeserializeXML<Models.MessageData.CreditorsDemandRegistered_MessageData>(xmlText);
    }

    /// <summary>
    /// Метод десериализации по типу T
    /// </summary>
    /// <param name="xmlText">Xml сообщение</param>
    /// <returns></returns>
    private static T? DeserializeXML<T>(string xmlText) where T : class
    {
      T? message = default;
      using (var xmlRead = System.Xml.XmlReader.Create(new System.IO.StringReader(xmlText)))
      {
        // A new serializer for T is constructed on each call.
        System.Xml.Serialization.XmlSerializer xmlSerial = new(typeof(T));
        // XmlSerializer.Deserialize throws InvalidOperationException when the XML is malformed or
        // its root does not match T.
        message = xmlSerial.Deserialize(xmlRead) as T;
      }

      return message;
    }
  }
}
