/*
 * Collects control persons for each procedure's debtor from mimelio.ru and stores them in the
 * local database, in two phases. First, SendControlPersonProviderTasks checks each debtor's OGRN.
 * It then uses the saved task record to skip the procedure, resume polling it, or create a new
 * remote task, and it collects the procedures that have a pending task. Next,
 * CheckPersonTaskAndSaveResult polls those tasks in up to three rounds; for completed tasks it
 * downloads the list, merges it into the procedure's control persons and records the load date.
 * The saved task record (task id, load date, INN/OGRN hash) is the state shared between the phases
 * and across runs. Progress and failures leave only as text through MessageSent and ErrorSent.
 */
using log4net;
using Newtonsoft.Json;
using OBVEVO.Common.CS;
using OBVEVO.DataExchange;
using System;
using System.Data;
using System.Linq;
using System.Collections.Generic;
using System.Windows.Forms;
using GARTARO.Data.CS;
using OBVEVO.Common;
using OBVEVO.Data;
using Interop.Mimelio.Subsidiary;
using System.Threading;
using Interop.Mimelio.Subsidiary.Model;
using GARTARO.Subsidiary.Data;
using GARTARO.Subsidiary.Data.BO;

namespace ClaimReceiptEstimates
{
  /// <summary>
  /// Стадия получения списка КДЛ из mimelio.ru
  /// </summary>
  class MimelioControlPersonStage : IDataTransferStage
  {
    #region IDataTransferStage Members

    /// <summary>
    /// Raised with each progress line by SendMessage; the text is dropped when nobody subscribes.
    /// </summary>
    public event Action<string> MessageSent;
    /// <summary>
    /// Raised with error lines by SendErrorMessage; it stays silent when nobody subscribes.
    /// </summary>
    public event Action<string> ErrorSent;

    /// <summary>
    /// Checks OGRN format and control number before a task is created for a debtor.
    /// </summary>
    private ValidationContext _validationContext = new ValidationContext();

    /// <summary>
    /// Отправка запросов к пробили на сбор списка КДЛ
    /// </summary>
    /// <param name="procedures">Процедуры, для которых необходимо запросить список КДЛ</param>
    /// <param name="subscriptionToken">Токен подписки на mimelio</param>
    /// <returns></returns>
    public bool ExchangeControlPersons(IList<DataTransferProcedureInfo> procedures, string subscriptionToken)
    {
      try
      {
        // One API object serves both phases, so both use the same subscription token.
        var api = new ControlPersonAPI(subscriptionToken);
        var cpHelper = new ControlPersonTaskDataHelper();
        var mimelioCpBO = new MimelioControlPersonBO(OBVEVO.Data.DB.g_Connection);
        var activeProcedures = new List<DataTransferProcedureInfo>();
        // Fills activeProcedures with procedures whose remote task still awaits its result; the
        // result is false if any procedure failed, even when others succeeded.
        var isSuccess = SendControlPersonProviderTasks(api, mimelioCpBO, procedures, activeProcedures);
        // Nothing to poll, so the send phase alone decides the outcome.
        if (activeProcedures.Count == 0)
          return isSuccess;
        // The polling phase removes finished procedures from activeProcedures as it goes.
        var checkPersonsState = CheckPersonTaskAndSaveResult(api, mimelioCpBO, activeProcedures);

        return isSuccess && checkPersonsState;
      }
      catch(MimelioSubscriptionException pex)
      {
        // Subscription errors are rethrown from both phases, so they end the run here with a
        // single message.
        SendMessage("  ..{0}", pex.Message);
        // The extra argument is ignored because this text has no placeholder.
        SendMessage("  Попробуйте повторить обмен данных позже.", pex.Message);
        return false;
      }
      catch (System.Net.WebException ex)
      {
        // Only network failures other than HTTP protocol errors reach here; protocol errors are
        // handled per procedure.
        SendMessage("  ..{0}", ex.Message);
        SendMessage("  Попробуйте повторить обмен данных позже.", ex.Message);
        return false;
      }
    }

