/*
 * Sets up everything a newly registered procedure needs: five system accounts, default
 * data-exchange settings, planned document actions, a tree of storage folders, and then either
 * management-fee claims or a credit-bureau notification, depending on the procedure type.
 * RegisterProcedure runs these steps in a fixed order. Every database call goes through the
 * caller's transaction, while the folders are written straight to disk. Each helper builds its own
 * DAO or BO from the shared connection. If any step throws, only a folder this call created is
 * removed, the exception is rethrown, and rolling back the database is left to whoever owns the
 * transaction.
 */
using OBVEVO.Common;
using OBVEVO.Domain.Procedures;

using System;
using System.Data;
using System.Windows.Forms;
using log4net;

using GARTARO.Data.CS.FileStorage.BO;

using System.Linq;
using System.IO;
using OBVEVO.Data;
using System.Collections.Generic;
using App.Contacts;
using App.DataExchange;
using AccountCreation;
using BuildingData;

namespace AccountActions
{
  internal class ProcedureRegistrar
  {

    private IDbConnection _connection;
    private ILog log = LogManager.GetLogger(typeof(ProcedureRegistrar));
    public ProcedureRegistrar(IDbConnection conn)
    {
      this._connection = conn;
    }

    /// <summary>
    /// The three database steps run before the folder step, so a failure in any of them leaves no
    /// folder behind to clean up. The transaction is neither committed nor rolled back here.
    /// </summary>
    public void RegisterProcedure(CourtProcedureInfo procedureInfo, Guid userId, IDbTransaction transaction)
    {
      // Holds string.Empty until CreateProcedureFolders returns, and null when the folder already
      // existed, so the catch block deletes only a folder this call created.
      string folder = string.Empty;
      string courtName = procedureInfo.Debtor.ShortName;

      try
      {
        LogStep(courtName, "Создание и сохранение, в базу данных, системных учётных групп денежных операций.");
        CreateAccounts(procedureInfo.ManProcId, transaction);

        LogStep(courtName, "Создание и сохранение, в базу данных, настроек обмена данных, по умолчанию.");
        CreateDataExchangeSettings(procedureInfo.ManProcId, transaction);

        LogStep(courtName, "Создание и сохранение, в базу данных, мероприятий в раздел печать документов.");
        CreatePlannedActions(procedureInfo, userId, transaction);

        LogStep(courtName, "Создание папок процедуры в файловом хранилище.");
        folder = CreateProcedureFolders(procedureInfo, transaction);

        // Special procedure types get a credit-bureau notification instead of fee claims.
        if (!IsSpecialProcedure(procedureInfo.ProcedureType, transaction))
        {
          decimal amtCost = decimal.Zero;
          // TryParse uses the current culture; if Cost cannot be parsed or is zero or negative, no
          // claims are made and only a message is shown.
          if (decimal.TryParse(procedureInfo.Cost, out amtCost) && amtCost > decimal.Zero)
          {
            LogStep(courtName, "Создание и сохранение, в базу данных, текущих требований, вознаграждений управляющего.");
            CreateCurrentClaims(procedureInfo, transaction);
          }
          else
          {
            Alert.Info(null, "Вознаграждение АУ составляет 0,00, поэтому записи о вознаграждении АУ в разделе Текущие требования не будут создаваться автоматически.");
          }
        }
        else
        {
          LogStep(courtName, "Создание и сохранение, в базу данных, уведомления об отправке сведений в БКИ.");
          CreateNotificationForBKI(procedureInfo, userId, transaction);
        }
      }
      catch
      {
        // Deleting the new folder is the only undo done here, and the bare throw keeps the
        // original exception and its stack trace.
        if (!String.IsNullOrEmpty(folder))
        {
          LogStep(courtName, "Начало удаления папки процедуры в файловом хранилище.");
          DeleteFolder(folder);
          LogStep(courtName, "Успешно завершено удаление папки процедуры в файловом хранилище.");
        }
        throw;
      }
    }

    /// <summary>
    /// Default settings are inserted only when none exist for the procedure, so running
    /// registration again does not add a second set.
    /// </summary>
    private void CreateDataExchangeSettings(Guid procedureId, IDbTransaction transaction)
    {
      var exchangeDao = new DataExchangeDao(_connection);

      var hasSettings = exchangeDao.HasExchangeSettings(procedureId, transaction);
      if (!hasSettings)
        exchangeDao.CreateExchangeSettings(procedureId, transaction);
    }

