/*
 * Connects the monitoring screens to the storage layer, the platform bridge and the document
 * services for notices on procedures. A query model comes from JSON or from defaults, and the
 * settings then overwrite its filters before the DAO returns one page of procedures and the total
 * count. A notice is read through the DAO, and the message provider fills in a default text when
 * the stored text is blank. Saving goes back through the DAO. Document generation, outgoing-mail
 * records, folders and dialogs go to the bridge, while this class computes file names and mail
 * numbers.
 */
using System;
using System.Collections.Generic;
using Newtonsoft.Json;
using GARTARO.MonitoringProcedures.Seed;
using GARTARO.MonitoringProcedures.KommersantMessages.DAO;
using GARTARO.DBHelpers;
using GARTARO.MonitoringProcedures.KommersantMessages.Forms;
using System.Windows.Forms;
using GARTARO.MonitoringProcedures.KommersantMessages.Models;
using System.Threading.Tasks;
using GARTARO.MonitoringProcedures.KommersantMessages.Services;
using GARTARO.Documents.Core;
using System.IO;
using GARTARO.Documents;
using log4net;
using GARTARO.NameDeclension.Core.Interfaces;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.Mails;


namespace GARTARO.MonitoringProcedures.KommersantMessages.Controllers
{
  public class KommersantMessagesController : IKommersantMessagesController
  {
    //внешний декановать
    private readonly IDecliner<Declension<string>> _decliner;
    // слой доступа к данным
    private IKommersantMessagesDAO _dao;
    // мост задачи к платформе
    private IKommersantMessagesBridge _bridge;
    // поставщик сообщении
    private readonly IKommersantMessageProvider _kommersantMessageProvider;
    // сервис готовки подачи объявления
    private SubmitionMessageService _submitionService;
    // сервис генерации заявки
    private ApplicationGenerationService _generationService;
    // лог
    private static ILog _log = LogManager.GetLogger(typeof(KommersantMessagesController));

    public KommersantMessagesController(IKommersantMessagesBridge bridge, IKommersantMessageProvider kommersantMessageProvider, ApplicationGenerationService service, IDecliner<Declension<string>> decliner)
    {
      // The DAO depends on the configured connection type. "MA" gives MAKommersantMessagesDAO,
      // whose every method throws NotSupportedException. "PG" gives the PostgreSQL DAO, which runs
      // real queries.
      string connectionType = DbConnectionUtils.GetConnectionTypeByConfig();
      switch (connectionType)
      {
        case "MA":
          _dao = new MAKommersantMessagesDAO();
          break;
        case "PG":
          _dao = new PGKommersantMessagesDAO();
          break;
      }
      _bridge = bridge;
      _kommersantMessageProvider = kommersantMessageProvider;
      _generationService = service;
      _decliner = decliner;
      // The submission service is built around the same decliner instance that was passed into
      // this constructor.
      _submitionService = new SubmitionMessageService(_decliner);
    }

    public List<ProcedureInfo> GetContent(KommersantMessagesQuery query)
    {
      return _dao.GetContent(query);
    }

    public int GetProceduresCount(KommersantMessagesQuery query)
    {
      return _dao.GetProceduresCount(query);
    }

    // вытаскиваем из строки модель или создаем новую, если строка не задана
    public KommersantMessagesQuery SetQueryModel(string jsonQuery, IMonitoringProceduresSettings settings)
    {
      KommersantMessagesQuery query;
      // A non-null string is read as the JSON form of the whole query. A null string builds the
      // first page of ten rows, covering all procedures that are not yet submitted.
      if (jsonQuery != null)
        query = JsonConvert.DeserializeObject<KommersantMessagesQuery>(jsonQuery);
      else
      {
        query = new KommersantMessagesQuery()
        {
          Limit = 10,
          Offset = 0,
          ShowProcedures = ProceduresCloseTypes.All,
          ShowSubmitted = false
        };
      }
      // Settings are applied after deserialization, so they overwrite these three filters even
      // when the JSON held other values. For example, JSON with OnlyClosed and settings with All
      // ends up as All. Null settings leave the query unchanged.
      if (settings != null)
      {
        query.ManagerId = settings.FilterByManagerId;
        query.ProcedureTypeId = settings.FilterByProcedureTypeId;
        query.ShowProcedures = settings.LoadProceduresByClosed;
      }
      return query;
    }