    /// <summary>
    /// Отправка списка запросов на mimelio (POST /subsidiary/taskdata)
    /// </summary>
    /// <param name="api"></param>
    /// <param name="procedures"></param>
    /// <param name="activeProcedures">Список процедур, которые выполняются на mimelio.ru</param>
    private bool SendControlPersonProviderTasks(ControlPersonAPI api, MimelioControlPersonBO mimelioCpBO, 
      IList<DataTransferProcedureInfo> procedures, IList<DataTransferProcedureInfo> activeProcedures)
    {
      // Starts true and turns false on any failed procedure, while the loop goes on with the rest.
      bool isSuccess = true;
      SendMessage("Отправка запросов для сбора информации о КДЛ по процедурам:");
      foreach (var procedure in procedures)
      {
        var procedureName = procedure.DebtorInfo.ShortName;
        SendMessage("  По процедуре \"{0}\"..", procedureName);
        try
        {
          var manProcId = procedure.ManProcID;
          var debtorInn = procedure.DebtorInfo.INN;
          var debtorOgrn = procedure.DebtorInfo.OGRN;
          // A missing OGRN skips the procedure and counts it as a failure, because the task is
          // created from the OGRN and INN.
          if (String.IsNullOrEmpty(debtorOgrn))
          {
            SendMessage("  ..Для загрузки данных о КДЛ требуется заполнить ОГРН (13 цифр) в свойствах должника.");
            isSuccess = false;
            continue;
          }
          if (!_validationContext.ValidateOGRN(debtorOgrn))
          {
            SendMessage("  ..Для загрузки данных о КДЛ требуется заполнить ОГРН (13 цифр) в свойствах должника. Текущий ОГРН не прошёл проверку по контрольному числу или формату.");
            isSuccess = false;
            continue;
          }
          // Null when nothing is stored for this procedure; otherwise its TaskId and LoadDate
          // choose the branch below.
          var savedTaskData = mimelioCpBO.GetMimelioControlPersonSavedTaskData(manProcId);
          var hasSavedTask = savedTaskData?.TaskId != null;

          bool shouldWaitAnotherDay = false;
          var isDebtorInfoChanged = false;
          if (savedTaskData != null)
          {
            string innOgrnHash = savedTaskData.InnOgrnHash;
            // Compares the stored hash with the current INN and OGRN, so editing either debtor
            // field makes a saved task stale and forces a new request.
            isDebtorInfoChanged = !mimelioCpBO.IsCurrentDebtorDataActual(innOgrnHash, debtorInn, debtorOgrn);

            // Only a stored load date without a task id, for unchanged debtor data, starts the
            // hold. Example: saved at 09:00 and rerun at 20:00 gives 11 hours, under 24, so
            // nothing is sent; a rerun at 10:00 the next day gives 25 hours and a new task.
            if ((savedTaskData.LoadDate != null) && !(isDebtorInfoChanged) && (savedTaskData.TaskId == null))
            {
              var lastSaveDate = savedTaskData.LoadDate.Value;
              shouldWaitAnotherDay = (DateTime.Now - lastSaveDate).TotalHours < 24;
            }
          }

          // A task exists for unchanged debtor data. A null load date means its result was not
          // saved yet, so it is polled again; a set load date means nothing is done.
          if ((hasSavedTask) && (isDebtorInfoChanged == false))
          {
            SendMessage("  ..По процедуре \"{0}\" данные о КДЛ загружались ранее.", procedureName);
            if (savedTaskData.LoadDate == null)
              activeProcedures.Add(procedure);
            continue;
          }

          // Cannot match together with the branch above, since the hold needs a null TaskId and
          // that branch needs a non-null one.
          if (shouldWaitAnotherDay)
          { 
            SendMessage("  ..По процедуре \"{0}\" не удалось найти данных о КДЛ.", procedureName);
            continue;
          }
          ControlPersonTaskData taskData = null;
          // Server rejections come back as task data with a non-Create status and an error text,
          // not as an exception.
          taskData = CreateControlPersonTask(api, debtorInn, debtorOgrn);

          // Create means the task was accepted. Its id is stored with the INN and OGRN so the next
          // run can resume polling it.
          if (taskData.StatusId == ControlPersonTaskStatuses.Create)
          {
            mimelioCpBO.SaveMimelioControlPersonSavedTaskData(manProcId, taskData.Id.Value, debtorInn, debtorOgrn);
            SendMessage("  ..запрос отправлен.");
            activeProcedures.Add(procedure);
            continue;
          }
          else
          {
            if (taskData.StatusId == ControlPersonTaskStatuses.Error && api.IsOrganizationNotFoundError(taskData))
            {
              // Stores the failure time without a task id, so any run within the next 24 hours
              // skips this procedure.
              mimelioCpBO.SaveMimelioControlPersonLoadDateIfFail(manProcId, debtorInn, debtorOgrn, DateTime.Now);
              SendMessage("  ..По указанной процедуре не удалось найти данных о КДЛ.");
              isSuccess = false;
            }
            else
            {
              // Any other rejection also starts the 24-hour hold, but it is reported as an error
              // with the server's reason.
              mimelioCpBO.SaveMimelioControlPersonLoadDateIfFail(manProcId, debtorInn, debtorOgrn, DateTime.Now);
              SendErrorMessage("  ..Ошибка при отправке запроса по процедуре \"{0}\".", procedureName);
              SendErrorMessage("  ..Причина \"{0}\".", taskData.Error);
              isSuccess = false;
            }
          }
          continue;
        }
        catch (MimelioSubscriptionException)
        {
          isSuccess = false;
          // Rethrown, so the remaining procedures are not tried and the caller reports the message
          // once.
          throw;
        }
        catch (System.Net.WebException ex)
        {
          isSuccess = false;
          // Network failures other than HTTP protocol errors abort the loop; after a protocol
          // error the next procedure is still tried.
          if (ex.Status != System.Net.WebExceptionStatus.ProtocolError)
            throw;
          SendMessage("  ..{0}", ex.Message);
          SendMessage("  Попробуйте повторить обмен данных позже.", ex.Message);
        }
        catch (DAOException dex)
        {
          isSuccess = false;
          // A database error is logged and only this procedure is skipped.
          _log.Error("Сбор данных КДЛ - создание задач. Ошибка при работе с базой данных.", dex);
          SendErrorMessage("  ..Ошибка при работе с базой данных во время отправки запроса на сбор данных КДЛ по процедуре \"{0}\".", procedureName);
        }
        catch (Exception ex)
        {
          isSuccess = false;
          _log.Error("Ошибка при отправке запросов на создание задачи сбора данных о КДЛ на пробили.", ex);
          SendErrorMessage("  ..Ошибка при отправке запроса по процедуре \"{0}\".", procedureName);
          SendErrorMessage("  Причина \"{0}\".", ex.Message);
        }
      }
      SendMessage("Завершена отправка запросов для сбор информации о КДЛ по процедурам.");
      return isSuccess;
    }