    /// <summary>
    /// All five account rows are built in one dataset and inserted with a single DAO call on the
    /// transaction. Every row gets a fresh Guid and is shown in the accounting summary, and only
    /// the main account has is_main set.
    /// </summary>
    private void CreateAccounts(Guid procedureId, IDbTransaction transaction)
    {
      var dataset = new AccountDS();
      AddMainAccount(procedureId, dataset);
      AddCashAccount(procedureId, dataset);
      AddOwnFundsAccount(procedureId, dataset);
      AddDepositAccount(procedureId, dataset);
      AddCollateralAccount(procedureId, dataset);

      AccountRegisterDao accountDao = new AccountRegisterDao(_connection);
      accountDao.InsertAccounts(dataset, transaction);
    }

    private void AddMainAccount(Guid procedureId, AccountDS dataset)
    {
      AccountDS.AccountRow row = dataset.Account.NewAccountRow();
      row.account_id = Guid.NewGuid();
      row.manproc_id = procedureId;
      row.inreport = true;
      row.is_main = true;
      row.account_name = "Основной";
      row.account_group = Convert.ToInt32(GARTARO.Domain.AccountingGroupsEnum.DebtorsFounds);
      row.is_show_in_accounting_summary = true;

      dataset.Account.AddAccountRow(row);
    }

    private void AddCashAccount(Guid procedureId, AccountDS dataset)
    {
      AccountDS.AccountRow row = dataset.Account.NewAccountRow();
      row.account_id = Guid.NewGuid();
      row.manproc_id = procedureId;
      row.inreport = true;
      row.is_main = false;
      row.account_name = "Касса";
      row.account_group = Convert.ToInt32(GARTARO.Domain.AccountingGroupsEnum.Cashbox);
      row.is_show_in_accounting_summary = true;

      dataset.Account.AddAccountRow(row);
    }

    private void AddOwnFundsAccount(Guid procedureId, AccountDS dataset)
    {
      AccountDS.AccountRow row = dataset.Account.NewAccountRow();
      row.account_id = Guid.NewGuid();
      row.manproc_id = procedureId;
      // Of the five accounts, only this one has inreport set to false.
      row.inreport = false;
      row.is_main = false;
      row.account_name = "Собственные средства АУ";
      row.account_group = Convert.ToInt32(GARTARO.Domain.AccountingGroupsEnum.OwnFoundsAU);
      row.is_show_in_accounting_summary = true;

      dataset.Account.AddAccountRow(row);
    }

    private void AddDepositAccount(Guid procedureId, AccountDS dataset)
    {
      AccountDS.AccountRow row = dataset.Account.NewAccountRow();
      row.account_id = Guid.NewGuid();
      row.manproc_id = procedureId;
      row.inreport = true;
      row.is_main = false;
      row.account_name = "Задатки";
      row.account_group = Convert.ToInt32(GARTARO.Domain.AccountingGroupsEnum.Makings);
      row.is_show_in_accounting_summary = true;

      dataset.Account.AddAccountRow(row);
    }

    private void AddCollateralAccount(Guid procedureId, AccountDS dataset)
    {
      AccountDS.AccountRow row = dataset.Account.NewAccountRow();
      row.account_id = Guid.NewGuid();
      row.manproc_id = procedureId;
      row.inreport = true;
      row.is_main = false;
      row.account_name = "Залоговый";
      row.account_group = Convert.ToInt32(GARTARO.Domain.AccountingGroupsEnum.Mortgage);
      row.is_show_in_accounting_summary = true;

      dataset.Account.AddAccountRow(row);
    }

    /// <summary>
    /// Loads the action templates for the procedure type, turns them into status rows for this
    /// procedure and inserts them. It then loads the user and adds planned events from the same
    /// templates.
    /// </summary>
    private void CreatePlannedActions(CourtProcedureInfo procedureInfo, Guid userId, IDbTransaction transaction)
    {

      var planningDao = new ProcedurePlanningDao(_connection);
      ActionDS actionDataset = planningDao.GetActionsByProcedureType(procedureInfo.ProcedureType, transaction);
      ActionStatusDS actionStatusDataset = planningDao.CreateActionStatuses(actionDataset, procedureInfo.ManProcId);

      planningDao.InsertActionStatuses(actionStatusDataset, transaction);

      GARTARO.Domain.User user = planningDao.GetUserById(userId, transaction);
      planningDao.AddPlannedEvents(procedureInfo, actionDataset, user, transaction);


    }

