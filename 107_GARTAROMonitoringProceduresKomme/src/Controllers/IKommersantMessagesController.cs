using GARTARO.MonitoringProcedures.KommersantMessages.Models;
using GARTARO.MonitoringProcedures.Seed;
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace GARTARO.MonitoringProcedures.KommersantMessages.Controllers
{
  /// <summary>
  /// Everything the Kommersant notices form uses: the list with paging, editing notices, generating
  /// documents, outgoing letters and folders.
  /// </summary>
  public interface IKommersantMessagesController
  {
    // получить данные из БД
    List<ProcedureInfo> GetContent(KommersantMessagesQuery query);

    // получить число всех строк в БД (нужно для пагинации)
    int GetProceduresCount(KommersantMessagesQuery query);

    // открываем форму объявленмй по проуедуре
    void OpenSubmitionForm(ProcedureInfo procedureInfo, IWin32Window owner);

    // формирует модель на основе строки поиска
    KommersantMessagesQuery SetQueryModel(string jsonQuery, IMonitoringProceduresSettings settings);

    //  получить объявление по процедуре
    SubmitionInfo GetSubmition(Guid manProcId, Guid procedureTypeId);

    // сохранить объявлениеы по процедуре
    void SaveSubmition(SubmitionInfo submition);

    //  сообщение -предупреждение
    void ShowWarning(string message, IWin32Window owner);

    // отметка списка процедур с подачей объявления
    void SaveSubmitionList(List<ProcedureInfo> proceduresToSubmit);

    // получить диалоговое сообщение (чтото с да и нет)
    bool ShowDialog(string message, IWin32Window owner);

    // получить инфо по объявлению
    ApplicationKommersantModel GetApplicationData(Guid manProcId, Guid procedureTypeId);

    // сгенерировать документы
    bool GenerateList(List<ApplicationGenerationModel> documentList, ApplicationGenerationSettings generationSettings);

    // открыть папку в эксплорере
    void OpenFolder(string folderName, IWin32Window owner);

    /// <summary>
    /// Shows a folder picker; an empty path starts at the case root folder.
    /// </summary>
    string OpenFolderDialog(string folderName, IWin32Window owner);

    // получить путь к папке с объявлениями по умолчанию
    string GetDefaultPath();

    // сообщение об исходящей корреспонденции
    string GetMailOutDialogMessage(Guid manprocId);

    // добавление записи в исходящую корреспонденцию
    void SaveMailOut(Guid manprocId);

    // проверка наличия подписи у АУ
    bool IsManagerHasSign(Guid manprocId);

    // получить сообщение по умолчанию
    string GetDefaultMessage(ProcedureInfo procedure);

    /// <summary>
    /// Passes a statistics section number to the bridge.
    /// </summary>
    void SendStatisticToDatamart(int statisticSectionNumber);

    }
}