    /// <summary>
    /// Создание запроса на сбор данных КДЛ на mimelio.ru
    /// </summary>
    /// <param name="api"></param>
    /// <param name="debtorInn"></param>
    /// <param name="debtorOgrn"></param>
    /// <returns></returns>
    private ControlPersonTaskData CreateControlPersonTask(ControlPersonAPI api, string debtorInn, string debtorOgrn)
    {
      try
      {
        ControlPersonTaskData taskData = null;
        taskData = api.Create(debtorOgrn, debtorInn);
        return taskData;
      }
      catch (ControlPersonTaskDataException cptdex)
      {
        if (String.IsNullOrEmpty(cptdex.TaskData.Error))
        {
          cptdex.TaskData.Error = cptdex.Message;
        }
        return cptdex.TaskData;
      }
    }

    /// <summary>
    /// Проверка запросов на пробили и загрузка списка КДЛ. 
    /// </summary>
    /// <param name="activeProcedures">Процедуры, которые выполняются на mimelio.ru</param>
    private bool CheckPersonTaskAndSaveResult(ControlPersonAPI api, MimelioControlPersonBO mimelioCpBO, List<DataTransferProcedureInfo> activeProcedures)
    {
      //Результат отправки запросов
      bool isSuccess = true;
      SendMessage("Проверка результатов сбора информации о КДЛ и сохранение списка КДЛ:");
      //Число попыток загрузить даннные
      int numOfTries = 3;
      // Three rounds with pauses only between them give at most about 20 seconds of sleeping
      // before leftovers wait for the next run.
      var pauseDuration = TimeSpan.FromSeconds(10);
      var cpHelper = new ControlPersonTaskDataHelper();
      while (numOfTries > 0 && activeProcedures.Count > 0)
      {
        if (numOfTries < 3)
          Thread.Sleep(pauseDuration);

        // Finished procedures are collected here and removed after the loop, because removing from
        // activeProcedures while enumerating it would throw.
        List<DataTransferProcedureInfo> loaded = new List<DataTransferProcedureInfo>();
        foreach (var procedure in activeProcedures)
        {
          //Проверим задания и сохраним список КДЛ
          if (!CheckPersonTaskAndSaveResultInternal(api, mimelioCpBO, procedure, loaded))
          {
            // A false from any check in any round marks the whole phase failed, even if a later
            // round succeeds.
            isSuccess = false;
          }
        }
        foreach (var procedure in loaded)
        {
          // Removes from the caller's list, which afterwards holds only the unfinished procedures.
          activeProcedures.Remove(procedure);
        }
        numOfTries--;
      }

      // Unfinished procedures keep a task id with no load date, so the next exchange polls them
      // again without sending a new request.
      if (activeProcedures.Count > 0)
      {
        SendMessage("По некоторым процедурам не был завершён сбор информации о КДЛ.");
        SendMessage("Попробуйте повторить обмен данных, для загрузки информации, позже.");
      }
      SendMessage("Завершение проверки результатов запросов и сохранения КДЛ.");
      return isSuccess;
    }