    /// <summary>
    /// Resolves the root folder from the manager, debtor and procedure type, then creates it and
    /// its fixed subfolders. CreateDirectory does nothing for a folder that already exists, so a
    /// repeat run adds only what is missing. The path is returned only when the root was new;
    /// otherwise the result is null.
    /// </summary>
    private string CreateProcedureFolders(CourtProcedureInfo procedureInfo, IDbTransaction transaction)
    {
      var fsBO = new FileStorageBO(_connection);
      string folderName = fsBO.GetProcedureFolder(procedureInfo.ManagerId, procedureInfo.Debtor.Id, procedureInfo.ProcedureType, transaction);
      bool folderExists = Directory.Exists(folderName);
      if (!folderExists)
      {
        Directory.CreateDirectory(folderName);
      }
      string correspondenceFolder = Path.Combine(folderName, "Корреспонденция");
      Directory.CreateDirectory(correspondenceFolder);


      

      Directory.CreateDirectory(Path.Combine(correspondenceFolder, "Входящие"));
      Directory.CreateDirectory(Path.Combine(correspondenceFolder, "Исходящие"));
      Directory.CreateDirectory(Path.Combine(correspondenceFolder, "Договоры"));
      Directory.CreateDirectory(Path.Combine(correspondenceFolder, "Приказы"));
      Directory.CreateDirectory(Path.Combine(correspondenceFolder, "Прочие"));


      Directory.CreateDirectory(Path.Combine(folderName, "Общие"));
      Directory.CreateDirectory(Path.Combine(folderName, "Договоры"));
      Directory.CreateDirectory(Path.Combine(folderName, "Приказы"));
      Directory.CreateDirectory(Path.Combine(folderName, "Исковые заявления"));
      Directory.CreateDirectory(Path.Combine(folderName, "Торги"));
      Directory.CreateDirectory(Path.Combine(folderName, "Собрания кредиторов"));
      Directory.CreateDirectory(Path.Combine(folderName, "Комитет кредиторов"));
      Directory.CreateDirectory(Path.Combine(folderName, "Собрания работников"));
      Directory.CreateDirectory(Path.Combine(folderName, "Отчеты"));
      Directory.CreateDirectory(Path.Combine(folderName, "Инвентаризация"));

      if (!folderExists)
        return folderName;
      return null;
    }

    /// <summary>
    /// Resolves the folder from the procedure id alone, with no transaction, and deletes it with
    /// everything inside it.
    /// </summary>
    public void DeleteProcedureFolder(Guid procedureId)
    {
      var fsBO = new FileStorageBO(_connection);
      string folder = fsBO.GetProcedureFolder(procedureId, null);
      DeleteFolder(folder);
    }

    private void DeleteFolder(string folder)
    {
      // A missing folder is ignored, and the delete is recursive.
      if (Directory.Exists(folder))
        Directory.Delete(folder, true);
    }