    // открываем форму объявлений
    public void OpenSubmitionForm(ProcedureInfo procedureInfo, IWin32Window owner)
    {
      // ShowDialog blocks until the form closes. The form receives this controller so it can call
      // back into the methods here.
      GARTARO.MonitoringProcedures.KommersantMessages.Forms.FormSubmitionKommersant formKommersant = new FormSubmitionKommersant(procedureInfo, this);
      formKommersant.ShowDialog(owner);
    }

    // показывает окно
    public void ShowWarning(string message, IWin32Window owner)
    {
      _bridge.ShowAlert(message, owner);
    }

    // показать чтото с да и нет
    public bool ShowDialog(string message, IWin32Window owner)
    {
      return _bridge.ShowDialog(message, owner);
    }

    // сохранение объявлений
    public void SaveSubmitionList(List<ProcedureInfo> procedures)
    {
      // Each procedure is reloaded from the DAO and gets the default text only when its message is
      // null, so a blank string is kept. It is then flagged as submitted and written at once, so a
      // failure midway leaves the earlier procedures already saved.
      foreach (ProcedureInfo info in procedures)
      {
        SubmitionInfo submition = _dao.GetSubmitionByManProcId(info.ManprocId);
        if(submition.Message == null)
          submition.Message = _kommersantMessageProvider.FormulateDefaultMessage(info.ManprocId, info.ProcedureTypeId);
        submition.IsSubmited = true;
        SaveSubmition(submition);
      }
    }

    // получить сведения об объявлении
    public ApplicationKommersantModel GetApplicationData(Guid manProcId, Guid procedureTypeId)
    {
      // The bridge supplies the model, and its notice text is then replaced with the one from
      // GetSubmition. A procedure with no stored text therefore still gets the default message.
      ApplicationKommersantModel model = _bridge.GetApplicationInfo(manProcId);
      SubmitionInfo submition = GetSubmition(manProcId, procedureTypeId);
      model.KommersantMessage = submition.Message;
      return model;
    }

    //  генератор заявки
    public bool GenerateList(List<ApplicationGenerationModel> documentList, ApplicationGenerationSettings generationSettings)
    {
      // The target folder is prepared before any content is generated.
      _generationService.PrepareFolderPath(generationSettings);
      Dictionary<string, string> documents = new Dictionary<string, string>();
      // With SaveAsOne, all models go into one document whose name is a fixed prefix plus today's
      // date in ddMMyyyy form. Otherwise each model yields its own document, named by procedure
      // type, short debtor name and date. Names must differ, because Dictionary.Add throws on a
      // repeated key, as with two models of the same type and short debtor name on the same day.
      if (generationSettings.SaveAsOne)
      {
        string content = _generationService.GenerateContentAsOne(documentList, generationSettings);
        string name = "Заявка-договор в Коммерсантъ_" + DateTime.Now.ToString("ddMMyyyy");
        documents.Add(name, content);
      }
      else
      {
        foreach (ApplicationGenerationModel model in documentList)
        {
          string content = _generationService.GenerateContentSingle(model, generationSettings);
          string name = "в_Коммерсантъ_" + model.Procedure.ProcedureTypeName + "_" + _generationService.GetShortDebtorName(model.Procedure) + "_" + DateTime.Now.ToString("ddMMyyyy");
          documents.Add(name, content);
        }
      }
      // The bridge receives the names and contents together with the settings and models, and its
      // result is returned as the outcome of generation.
      return _bridge.SaveDocuments(documents, generationSettings, documentList);
    }

    public bool IsManagerHasSign(Guid manProcId)
    {
      return _bridge.IsManagerHasSign(manProcId);
    }

    public void SendStatisticToDatamart(int statisticSectionNumber)
    {
      _bridge.SendStatisticToDatamart(statisticSectionNumber);
    }

    // получить сведения о подаче объявления
    public SubmitionInfo GetSubmition(Guid manProcId, Guid procedureTypeId)
    {
      // The DAO returns an empty SubmitionInfo when no row matches, so this still yields an
      // object, carrying the default message.
      SubmitionInfo submition = _dao.GetSubmitionByManProcId(manProcId);
      // при отсутствии сообщения - подставляем стандартное и не сохраняем в БД
      if (string.IsNullOrWhiteSpace(submition.Message))
      {
        submition.Message = _kommersantMessageProvider.FormulateDefaultMessage(manProcId, procedureTypeId);
      }
      return submition;
    }