    /// <summary>
    /// Проверка запроса на пробили и загрузка списка КДЛ
    /// </summary>
    /// <param name="procedure"></param>
    /// <returns></returns>
    private bool CheckPersonTaskAndSaveResultInternal(ControlPersonAPI api, MimelioControlPersonBO mimelioCpBO, DataTransferProcedureInfo procedure, List<DataTransferProcedureInfo> loaded)
    {
      try
      {
        var procedureName = procedure.DebtorInfo.ShortName;
        var manProcId = procedure.ManProcID;
        // Precondition: the record has a TaskId; the send phase adds only procedures that have
        // one.
        var savedTaskData = mimelioCpBO.GetMimelioControlPersonSavedTaskData(manProcId);
        //Проверяем статус задания
        ControlPersonTaskData status = CheckPersonTaskStatus(api, savedTaskData.TaskId.Value, procedureName);
        // Error status reaches this switch because CheckPersonTaskStatus returns exception task
        // data as a normal result.
        switch (status.StatusId)
        {
          case ControlPersonTaskStatuses.Delete:
            //Задание было выполнено ранее, очищаем TaskId
            mimelioCpBO.DeleteMimelioSavedTaskData(manProcId);
            // Deleted results leave polling and count as a failure.
            loaded.Add(procedure);
            return false;
          case ControlPersonTaskStatuses.Complete:
            uint taskId = status.Id.Value;
            IList<MimelioControlPersonV2> cps = null;
            // Null means the download failed; an empty list means none were found.
            cps = GetControlPersonList(api, procedureName, taskId);
            // An empty list saves nothing but still succeeds, so the load date is recorded and the
            // procedure finishes.
            var saveListSuccess = SaveControlPersonList(procedure, cps);
            if (saveListSuccess)
            {
              //Список загружен, сохраняем дату загрузки
              var debtorInn = procedure.DebtorInfo.INN;
              var debtorOgrn = procedure.DebtorInfo.OGRN;
              // With the load date stored next to the task id, later runs report the list as
              // loaded instead of polling it.
              mimelioCpBO.SaveMimelioControlPersonSavedTaskData(manProcId, taskId, debtorInn, debtorOgrn, DateTime.Now);
              loaded.Add(procedure);
            }
            // Returns true even when saving failed; such a procedure stays active and the next
            // round downloads and saves again.
            return true;
          case ControlPersonTaskStatuses.Error:
            // The task id is cleared and the failure time recorded, which starts the 24-hour hold,
            // and polling stops.
            mimelioCpBO.DeleteMimelioSavedTaskData(manProcId);
            mimelioCpBO.SaveMimelioControlPersonLoadDateIfFail(manProcId, procedure.DebtorInfo.INN, procedure.DebtorInfo.OGRN, DateTime.Now);
            loaded.Add(procedure);
            return false;
        }
        // Still-running tasks return true here and stay in the polling list until tries
        // run out.
        return true;
      }
      catch (MimelioSubscriptionException )
      {
        throw;
      }
      catch (System.Net.WebException wex)
      {
        // HTTP protocol errors keep the procedure active for the next round; other network
        // failures end the exchange.
        if (wex.Status != System.Net.WebExceptionStatus.ProtocolError)
          throw;
        _log.Error("Ошибка при работе при загрузке КДЛ с mimelio.ru.", wex);
        SendErrorMessage(wex.Message);
        return false;
      }
      catch (DAOException dex)
      {
        // Also catches a failed read of existing control persons in SaveControlPersonList; the
        // procedure stays active for another round.
        _log.Error("Сбор данных КДЛ - Проверка и сохранение КДЛ. Ошибка при работе с базой данных.", dex);
        SendErrorMessage(" ..{0}", dex.Message);
        return false;
      }
    }

