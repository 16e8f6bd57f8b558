using System.Security.Permissions;

namespace OBVEVO.WebForms.Interfaces
{
    /// <summary>
    /// Bridge for the task properties panel. Task and procedure ids cross as strings.
    /// </summary>
    public interface IManagerTaskPropsExternal
    {
        string GetElrolorMessageText();

        string CheckElrolorMessage(string taskId, string manProcId);

        string GetTaskProps();

        /// <summary>
        /// OnCompleteTask and OnForcedIgnoreTask take the same arguments; the bool says whether the
        /// view closes afterwards.
        /// </summary>
        bool OnCompleteTask(string taskId, string procId, bool closeVie, string commentText);

        bool OnForcedIgnoreTask(string taskId, string procId, bool closeView, string commentText);

        bool CloseTaskPropsPanel();

        void StartElrolorPublish(string taskId, string manprocId, string messageText);

        /// <summary>
        /// PrintRequestArgs and OpenRequestWordArgs take a document list as well as the content.
        /// </summary>
        void PrintRequestArgs(string documentList, string content);

        void PrintBank(string content);

        string GetMaskMailOut();

        void PrintRequest(string content);

        void LogError(string messageText);

        void OpenProcedureDocCopy();

        string GetSroJson();

        string GetSroNameToPadezh(string sroName);

        /// <summary>
        /// Takes the acceptance date and time as a string.
        /// </summary>
        void SaveDateAcceptanceApp(string dateTimeAcceptance);

        string GetDateTimeNow();

        void LogDebug(string messageText);

        void AddToMailOut(string mailInfo);

        string GetLastMailOutNumber();

        void DoUpdateManagerTasks();

        void AddBankToMailOut(string content);

        string GetBankContent();

        string GetViewContent();

        /// <summary>
        ///  печатает с выбором принтера заявление в Арбитражный суд в word
        /// </summary>
        /// <param name="content">html заявления</param>
        void OpenRequestWordArgs(string documentList, string content);

        /// <summary>
        /// Печатает без выбора принтера заявление в Арбитражный суд в word
        /// </summary>
        /// <param name="content">html заявления</param>
        void OpenRequrestWord(string content);

        void PrintEnvelopes(string envelopeDataJson);
        string UpdateManagerParametrs(string json);

        /// <summary>
        /// Открыть сообщение Федресурса в браузере
        /// </summary>
        void OpenFedresursMessageLink(string messageGuid);

        /// <summary>
        /// Если можно начать обмен с ГАС ("Обмен данными с ГАС "Правосудие""), то возвратит истину
        /// </summary>
        bool ShowWarningIfDataTransferCannotStart();

        string GetVersion();

        void OpenUrl(string url);
    }
}