    // сохранить сведения об объявлении
    public void SaveSubmition(SubmitionInfo submition)
    {
      // The PostgreSQL DAO stamps the current time as the submit date when IsSubmited is set and
      // clears it otherwise. Saving an already submitted notice again therefore moves its date.
      _dao.UpdateSubmition(submition);
    }

    // сообщение об исходящей корреспонденции
    public string GetMailOutDialogMessage(Guid manProcId)
    {
      // The number shown is the count of existing records plus one. With 3 records the prompt
      // announces number 4, the same number that SaveMailOut computes and stores.
      int mailOutCount = _dao.GetMailOutCount(manProcId);
      return $"В реестр исходящей корреспондеции будет добавлена 1 запись под номером {mailOutCount + 1}. Продолжить?";
    }

    // сохранение исходящей корреспонденции
    public void SaveMailOut(Guid manProcId)
    {
      // вычисляем номер письма + 1, т.к. считаем, что записи в БД еще не было
      int mailOutCount = _dao.GetMailOutCount(manProcId) + 1;
      var mailOut = new MailOutInfo
      {
        ManProcId = manProcId,
        SendDate = DateTime.Now,
        MailNumber = mailOutCount.ToString(),
        RecipientName  = "АКЦИОНЕРНОЕ ОБЩЕСТВО \"КОММЕРСАНТЪ\"",
        RecipientAddress = "121609, Россия, Москва, Рублевское шоссе, д. 28",
        RequestType = OBVEVO.Domain.PacketRequest.RequestTypeEnum.Other,
        DocumentName = "Заявка-договор в Коммерсант по должнику",
        ReportString = "АКЦИОНЕРНОМУ ОБЩЕСТВУ \"КОММЕРСАНТЪ\" направлена заявка-договор в Коммерсант по должнику"
      };
      // The recipient and document fields are fixed strings, and the record is stored by the
      // bridge, not by the DAO.
      _bridge.CreateNewMailOut(mailOut);
    }

    // получить сообщение по умолчанию
    public string GetDefaultMessage(ProcedureInfo procedure)
    {
      return _kommersantMessageProvider.FormulateDefaultMessage(procedure.ManprocId, procedure.ProcedureTypeId);
    }

    //  получить путь по умолчанию к объявлениям
    public string GetDefaultPath()
    {
      // полный путь к папке с объявлениями по умолчанию
      string path = string.Empty;
      // получает корень папки дела должника
      string procedurePath = _bridge.GetRootPath();
      // The subfolder sits under the bridge's root path and is created on first use, so a
      // successful call returns a directory that exists.
      string submitionPath = "Объявления_в_КЪ";
      path = Path.Combine(procedurePath, submitionPath);
      try
      {
        // создаем папку при необходимости
        if (!Directory.Exists(path))
          Directory.CreateDirectory(path);
      }
      catch (Exception exc)
      {
        // Any error while creating the folder is logged with the subfolder name and then rethrown
        // to the caller.
        _log.Error("Произошла ошибка при попытке создать папку " + submitionPath, exc);
        throw exc;
      }
      return path;
    }

    // открыть папку в проводнике
    public void OpenFolder(string folderName, IWin32Window owner)
    {
      // Forward slashes become backslashes and surrounding spaces are dropped before the existence
      // check.
      folderName = folderName.Replace('/', '\\').Trim();
      if (!Directory.Exists(folderName))
      {
        // A missing folder only produces an alert, shown from a thread-pool task with no owner
        // window, so this method returns without waiting and creates nothing. An existing folder
        // is opened with Process.Start.
        Task.Run(() =>
        {
          _bridge.ShowAlert("Заданная директория не существует! Директория будет создана при генерации. Вы можете выбрать существующую директорию в ручном режиме!", null);
        });
      }
      else
        System.Diagnostics.Process.Start(folderName);
    }

    // диалог выбора папки
    public string OpenFolderDialog(string folderName, IWin32Window owner)
    {
      // A null or empty start folder falls back to the bridge's root path.
      if (string.IsNullOrEmpty(folderName))
        folderName = _bridge.GetRootPath();
      return _bridge.OpenFolderDialog(folderName, owner);
    }
  }
}