    /// <summary>
    /// Получение статуса задания (GET /subsidiary/taskdata)
    /// </summary>
    /// <param name="taskId"></param>
    /// <param name="procedureName"></param>
    /// <returns></returns>
    private ControlPersonTaskData CheckPersonTaskStatus(ControlPersonAPI api, uint taskId, string procedureName)
    {
      SendMessage("  Проверка результата по процедуре \"{0}\"..", procedureName);
      try
      {
        // API exceptions carry task data, which the catch returns like a normal status so the
        // caller's switch handles both.
        ControlPersonTaskData taskData = api.GetTaskStatus(taskId);
        switch (taskData.StatusId)
        {
          case ControlPersonTaskStatuses.Complete:
            SendMessage("  ..сбор данных выполнен.");
            break;
          // All three statuses mean the task is still running; the caller keeps polling it.
          case ControlPersonTaskStatuses.Create:
          case ControlPersonTaskStatuses.Wait:
          case ControlPersonTaskStatuses.Work:
            SendMessage("  ..сбор данных о КДЛ ещё не завершён.");
            break;
          case ControlPersonTaskStatuses.Delete:
            SendErrorMessage("  ..результаты сбора данных о КДЛ были удалены.");
            SendErrorMessage("");
            SendErrorMessage("  Для загрузки списка КДЛ по процедуре, попробуйте повторить обмен данных.");
            break;
        }
        return taskData;
      }
      catch (ControlPersonTaskDataException ex)
      {
        // When the server gave no reason, the exception text is used as the reason shown below.
        if (String.IsNullOrEmpty(ex.TaskData.Error))
        {
          ex.TaskData.Error = ex.Message;
        }
        switch (ex.TaskData.StatusId)
        {
          case ControlPersonTaskStatuses.Error:
            SendErrorMessage("  ..сбор данных завершился с ошибкой.");
            SendErrorMessage("  Причина: \"{0}\".", ex.TaskData.Error);
            SendErrorMessage("");
            SendErrorMessage("  Для загрузки списка КДЛ по процедуре, попробуйте повторить обмен данных.");
            break;
          case ControlPersonTaskStatuses.Delete:
            SendErrorMessage("  ..результаты сбора данных о КДЛ были удалены.");
            SendErrorMessage("");
            SendErrorMessage("  Для загрузки списка КДЛ по процедуре, попробуйте повторить обмен данных.");
            break;
        }
        return ex.TaskData;
      }
    }

    /// <summary>
    /// Получение списка КДЛ (GET /subsidiary/taskresult/)
    /// </summary>
    /// <param name="procedureName"></param>
    /// <param name="taskId"></param>
    /// <returns></returns>
    private IList<MimelioControlPersonV2> GetControlPersonList(ControlPersonAPI api, string procedureName, uint taskId)
    {
      SendMessage("  Загрузка списка КДЛ по процедуре \"{0}\"..", procedureName);
      IList<MimelioControlPersonV2> cps = null;
      try
      {
        cps = api.GetTaskResult(taskId);
        // A null result becomes an empty list, which the caller saves as a successful empty load.
        if (cps == null)
          cps = new List<MimelioControlPersonV2>();
        if (cps.Count > 0)
        {
          SendMessage("  ..Загрузка списка КДЛ завершилась успешно.");
        }
        else
        {
          SendMessage("  ..По указанной процедуре не удалось найти данных о КДЛ.");
        }
        return cps;
      }
      catch (ControlPersonTaskDataException ex)
      {
        if (!String.IsNullOrEmpty(ex.TaskData.Error))
        {
          SendErrorMessage("  ..Ошибка при загрузке списка КДЛ: {0}", ex.TaskData.Error);
        }
        else
        {
          SendErrorMessage("  ..Ошибка при загрузке списка КДЛ: {0}", ex.Message);
        }
        // Null makes SaveControlPersonList fail without touching the database.
        return null;
      }
      catch (Exception ex)
      {
        // Also catches network and subscription exceptions, so during the download they are
        // reported here instead of ending the exchange.
        SendErrorMessage("  ..Ошибка при загрузке списка КДЛ: {0}", ex.Message);
        return null;
      }
    }