    /// <summary>
    /// Writes one management-fee claim per calendar month between the start and finish dates, under
    /// a creditor-registry entry for the manager's contact. Middle months get the full Cost, the
    /// first month is prorated from the start day, and the last month is prorated up to the day
    /// before the finish day.
    /// </summary>
    private void CreateCurrentClaims(CourtProcedureInfo procedureInfo, IDbTransaction transaction)
    {
      // The Ordered and OrderedPlain procedure types never get automatic fee claims.
      if (procedureInfo.ProcedureType == GARTARO.Data.CS.Common.GetGuidFromEnum(GARTARO.Data.CS.Common.ManagerProcedureType.Ordered) ||
          procedureInfo.ProcedureType == GARTARO.Data.CS.Common.GetGuidFromEnum(GARTARO.Data.CS.Common.ManagerProcedureType.OrderedPlain))
        return;
      DateTime finishDate = new DateTime();
      DateTime beginDate = new DateTime();
      // The start date is DateResolution if present, then OrderDate, and DateTime's default value
      // if both are empty. Convert.ToDateTime parses with the current culture and throws on text
      // it cannot read.
      if (!string.IsNullOrEmpty(procedureInfo.DateResolution))
      {
        beginDate = Convert.ToDateTime(procedureInfo.DateResolution);
      }
      else if (!string.IsNullOrEmpty(procedureInfo.OrderDate))
      {
        beginDate = Convert.ToDateTime(procedureInfo.OrderDate);
      }
      // Without a finish date there is no last month to stop at, so no claims are made.
      if (!string.IsNullOrEmpty(procedureInfo.FinishDate))
      {
        finishDate = Convert.ToDateTime(procedureInfo.FinishDate);
      }
      else
        return;

      // Если процедура закрыта в том же месяце что и введена, то авторасчет не производится
      if (beginDate.Year == finishDate.Year && beginDate.Month == finishDate.Month)
        return;

      ProcedureDao procedureDao = new ProcedureDao(_connection);
      ManagerDS managerDs = procedureDao.GetManagerById(procedureInfo.ManagerId, transaction);
      ManagerDS.ManagerRow managerRow = null;

      if (managerDs.Manager.Count == 0)
        return;

      managerRow = managerDs.Manager[0];
      ContactDao contactDao = new ContactDao(_connection);
      Guid contactId = Guid.Empty;

      // The manager is matched to a contact by INN and the first match is used; if there is none,
      // a contact is created from the manager row.
      ContactDS contactDS = contactDao.GetContactByInn(managerRow.inn, transaction);
      if (contactDS.Contact.Count > 0)
      {
        contactId = contactDS.Contact[0].contact_id;
      }
      else
      {
        //Если нет контрагента, то создаем его
        contactId = contactDao.InsertContact(managerRow, transaction);
      }

      // Creates one registry entry for this contact and procedure; every claim row below refers to
      // its id.
      Guid accId = contactDao.InsertCreditorRegistry(contactId, procedureInfo.ManProcId, DateTime.Now, transaction);
      decimal costProcedure = Convert.ToDecimal(procedureInfo.Cost);
      // Counts every month in the range, including a final month that gets no row, so the numbers
      // follow calendar order.
      int debtNum = 0;//номер долга
      string courtCategory = contactDao.GetFeeDescription(procedureInfo.ProcedureType);

      CreditorRegistryDS dataset = new CreditorRegistryDS();
      var dateList = GetDateRange(beginDate, finishDate);




      // Months that are neither the first nor the last get the full cost and skip the proration
      // below.
      foreach (var dateDebit in dateList)
      {
        debtNum++;
        if (dateDebit.Year != beginDate.Year || dateDebit.Month != beginDate.Month)
        {
          if (dateDebit.Year != finishDate.Year || dateDebit.Month != finishDate.Month)
          {
            contactDao.AddClaimRow(dataset, finishDate, dateDebit, costProcedure, accId, debtNum, courtCategory);
            continue;
          }
        }

        decimal costDebit = 0;
        // The first month pays the daily rate for each day from the start day through the end of
        // the month: Cost 30000 and a start on day 20 of a 31-day month give 30000 / 31 * 12 ≈
        // 11612.90. The last month pays only for the days before the finish day: a finish on day
        // 10 of a 30-day month gives 30000 / 30 * 9 = 9000.
        if (dateDebit.Year == beginDate.Year && dateDebit.Month == beginDate.Month)
          costDebit = costProcedure / DateTime.DaysInMonth(dateDebit.Year, dateDebit.Month) *
                      (DateTime.DaysInMonth(beginDate.Year, beginDate.Month) - beginDate.Day + 1);
        else
          costDebit = costProcedure / DateTime.DaysInMonth(dateDebit.Year, dateDebit.Month) * (finishDate.Day - 1);

        // A finish on the 1st leaves zero paid days in the last month, so that month gets no row.
        if ((dateDebit.Year == finishDate.Year && dateDebit.Month == finishDate.Month && finishDate.Day == 1) == false)
        {
          contactDao.AddClaimRow(dataset, finishDate, dateDebit, costDebit, accId, debtNum, courtCategory);
        }
      }
      contactDao.InsertCreditorClaim(dataset, transaction);
    }

    private void CreateNotificationForBKI(CourtProcedureInfo procedureInfo, Guid userId, IDbTransaction transaction)
    {
      var notifier = new MessageNotifier(_connection);
      notifier.RegisterProcedure(procedureInfo, userId, transaction);
    }

    /// <summary>
    /// Returns the first day of each month from deb's month through fin's month, inclusive; days of
    /// the month are ignored. The count is 12 * year difference + month difference + 1, so deb in
    /// month 11 and fin in month 2 of the next year gives 12 + (2 - 11) + 1 = 4 months.
    /// </summary>
    IEnumerable<DateTime> GetDateRange(DateTime deb, DateTime fin)
    {
      return Enumerable.Range(0, ((fin.Year - deb.Year) * 12) + (fin.Month - deb.Month) + 1)
                   .Select(monthOffset => new DateTime(deb.Year, deb.Month, 1).AddMonths(monthOffset));
    }

    private bool IsSpecialProcedure(Guid procedureType, IDbTransaction transaction)
    {
      var procedureDao = new ProcedureDao(_connection);
      return procedureDao.IsSpecialProcedure(procedureType, transaction);
    }      

    /// <summary>
    /// Puts the debtor name in front of the message when one is given.
    /// </summary>
    private void LogStep(string debtorName, string message)
    {
      if (!String.IsNullOrEmpty(debtorName))
        log.InfoFormat("Регистрация процедуры \"{0}\"  -  {1}", debtorName, message);
      else
        log.InfoFormat("Регистрация процедуры  -  {0}", message);
    }
  }
}
