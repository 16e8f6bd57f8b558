using GARTARO.Documents;
using GARTARO.MonitoringProcedures.KommersantMessages.Models;
using OBVEVO.Domain.Mails;
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace GARTARO.MonitoringProcedures.KommersantMessages
{
  /// <summary>
  /// Everything the module needs from the host application: dialogs, case data, folders, saving
  /// files, outgoing letters and statistics.
  /// </summary>
  public interface IKommersantMessagesBridge
  {
    //показать сообщение
    void ShowAlert(string message, IWin32Window owner);

    //диалог Сообщение
    bool ShowDialog(string message, IWin32Window owner);

    //информация по объявлению
    ApplicationKommersantModel GetApplicationInfo(Guid manProcId);

    //получить папку дела
    string GetProcedurePath(Guid manProcId);

    //получить корень
    string GetRootPath();

    //диалог открытия папки
    string OpenFolderDialog(string folderName, IWin32Window owner);

    //сохранение документов в папку дела
    bool SaveDocuments(Dictionary<string, string> fileDocNameContentDictionary, ApplicationGenerationSettings generationSettings, List<ApplicationGenerationModel> documentList);
    //хранение записей по аутгоинг рассылкам
    void CreateNewMailOut(MailOutInfo newMailOut);
    /// <summary>
    /// Checks whether the manager on the procedure has a signature.
    /// </summary>
    bool IsManagerHasSign(Guid manProcId);

    /// <summary>
    /// Passes a statistics section number to the host.
    /// </summary>
    void SendStatisticToDatamart(int statisticSectionNumber);
  }
}