    /// <summary>
    /// Сохранение списка КДЛ полученного из mimelio.ru
    /// </summary>
    /// <param name="procedure"></param>
    /// <param name="cps"></param>
    private bool SaveControlPersonList(DataTransferProcedureInfo procedure, IList<MimelioControlPersonV2> cps)
    {
      var procedureName = procedure.DebtorInfo.ShortName;
      SendMessage("  Сохранение списка КДЛ по процедуре \"{0}\"..", procedureName);
      // Nothing is written when the download failed.
      if (cps == null)
        return false;
      var controlPersonBO = new ControlPersonBO(OBVEVO.Data.DB.g_Connection, procedure.ManProcID);
      // Read once before the loop; persons added in this loop are not added to this list.
      var oldCps = controlPersonBO.GetAllControlPersonsShort();
      try
      {
        foreach (var cp in cps)
        {
          // A match on INN, then on OGRN, against this procedure's existing control persons means
          // the person is already stored.
          if (!String.IsNullOrEmpty(cp.Inn))
          {
            var oldPerson = oldCps.FirstOrDefault(person => person.Contact.Inn == cp.Inn);
            if (oldPerson != null)
            {
              //Запись о персоне уже есть
              continue;
            }
          }
          if (!String.IsNullOrEmpty(cp.Ogrn))
          {
            var oldPerson = oldCps.FirstOrDefault(person => person.Contact.Ogrn == cp.Ogrn);
            if (oldPerson != null)
            {
              //Запись о персоне уже есть
              continue;
            }
          }

          ContactInfo existingContact = null;

          // The contact may already exist outside this procedure. INN is tried first, OGRN only if
          // INN finds nothing, and the first match is reused.
          if (!string.IsNullOrEmpty(cp.Inn))
          {
            existingContact = controlPersonBO.GetContactsByInn(cp.Inn)?.FirstOrDefault();
          }
          if (!string.IsNullOrEmpty(cp.Ogrn) && existingContact == null)
          {
            existingContact = controlPersonBO.GetContactsByOgrn(cp.Ogrn)?.FirstOrDefault();
          }
          ControlPerson dbControlPerson;
          if (existingContact == null)
          {
            dbControlPerson = ConvertCpToDbCp(cp);
          }
          else
          {
            dbControlPerson = ConvertCpToDbCp(cp, existingContact);
          }

          if (existingContact == null)
          {
            // The name comparison applies only to new contacts. It catches people already stored
            // without a matching INN or OGRN.
            if (oldCps.Any(person => controlPersonBO.IsNamesSame(dbControlPerson, person)))
            {
              //Запись о персоне уже есть
              continue;
            }
          }

          //Сохраняем запись
          if (!dbControlPerson.Contact.ContactId.HasValue)
          {
            // A reused contact already has an id, so only a new contact is inserted, before the
            // control person that refers to it.
            var contactId = controlPersonBO.AddContact(dbControlPerson.Contact);
            dbControlPerson.Contact.ContactId = contactId;
          }
          controlPersonBO.AddControlPerson(dbControlPerson);
          var personName = dbControlPerson.Contact.Lastname;
          // Contacts with no first or middle name, such as organisations built by
          // ConvertContactFromCp, are shown by last name alone.
          if (!String.IsNullOrEmpty(dbControlPerson.Contact.Firstname) ||
            !String.IsNullOrEmpty(dbControlPerson.Contact.Middlename))
          {
            personName = String.Format("{0} {1} {2}", dbControlPerson.Contact.Lastname,
              dbControlPerson.Contact.Firstname, dbControlPerson.Contact.Middlename);
          }
          SendMessage("    > Сохранён КДЛ \"{0}\"", personName);
        }
        SendMessage("  ..Сохранение списка КДЛ успешно завершено.");
        // Also true when the list was empty or every person was already stored.
        return true;
      }
      catch (DAOException dex)
      {
        // Only failures inside the loop are caught here; the earlier read goes to the caller.
        _log.Error("Произошла ошибка при сохранении данных КДЛ в базу.", dex);
        SendErrorMessage("  ..Ошибка при сохранении списка КДЛ в базу данных.");
        SendErrorMessage("  Причина: \"{0}\"", dex.Message);
        return false;
      }
    }

    /// <summary>
    /// Преобразует КДЛ из mimelio.ru в модель данных для сохранения в базу
    /// </summary>
    /// <param name="cp">КДЛ</param>
    /// <returns></returns>
    private ControlPerson ConvertCpToDbCp(MimelioControlPersonV2 cp)
    {
      ContactInfo dbContact = ConvertContactFromCp(cp);
      // The new contact has no id, so SaveControlPersonList inserts it.
      return ConvertCpToDbCp(cp, dbContact);
    }

    private ControlPerson ConvertCpToDbCp(MimelioControlPersonV2 cp, ContactInfo contact)
    {
      var dbControlPerson = new ControlPerson();
      // The contact is attached as passed, so an existing contact keeps its id and is not inserted
      // again.
      dbControlPerson.Contact = contact;
      dbControlPerson.ControlType = cp.WorkPosition;
      dbControlPerson.InformationSource = cp.InformationSource;
      dbControlPerson.ControlChangeLog = cp.WorkPositionChangeLog;
      // When GetDateTime returns null, the date field keeps its default value.
      DateTime? startDate = cp.GetDateTime(cp.DateFromStr);
      if (startDate.HasValue)
        dbControlPerson.StartControlDate = startDate.Value;
      DateTime? finishDate = cp.GetDateTime(cp.DateToStr);
      if (finishDate.HasValue)
        dbControlPerson.FinishControlDate = finishDate.Value;
      dbControlPerson.ItemsData = cp.ItemsData;
      return dbControlPerson;
    }

    /// <summary>
    /// One logger shared by all instances, used for database and network errors.
    /// </summary>
    private static ILog _log = LogManager.GetLogger(typeof(MimelioControlPersonStage));

    private ContactInfo ConvertContactFromCp(MimelioControlPersonV2 cp)
    {
      var contactInfo = new ContactInfo();
      // Persons get split names; any other contact type puts its name in Lastname.
      if (cp.ContactType == ControlPersonContactTypes.Person)
      {
        contactInfo.Lastname = cp.Lastname;
        contactInfo.Firstname = cp.Firstname;
        contactInfo.Middlename = cp.Middlename;
      }
      else
      {
        contactInfo.Lastname = cp.Name;
      }
      // True only for the Person contact type.
      contactInfo.IsPhysical = cp.ContactType == ControlPersonContactTypes.Person;
      contactInfo.Inn = cp.Inn;
      contactInfo.Ogrn = cp.Ogrn;
      return contactInfo;
    }



    /// <summary>
    /// Сообщения об успешной загрузке списка КДЛ
    /// </summary>
    /// <param name="message"></param>
    private void SendMessage(string message)
    {
      if (MessageSent != null)
        MessageSent(message);
    }
    /// <summary>
    /// Сообщения об успешной загрузке списка КДЛ
    /// </summary>
    /// <param name="message"></param>
    private void SendMessage(string message, params object[] args)
    {
      // Only calls with arguments go through string.Format, so literal braces are safe in
      // single-string calls but throw FormatException here.
      SendMessage((string.Format(message, args)));
    }

    /// <summary>
    /// Сообщения об ошибке при загрузке списка КДЛ
    /// </summary>
    /// <param name="message"></param>
    private void SendErrorMessage(string message)
    {
      // Error text is dropped when nobody subscribes.
      if (ErrorSent != null)
        ErrorSent(message);
    }
    /// <summary>
    /// Сообщения об ошибке при загрузке списка КДЛ
    /// </summary>
    /// <param name="message"></param>
    private void SendErrorMessage(string message, params object[] args)
    {
      SendErrorMessage((string.Format(message, args)));
    }
    #endregion
  }
}
