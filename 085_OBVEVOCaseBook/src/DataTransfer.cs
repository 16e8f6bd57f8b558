/*
 * Runs one data-exchange session over a manager's bankruptcy procedures on a BackgroundWorker and
 * reports every step as a timestamped text line. The constructor loads the manager and procedure
 * records and works out per-procedure flags and folders. StartDataTransfer opens a database log
 * row and a log file, and OnPublishDoWork then runs the stages in a fixed order: data-mart upload,
 * court data download, Google Calendar sync, EFRSB messages, tasks and expenses, rule checks,
 * receivables analytics, content-folder sync, exposure objects, control persons and an external
 * module. Stages pass results to each other through the shared procedure list; for example, a
 * successful upload stores the credentials that the court-data login needs. Cancellation sets a
 * volatile flag that stages check, and OnPublishRunWorkerCompleted closes the file, writes the
 * summary and raises DataTransferFinished.
 */
namespace OBVEVO.CaseBook
{
    #region Using

    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Net;
    using System.Runtime.InteropServices;
    using System.ServiceModel;
    using System.ServiceModel.Security;
    using System.Text;
    using System.Text.RegularExpressions;
    using System.Threading;
    using System.Web.Script.Serialization;

    using OBVEVO.Common;
    using OBVEVO.Common.CS;
    using OBVEVO.Data;
    using OBVEVO.Data.BO;
    using OBVEVO.Domain.Debtor;
    using OBVEVO.CaseBook.CourtMessages;
    using OBVEVO.CaseBook.DatamartExport;
    using OBVEVO.CaseBook.DataTransferForm.ContentSyncModel;
    using OBVEVO.CaseBook.DocumentsDownloader;
    using OBVEVO.CaseBook.Events;
    using OBVEVO.Interop.GoogleCalendarSync;

    using global::GARTARO.Domain;
    using global::Interop.Datamart;
    using global::Interop.Mimelio.DebtorAnalytics;
    using global::Interop.Mimelio.DebtorAnalytics.Model;
    using FedresursMessageLoader = global::GARTARO.Data.CS.FedresursMessages.LoadFedresursMessages.FedresursMessageLoader;

    using gartaro.datamart;

    using FindFiles;

    using log4net;

    using Newtonsoft.Json;

    #endregion

    /// <summary>
    /// Holds the whole state of one exchange run: the settings, the manager, the prepared procedure
    /// list, the service clients, the per-run counters and the log writer. An instance can be
    /// started again, because StartDataTransfer resets the counters and the cancel flag, but a
    /// second run must not start while a worker is still active, because the fields are shared.
    /// </summary>
    public class DataTransfer
    {
        private static readonly ILog logger = LogManager.GetLogger(typeof(DataTransfer));

        /// <summary>
        /// Byte units used by FormatFileSize and by the per-document progress line. GB is
        /// 1073741824, which still fits in int, so all three are plain int constants that are
        /// compared against long sizes without overflow.
        /// </summary>
        const int GB = 1024 * 1024 * 1024;
        const int MB = 1024 * 1024;
        const int KB = 1024;
        /// <summary>
        /// One batch size of 100 shared by three callers: debtor IDs per EFRSB LoadMessages call,
        /// the court-document page size in LoadCaseBookPage, and the portion size for data-mart
        /// digest paging in InternalClearDmItemsForBiddingAndStatusOnManagerProc. Changing it
        /// changes all three.
        /// </summary>
        public const int EFRSB_PROCEDURES_DEBTORS = 100;

        /// <summary>
        /// Win32 CopyFile, used with the \\?\ prefix so that paths longer than the classic limit
        /// can be copied. With failIfExists true it never overwrites. It reports failure through
        /// its bool result and the last error rather than by throwing, which is why
        /// SyncContentFolder checks File.Exists after copying.
        /// </summary>
        [DllImport("kernel32.dll", EntryPoint = "CopyFile", CharSet = CharSet.Unicode, SetLastError = true)]
        private static extern bool CopyFile(string existingFileName, string newFileName, bool failIfExists);

        #region Properties

        /// <summary>
        /// Created in the constructor from the configured URL. It is passed to the auth helpers and
        /// is then used for procedure uploads, exposure-object exchange and digest paging, so all
        /// data-mart calls in a run go through this one instance.
        /// </summary>
        private gartaro.datamart.Client DataMartClient { get; set; }
        /// <summary>
        /// Court-document API. It is left unassigned until CaseBookAuth constructs it with the
        /// login and password that a successful data-mart upload returned for a procedure.
        /// </summary>
        private CaseBookAPIService CaseBookApi { get; set; }
        /// <summary>
        /// Replaced on every InitializeCaseBookServices call so that it always wraps the current
        /// CaseBookApi. Its events are routed into SendMessage and SendError.
        /// </summary>
        private CaseDocumentsDownloader CaseBookDocumentsDownloader { get; set; }
        /// <summary>
        /// Procedures taking part in this run, built once in the constructor. Stages read and
        /// change these objects (ExportedToDataMart, Login, Password, CaseBookProcedureId,
        /// CaseBookInfo, CourtDates), so later stages see what earlier stages stored.
        /// </summary>
        private List<DataTransferProcedureInfo> _procedureList { get; set; }
        /// <summary>
        /// Turns court messages into calendar appointments and saves them. Used by
        /// DownloadCourtDates for both the paged pass and the archive pass.
        /// </summary>
        private CalendarWorker CalendarWorker { get; set; }
        private CourtCreditorClaimsDownloader CreditorClaimsDownloader { get; set; }

        #endregion

        #region Events

        /// <summary>
        /// Both events start with an empty delegate, so SendMessage and SendError can raise them
        /// without a null check even when no one subscribed. During a run they fire on the worker
        /// thread, so UI subscribers have to marshal to their own thread.
        /// </summary>
        public event Action<string> MessageSent = delegate { };
        public event Action<string> ErrorSent = delegate { };
        /// <summary>
        /// Raised once per run from OnPublishRunWorkerCompleted with OK, Cancel or Error. It has no
        /// default handler, hence the null-conditional invoke there.
        /// </summary>
        public event Action<DataTransferResult> DataTransferFinished;

        #endregion

        #region Fields

        public List<CourtDocInfo> DownloadedDocumentList = new List<CourtDocInfo>();

        /// <summary>
        /// Written by CancelStart on the caller's thread and read by the worker between steps.
        /// volatile keeps the worker from using a stale cached value. It is reset in
        /// StartDataTransfer.
        /// </summary>
        private volatile bool _cancelStart = false;
        /// <summary>
        /// Loaded by GetManagerInfo in the constructor. Its offer flags drive
        /// CorrectProcedurePropertiesByManagerOffert, and its register number gates the whole
        /// upload stage.
        /// </summary>
        private DataTransferManagerInfo _managerInfo;
        private BackgroundWorker _backgroundWorker;
        /// <summary>
        /// Key of the log row that BeginDataTransferLogSync inserts. UpdateDataExchangeLog fills in
        /// its finish date and description when the worker completes.
        /// </summary>
        private Guid _dataExchangeLogId;
        /// <summary>
        /// Log file for the current run. It is null before StartDataTransfer and after completion,
        /// and SendMessage and SendError then only raise their events.
        /// </summary>
        private StreamWriter _outputStream;

        /// <summary>
        /// Per-run counters added to by the stages and turned into the log description by
        /// GetDescription. StartDataTransfer zeroes them all, so the totals cover one run only.
        /// </summary>
        private int _downloadedCourtDocsCount = 0;
        private int _downloadedCourtDatesCount = 0;
        private int _downloadedClaimsCount = 0;
        private int _downloadedEfrsbMessagesCount = 0;
        private int _downloadedCalendarEventsCount = 0;
        private int _outcomesCount = 0;
        /// <summary>
        /// Gate between StartDataTransfer and CancelStart. It is reset before a run and set when
        /// the worker begins (or when start-up fails), so a cancel request blocks until there is a
        /// running worker to stop.
        /// </summary>
        private ManualResetEvent _sendEventThreadStarted = new ManualResetEvent(false);
        private DataTransferSettings _settings;

        #endregion

        /// <summary>
        /// Order matters here: _managerInfo must be loaded before
        /// PrepareProcedurePropertiesForDataTransfer, because
        /// CorrectProcedurePropertiesByManagerOffert reads the manager's offer flags.
        /// GetManagerInfo throws ArgumentException for an unknown manager, so construction fails
        /// before any procedure is prepared.
        /// </summary>
        public DataTransfer(DataTransferSettings dtSettings)
        {
            //создание необходимых папок в файловом хранилище
            FileStorageBO.CreateDataTransferLogsFolder();
            //получение информации по датамарту
            var datamartUrl = Settings.Instance.DatamartAPILink;
            // The client only gets a base URL here; authentication happens later in DataMartAuth
            // or DataMartAuthForExposure, once the worker runs.
            DataMartClient = new gartaro.datamart.Client(datamartUrl);
            //дабы мнемонически отделить информацию, введённую пользователем
            _settings = dtSettings;
            //получение информации об арбитражном управляющем
            _managerInfo = GetManagerInfo(_settings.ManagerId);
            //подготовка информации о процедурах, по которым производить обмен с витриной
            PrepareProcedurePropertiesForDataTransfer(_settings.Procedures.ToList());
            //запрет передачи объектов КМ если пользователь не согласен с офертой
            if (!_managerInfo.AllowDatamartOffert)
            {
                // OnPublishDoWork gates the exposure-object stage on this flag, so without the
                // data-mart offer that stage is skipped even when the user ticked it.
                _settings.SendKmForBidding = false;
            }
            //настройка объекта для загрузки данных с сервера банкротех
            InitializeCaseBookServices();
            //объект для сохранения сведений о судебных заседаниях в раздел планирования
            CalendarWorker = new CalendarWorker();
        }

        /// <summary>
        /// Core writer for normal messages. With isLogged the text is prefixed by the local time as
        /// dd.MM.yyyy HH:mm:ss and a tab; with false it goes out unchanged, which callers use for
        /// blank separator lines. The line is written to the log file first and then raised through
        /// MessageSent.
        /// </summary>
        private void SendMessage(bool isLogged, string message)
        {
            DateTime now = DateTime.Now;
            string result = string.Empty;
            if (isLogged)
            {
                result = string.Format("{0} {1}\t{2}", now.ToString("dd.MM.yyyy"), now.ToString("HH:mm:ss"), message);
            }
            else
            {
                result = message;
            }
            if (_outputStream != null)
                _outputStream.WriteLine(result);
            MessageSent(result);
        }

        /// <summary>
        /// Timestamped shortcut. A call with a single string argument binds here rather than to the
        /// params overload, so braces in such a message are printed as they are.
        /// </summary>
        private void SendMessage(string message)
        {
            SendMessage(true, message);
        }

        /// <summary>
        /// Treats the first argument as a composite format string. With this overload literal
        /// braces must be doubled, or string.Format throws FormatException.
        /// </summary>
        private void SendMessage(string messageFmt, params object[] args)
        {
            SendMessage(string.Format(messageFmt, args));
        }

        /// <summary>
        /// Mirror of SendMessage(bool, string) that raises ErrorSent instead of MessageSent. It
        /// writes to the same log file, so the file keeps messages and errors in the order they
        /// happened.
        /// </summary>
        private void SendError(bool isLogged, string message)
        {
            DateTime now = DateTime.Now;
            string result = string.Empty;
            if (isLogged)
            {
                result = string.Format("{0} {1}\t{2}", now.ToString("dd.MM.yyyy"), now.ToString("HH:mm:ss"), message);
            }
            else
            {
                result = message;
            }
            if (_outputStream != null)
                _outputStream.WriteLine(result);
            ErrorSent(result);
        }

        /// <summary>
        /// Public so that the EFRSB automation helpers and the control-persons loader can report
        /// through it; OnPublishDoWork passes it to them as a delegate.
        /// </summary>
        public void SendError(string error)
        {
            SendError(true, error);
        }

        //для отправки ошибок (красным цветом) в лог
        public void SendError(string format, params object[] args)
        {
            SendError(string.Format(format,args));
        }

        /// <summary>
        /// Creates fresh downloader objects for the current CaseBookApi and wires their events to
        /// this class. Each call replaces the previous instances, so handlers are attached only to
        /// the new objects.
        /// </summary>
        private void InitializeCaseBookServices()
        {
            CaseBookDocumentsDownloader = new CaseDocumentsDownloader(CaseBookApi);
            CaseBookDocumentsDownloader.CaseBookImportExceptionCaught += CaseBookDocumentsDownloader_CaseBookImportExceptionCaught;
            CaseBookDocumentsDownloader.DocumentLoadedBytes += CaseBookDocumentsDownloader_DocumentLoadedBytes;
            CaseBookDocumentsDownloader.DocumentLoadFailed += CaseBookDocumentsDownloader_DocumentLoadFailed;

            // The claims downloader shares the same API instance as the documents downloader, so
            // both use the credentials set up in CaseBookAuth.
            CreditorClaimsDownloader = new CourtCreditorClaimsDownloader(CaseBookApi);
        }

        private void CaseBookDocumentsDownloader_CaseBookImportExceptionCaught(object sender, CaseBookImportExceptionEventArgs e)
        {
            // Only the exception message reaches the user log; the details stay with the
            // downloader.
            SendError(e.Error.Message);
        }

        private void CaseBookDocumentsDownloader_DocumentLoadedBytes(object sender, BytesLoadedEventArgs e)
        {
            // LoadedCount / KB is integer division, so 1536 bytes shows as 1 КБ and anything under
            // 1024 bytes as 0 КБ.
            SendMessage($"> {e.Path} ({e.LoadedCount / KB} КБ)");
        }

        private void CaseBookDocumentsDownloader_DocumentLoadFailed(object sender, FileLoadFailedEventArgs e)
        {
            // Tells the user that the target file may already exist and be open, so they can close
            // it and rerun the exchange.
            StringBuilder errorBuilder = new StringBuilder();
            errorBuilder
                .AppendFormat("Не удалось сохранить файл по пути: \"{0}\".", e.FilePath)
                .Append(" Возможно файл по указанному пути уже присутствует и он открыт.");

            SendError(errorBuilder.ToString());
        }

        /// <summary>
        /// Cancellation point. Throwing unwinds the current stage up to OnPublishDoWork, which
        /// catches DataTransferCancelledException and marks the run cancelled. Methods here that
        /// catch broad exceptions rethrow this type first so that it is not turned into an ordinary
        /// error.
        /// </summary>
        private void CheckCancellationRequested()
        {
            if (_cancelStart)
            {
                throw new DataTransferCancelledException();
            }
        }

        /// <summary>
        /// Picks the login method by what is stored for the manager: a saved data-mart password if
        /// the helper allows it, otherwise the license token and contract number from the settings.
        /// Returns whether login succeeded; OnPublishDoWork skips the upload and the court stage on
        /// false.
        /// </summary>
        private bool DataMartAuth()
        {
            var authHelper = new DatamartAuthHelper(DB.g_Connection);
            if (authHelper.CanAuthByPassword(_managerInfo.Id))
            {
                return AuthAsManagerWithEarlyWrittenPassword(authHelper);
            }
            else
            {
                return AuthAsManagerWithLicenseToken(authHelper);
            }
        }

        //при входе с паролем, выданным на ВДПАУ
        private bool AuthAsManagerWithEarlyWrittenPassword(DatamartAuthHelper authHelper)
        {
            // The handler is attached only around this attempt, so the "authorising at …" lines
            // come right before the login. Detaching it afterwards keeps a second call (from
            // DataMartAuthForExposure) from printing those lines twice.
            authHelper.AuthByPasswordStarted += DataMartDataAuth;
            bool managerAuthSucceeded = authHelper.TryAuthByPassword(DataMartClient, _managerInfo.Id);
            if (managerAuthSucceeded)
            {
                SendMessage("..авторизовались успешно.");
            }
            else
            {
                SendError("Не удалось авторизоваться на витрине данных по причине: \"Неверный логин или пароль\".");
            }
            authHelper.AuthByPasswordStarted -= DataMartDataAuth;
            return managerAuthSucceeded;
        }

        //при входе как АУ или покупатель с токеном электронной лицензии
        private bool AuthAsManagerWithLicenseToken(DatamartAuthHelper authHelper)
        {
            // Token path: the contract number and token come from the user's settings, not from
            // the database, and both are sent with the manager ID.
            var contractNumber = _settings.ContractNumber;
            SendMessage($"Авторизуемся на витрине по адресу: {DataMartClient.base_url},");
            SendMessage($"по договору {contractNumber} с помощью токена электронной лицензии..");
            
            var authSucceeded = authHelper.TryAuthByTokenWithManagerData(DataMartClient, _managerInfo.Id, _settings.Token, contractNumber);
            if (authSucceeded)
            {
                SendMessage("..авторизовались успешно.");
            }
            else
            {
                SendError("Не удалось авторизоваться на витрине данных по токену электронной лицензии.");
            }
        
            return authSucceeded;
        }


        //сообщение о начале авторизации на витрине по логину и паролю
        private void DataMartDataAuth(string login, string category)
        {
            // Called by the auth helper just before a password login. The password is never
            // printed, only a fixed mask. Category "manager" is shown as АУ, and any other
            // category as a buyer.
            SendMessage($"Авторизуемся на витрине по адресу: {DataMartClient.base_url},");
            SendMessage($"как {(category.Equals("manager") ? "АУ" : "покупатель LORDATEC")} по логину {login} и паролю {"**********"} ..");
        }
        
        /// <summary>
        /// Logs into the court-document repository with credentials that exist only after this
        /// run's data-mart upload. Returns false without throwing on every login failure, so
        /// OnPublishDoWork can continue with later stages. Only DataTransferCancelledException
        /// leaves the method.
        /// </summary>
        private bool CaseBookAuth()
        {
            // Takes the first procedure that both allows the exchange and was exported in this
            // run; DataMartXMLProceduresPacking filled in its Login and Password. With none, court
            // data is skipped.
            DataTransferProcedureInfo firstProcedure = _procedureList.FirstOrDefault(p => p.AllowCTB && p.ExportedToDataMart);
            if (firstProcedure == null)
            {
                SendMessage("Загрузка судебных актов с GalteNor не будет произведена, так как ни по одной процедуре не было отправлено данных о включённых требованиях в реестр кредиторов.");
                return false;
            }
            SendMessage("Авторизуемся в репозитории судебных актов..");

            string username = firstProcedure.Login;
            string password = firstProcedure.Password;

            try
            {
                // Constructing the service performs the login, which is why its failures are
                // caught right here. InitializeCaseBookServices then rebuilds the downloaders
                // around the new instance.
                this.CaseBookApi = new CaseBookAPIService(username, password);
                InitializeCaseBookServices();
            }
            catch (CaseBookException e)
            {
                // 401 and other status codes show the same user message; only the log entry
                // differs, giving the message of unexpected errors for support.
                if (e.Code == HttpStatusCode.Unauthorized)
                {
                    logger.Error("Не удалось авторизоваться в репозитории судебных актов.", e);
                    SendError("Не удалось авторизоваться в репозитории судебных актов.");
                }
                else 
                {
                    logger.Error("Ошибка при подключении к CaseBook: " + e.Message, e);
                    SendError("Не удалось авторизоваться в репозитории судебных актов.");
                }

                return false;
            }
            catch (WebException e)
            {
                // When the server answered, its body goes only to the log; the user gets the
                // generic text plus the exception message.
                string responseContent = string.Empty;
                if (e.Response != null)
                {
                    responseContent = HTTPResponseReader.ReadResponse(e.Response as HttpWebResponse);
                    string exceptionMessage = string.Format("Не удалось подключиться к репозиторию судебных актов. Ответ сервера: {0}.", responseContent);
                    logger.Error(exceptionMessage, e);
                    SendError("Не удалось авторизоваться в репозитории судебных актов.");
                    SendError(string.Format("Причина: \"{0}\"", e.Message));
                }
                else
                {
                    logger.Error("Не удалось авторизоваться в репозитории судебных актов.", e);
                    SendError("Не удалось авторизоваться в репозитории судебных актов.");
                    SendError(string.Format("Причина: \"{0}\"", e.Message));
                }

                return false;
            }
            catch (DataTransferCancelledException)
            {
                // Rethrown so that a cancel request is not reported as a login failure.
                throw;
            }
            catch (MessageSecurityException e)
            {
                logger.Error("Не удалось авторизоваться в репозитории судебных актов.", e);
                SendError("Не удалось авторизоваться в репозитории судебных актов.");

                // Compares case-insensitively against the Russian text for an invalid security
                // timestamp; that error comes from clock skew between client and server, hence the
                // date, time and time-zone hint.
                if (e.Message.ToLower().Contains("Отметка времени безопасности недействительна".ToLower()))
                {
                    SendError("Проверьте правильно ли заданы дата, время и часовой пояс на вашем компьютере и роутере.");
                }
                else if (e.InnerException != null && e.InnerException is FaultException)
                {
                    SendError("Проверьте правильно ли заданы дата, время и часовой пояс на вашем компьютере и роутере.");
                    SendError("Проверьте настройки прокси.");
                }
                else
                {
                    SendError($"Причина: \"{e.Message}\"");
                }

                return false;
            }
            catch (Exception e)
            {
                // Any other failure is first checked against the process-wide ServicePointManager
                // protocol flags. With neither TLS 1.1 nor TLS 1.2 enabled, the message blames the
                // encryption protocol and asks for a newer framework; otherwise it points to clock
                // and proxy settings.
                if (!IsUsingRequiredEncryption())
                {
                    logger.Error("Не удалось авторизоваться в репозитории судебных актов.", e);
                    SendError("Не удалось авторизоваться в репозитории судебных актов.");
                    SendError("Текущий протокол шифрования, используемый при подключении, не поддерживается.");
                    SendError("Установите .Net Framework версии 4.5 или выше на локальный компьютер и попробуйте повторить обмен данных.");
                }
                else
                {
                    logger.Error("Непредвиденная ошибка при подключении к CaseBook, следует обратить внимание на тип ошибки.", e);
                    SendError("Не удалось авторизоваться в репозитории судебных актов.");
                    SendError("Проверьте правильно ли заданы дата, время и часовой пояс на вашем компьютере и роутере.");
                    SendError("Проверьте настройки прокси.");
                }

                return false;
            }

            SendMessage("..успешно авторизовались в репозитории судебных актов");
            return true;
        }

        /// <summary>
        /// Reads the process-wide protocol set with HasFlag. For example, Tls | Tls12 gives true,
        /// while Tls alone gives false.
        /// </summary>
        private bool IsUsingRequiredEncryption()
        {
            var tls11 = SecurityProtocolType.Tls11;
            var tls12 = SecurityProtocolType.Tls12;
            return ServicePointManager.SecurityProtocol.HasFlag(tls11) || ServicePointManager.SecurityProtocol.HasFlag(tls12);
        }

        /// <summary>
        /// Turns an upload failure status into a cause for the user: 401 means failed
        /// authorisation, and every other code is shown as an internal data-mart server error. The
        /// cause is written without a timestamp so it reads as a continuation of the previous line.
        /// </summary>
        private void WriteUploadDataErrorDetail(HttpStatusCode statusCode)
        {
            string cause = string.Empty;
            switch (statusCode)
            {
                case HttpStatusCode.Unauthorized:
                    cause = "Не пройдена авторизация";
                    break;
                default:
                    cause = "Внутренняя ошибка сервера витрины данных";
                    break;
            }
            SendError("Произошла ошибка при отправке данных на витрину по причине: ");
            SendError(false, string.Format("\"{0}\"", cause));
        }

        /// <summary>
        /// Writes the technical details of a failed web request to the log only; nothing reaches
        /// the user here. Trailing dots are trimmed from the title, so "Ошибка." and "Ошибка" both
        /// produce "Ошибка." with a single dot. Without a response, the log entry names a network
        /// connection problem instead of a URL and status.
        /// </summary>
        private void LogHttpWebResponseError(WebException e, string title)
        {
            if (title == null) throw new ArgumentNullException("title");
            string titleLine = title.TrimEnd('.');
            if (e.Response != null)
            {
                // A response that is not an HttpWebResponse would fail this cast, so callers pass
                // exceptions from HTTP requests only.
                var webResponse = (HttpWebResponse)e.Response;
                var requestUrl = webResponse.ResponseUri.ToString();
                var statusCode = (int)webResponse.StatusCode;
                StringBuilder errorBuilder = new StringBuilder();
                errorBuilder.AppendFormat("{0}.", titleLine);
                errorBuilder.AppendFormat(" Ссылка: {0}", requestUrl);
                errorBuilder.AppendFormat(", Код ответа: {0}", statusCode);
                var responseContent = HTTPResponseReader.ReadResponse(webResponse);
                errorBuilder.AppendFormat(", Ответ: {0}", responseContent);
                errorBuilder.Append(".");
                logger.Error(errorBuilder.ToString(), e);
            }
            else
            {
                string errorDetails = string.Format("{0}. Проблемы с подключением к сети \"Интернет\".", titleLine);
                logger.Error(errorDetails, e);
            }
        }
        
        /// <summary>
        /// Upload stage: for each procedure that has at least one data-mart flag, builds the
        /// archive, uploads it and records the result on the procedure. Errors are handled per
        /// procedure, except a missing upload response, which ends the whole run.
        /// </summary>
        private void DataMartXMLProceduresPacking()
        {
           // The register number must parse as a positive integer. Otherwise nothing is uploaded,
           // no procedure becomes ExportedToDataMart, and CaseBookAuth later finds no credentials.
           if (!CheckForValidManagerEfrsbRegNumber(_managerInfo.ElrolorRegNum))
            {
                SendError("В свойствах АУ не указан Ваш номер в реестре АУ на ЕФРСБ. Обратитесь в Ваше СРО, чтобы узнать номер, а затем обратитесь в тех. поддержку LORDATEC, чтобы занести номер.");
            }
           else
            {
                // Выбранные процедуры, по которым разрешена отправка данных на витрину
                var procedures = _procedureList.Where(p => p.AllowSendRegistryToDatamart || p.AllowSendReportToDatamart || p.AllowSendKmToDatamart || p.AllowSendRttToDatamart).ToList();
                // JavaScriptSerializer is used only for the debug dump of the upload request
                // below.
                var enc = new JavaScriptSerializer();
                SendMessage("Передаём данные по выбранным процедурам на витрину:");
                for (int i = 0; i < procedures.Count; i++)
                {
                    // Прерываем цикл если пользователь хочет закончить обмен данными
                    CheckCancellationRequested(); // выбрасывает исключение, если необходимо остановить выполнение

                    DataTransferProcedureInfo procedureInfo = procedures[i];
                    DebtorInfo debtorInfo = procedureInfo.DebtorInfo;
                    SendMessage(string.Format("{0}) Готовим данные {1} \"{2}\"..", i + 1, procedureInfo.ProcType,
                        procedureInfo.DebtorInfo.FullName));
                    // If preparing the archive fails, that procedure is skipped with its message
                    // shown. A null archive, per the messages below, means the data already sent
                    // is still current, so the upload only marks it as such.
                    byte[] datamartArchive = null;
                    try
                    {
                        datamartArchive = ExportDataPrepare.TryBuildDataMartArchieve(_managerInfo, procedureInfo,
                            debtorInfo);
                    }
                    catch (Exception dataPreparationEx)
                    {
                        SendError(dataPreparationEx.Message);
                        continue;
                    }
                    gartaro.datamart.Client.UploadResponce uploadResult = null;
                    try
                    {
                        if (datamartArchive != null)
                        {
                            SendMessage(String.Format("Отправляем данные на витрину, {0}..",
                                procedureInfo.AllowCTB ? "с обменом" : "без обмена"));
                        }
                        else
                        {
                            SendMessage("Переданное на витрину актуально, отмечаем это..");
                        }

                        // отправляем
                        gartaro.datamart.Client.UploadInfo uploadInfo = ExportDataPrepare.BuildDataMartUploadInfo(_settings.AMAVersion, _managerInfo, procedureInfo, datamartArchive);

                        // The debug lines below serialise the manager, debtor and procedure parts
                        // of the request; they are built only when debug logging is on.
                        logger.Debug("Начало Datamart Upload");
                        if (logger.IsDebugEnabled)
                        {
                            // The nested account login and password are replaced by asterisks only
                            // for the serialised dump and restored right after, so the object
                            // passed to Upload still carries the real values.
                            if (uploadInfo.manager.GalteNorAccount != null)
                            {
                                string login = uploadInfo.manager.GalteNorAccount.login;
                                string password = uploadInfo.manager.GalteNorAccount.password;
                                uploadInfo.manager.GalteNorAccount.login = "****";
                                uploadInfo.manager.GalteNorAccount.password = "****";
                                logger.DebugFormat("АУ: {0}", enc.Serialize(uploadInfo.manager));
                                uploadInfo.manager.GalteNorAccount.login = login;
                                uploadInfo.manager.GalteNorAccount.password = password;
                            }
                            else
                            {
                                logger.DebugFormat("АУ: {0}", enc.Serialize(uploadInfo.manager));
                            }
                            
                            logger.DebugFormat("Должник: {0}", enc.Serialize(uploadInfo.debtor));
                            logger.DebugFormat("Данные о процедуре: {0}", enc.Serialize(uploadInfo.procedure));
                            logger.DebugFormat("Версия LORDATEC: {0}", uploadInfo.AmaVersion);
                            logger.DebugFormat("Обмениваться с Bankro.TECH: {0}", uploadInfo.allow_ctb);
                        }
                        // uploadEnd is taken right after the call so that the error log shows when
                        // the server answered.
                        uploadResult = DataMartClient.Upload(uploadInfo);
                        var uploadEnd = DateTime.Now;
                        logger.Debug("Окончание Datamart Upload");
                        
                        // Three outcomes. A response to a real archive reports error_text or
                        // success; a response without an archive confirms that the data is
                        // current; no response throws a plain Exception. Neither catch below
                        // handles a plain Exception, so it ends the whole run through
                        // OnPublishDoWork's general catch with an Error result.
                        if (uploadResult != null && datamartArchive != null)
                        {
                            if (!string.IsNullOrEmpty(uploadResult.error_text))
                            {
                                // The rebuilt query goes into the error log only, together with
                                // the server's text and a timestamp with offset.
                                var postUrl = BuildUploadPostQuery(uploadInfo);
                                logger.ErrorFormat("Произошла ошибка при отправке данных на витрину, \r\nпричина: {0}, \r\nссылка: {1}, \r\nдата-время запроса: {2}", uploadResult.error_text, postUrl, uploadEnd.ToString(@"yyyy-MM-ddTHH:mm:sszzz"));
                                SendError("Произошла ошибка при отправке данных на витрину по причине: ");
                                SendError($"\"{uploadResult.error_text}\"");
                            }
                            else
                            {
                                SendMessage("..данные успешно отправлены на витрину.");
                            }
                        }
                        else if (uploadResult != null && datamartArchive == null)
                        {
                            SendMessage("..успешно отметили на витрине что данные актуальны.");
                        }
                        else
                        {
                            throw new Exception("Сервер витрины данных недоступен.");
                        }

                        //добавляем в данные о процедуре
                        if ((uploadResult != null) && string.IsNullOrEmpty(uploadResult.error_text))
                        {
                            // These credentials come from the upload response. CaseBookAuth later
                            // picks the first procedure with AllowCTB and ExportedToDataMart and
                            // logs in with them, so only a successful upload in this same run
                            // enables court downloads. The file hash is saved only here too.
                            DataExchangeBO.UpdateDataMartFileHash(procedureInfo.DataMartFileHash, procedureInfo.ManProcID);
                            procedureInfo.ExportedToDataMart = true;
                            procedureInfo.Login = uploadResult.login;
                            procedureInfo.Password = uploadResult.password;
                        }
                    }
                    catch (gartaro.datamart.Client.Exception e)
                    {
                        // The request went out but the reply could not be read, so the procedure
                        // is not marked exported and court data for it will not be loaded in this
                        // run.
                        logger.Error("Витрина данных: Ошибка при десериализации полученного ответа, после отправки данных на витрину.", e);
                        SendError("Произошла ошибка при чтении данных о результатах отправки данных на витрину.");
                    }
                    catch (WebException e)
                    {
                        // A status from the server is turned into a user cause; a response of
                        // another type counts as an internal server error, and no response at all
                        // means a network problem. The technical details are logged either way.
                        if (e.Response != null)
                        {
                            var httpWebResponse = e.Response as HttpWebResponse;
                            if (httpWebResponse != null)
                            {
                                WriteUploadDataErrorDetail(httpWebResponse.StatusCode);
                            }
                            else
                            {
                                WriteUploadDataErrorDetail(HttpStatusCode.InternalServerError);
                            }
                        }
                        else
                        {
                            SendError("Произошла ошибка при отправке данных на витрину по причине: проблемы с подключением к сети \"Интернет\".");
                        }
                        LogHttpWebResponseError(e, "Произошла ошибка при отправке данных на витрину");
                    }
                }

            }
        }

        /// <summary>
        /// Rebuilds the upload request as a readable URL for the error log. Values are appended as
        /// raw text in a fixed order, optional parts (version, INN, account) only when present, and
        /// the account itself always as asterisks.
        /// </summary>
        private string BuildUploadPostQuery(gartaro.datamart.Client.UploadInfo uploadInfo)
        {
            StringBuilder postUrlBulder = new StringBuilder();
            postUrlBulder.Append(DataMartClient.base_url.TrimEnd('/'));
            postUrlBulder.AppendFormat("/UploadProcedureInfo?ctb_allow={0}", uploadInfo.allow_ctb);
            if(!string.IsNullOrEmpty(uploadInfo.AmaVersion)) postUrlBulder.AppendFormat("&ama-version={0}", uploadInfo.AmaVersion);
            postUrlBulder.AppendFormat("&manager[name]={0}", uploadInfo.manager.name);
            postUrlBulder.AppendFormat("&manager[surname]={0}", uploadInfo.manager.surname);
            postUrlBulder.Append("&manager[patronymic]=").Append(uploadInfo.manager.patronymic);
            postUrlBulder.Append("&manager[efrsb_number]=").Append(uploadInfo.manager.efrsb_number);
            if(!string.IsNullOrEmpty(uploadInfo.manager.inn)) postUrlBulder.Append("&manager[inn]=").Append(uploadInfo.manager.inn);
            if(uploadInfo.manager.GalteNorAccount != null) postUrlBulder.Append("&manager[bt]=").Append("********");
            postUrlBulder.Append("&debtor[name]=").Append(uploadInfo.debtor.name);
            postUrlBulder.Append("&debtor[inn]=").Append(uploadInfo.debtor.inn);
            postUrlBulder.Append("&debtor[ogrn]=").Append(uploadInfo.debtor.ogrn);
            postUrlBulder.Append("&debtor[snils]=").Append(uploadInfo.debtor.snils);
            postUrlBulder.Append("&procedure[type]=").Append(uploadInfo.procedure.type);
            postUrlBulder.Append("&procedure[case_number]=").Append(uploadInfo.procedure.case_number);
            return postUrlBulder.ToString();
        }

        /// <summary>
        /// Accepts only a string that int.TryParse reads as a number above zero: "123" passes,
        /// while "0", "-5", "12a" and an empty or null string fail. TryParse leaves 0 on failure,
        /// which the final comparison rejects.
        /// </summary>
        private bool CheckForValidManagerEfrsbRegNumber(string regNumber)
        {
            if (string.IsNullOrEmpty(regNumber))
                return false;

            int number = 0;
            int.TryParse(regNumber, out number);
            return number > 0;
        }

        /// <summary>
        /// Fetches one page of court documents, up to EFRSB_PROCEDURES_DEBTORS items, optionally
        /// limited to documents from startDate on. Every failure is rethrown as a plain Exception
        /// whose message is meant to be shown to the user, and LoadCaseBookData prints that
        /// message.
        /// </summary>
        private CaseBookPageData LoadCaseBookPage(string caseNo, int pageNumber, DateTime? startDate)
        {
            try
            {
                return CaseBookApi.GetCaseDocumentsArbitrEx(caseNo, pageNumber, EFRSB_PROCEDURES_DEBTORS, startDate);
            }
            catch (CaseBookException e)
            {
                // A CaseBookException without an HTTP code is logged as a WCF configuration
                // problem and shown as temporary unavailability.
                if (!e.Code.HasValue)
                {
                    logger.Error("Непредвиденная WCF ошибка во время загрузки сведений по процедуре от GalteNor, проверьте настройки конфига.", e);
                    throw new Exception("Сервис GalteNor недоступен из-за временных технических работ", e);
                }

                string errorMessage = string.Format("Ошибка во время загрузки сведений по процедуре от GalteNor. HTTP ERROR {0}", e.Code);
                logger.Error(errorMessage, e);

                HttpStatusCode statusCode = e.Code.Value;
                // 400 and 404 mean the document list was not found for this case number; every
                // other code is reported as temporary unavailability.
                if (statusCode == HttpStatusCode.BadRequest || statusCode == HttpStatusCode.NotFound)
                {
                    throw new Exception("Не найден перечень судебных актов на сервисе GalteNor");
                }
                throw new Exception("Сервис GalteNor недоступен из-за временных технических работ");
            }
            catch (Exception e)
            {
                logger.Error("Непредвиденная ошибка во время загрузки сведений по процедуре от GalteNor, СО СТОРОНЫ LORDATEC", e);
                throw new Exception("Сервис GalteNor недоступен из-за временных технических работ", e);
            }
        }

        /// <summary>
        /// Takes one page of repository items and stores the new documents: picks the available
        /// ones, optionally narrows them, renames conflicting names against stored documents, drops
        /// those already downloaded, downloads the rest into the procedure's folder and saves them
        /// to the database. Returns the saved documents, which LoadCaseBookData counts.
        /// </summary>
        private IEnumerable<CourtDocInfo> DownloadCourtDocuments(DataTransferProcedureInfo procedure, CaseBookPageData pageData)
        {
            CaseDocumentsDownloader downloader = CaseBookDocumentsDownloader;
            DownloadSettings downloadSettings = procedure.DownloadSettings;
            // Stored documents are loaded once per page with publish dates normalised (see
            // GetAllDocs) and used by the rename, the de-duplication and the database save.
            List<CourtDocInfo> existingDocs = GetAllDocs(procedure.ManProcID);
            List<CaseBookInfo> caseBookItems = pageData.Items.ToList();

            List<CourtDocInfo> docs = downloader.GetAvailableDocuments(caseBookItems, downloadSettings);
            // Without SaveCourtDocs the candidates are narrowed by GetAboutProcedureDocs before
            // the rename and de-duplication steps.
            if (!_settings.SaveCourtDocs)
            {
                docs = downloader.GetAboutProcedureDocs(docs);
            }
            // Renaming runs before the not-downloaded filter, so a document whose name clashes
            // with a stored one is compared under its new name.
            docs = downloader.RenameConflictDocumentInfo(docs, existingDocs);
            CheckCancellationRequested();
            docs = downloader.GetNotDownloadedDocsList(docs, existingDocs);

            SendMessage(string.Format("..успешно загрузили список из {0} судебн{1} акт{2}.", docs.Count,
                StringUtils.GetWordEnding(docs.Count, "ого", "ых", "ых"),
                StringUtils.GetWordEnding(docs.Count, "а", "ов", "ов")));
            SendMessage(false, string.Empty);
            SendMessage(false, string.Empty);

            SendMessage("Сохранение документов в папку");
            string fileStorageRoot = Settings.Instance.AConnectedFMRoot;
            // The folder is shown relative to the file-storage root by removing the root text from
            // the path.
            SendMessage(string.Format("\"{0}\"..", downloadSettings.SaveDirectory.Replace(fileStorageRoot, string.Empty)));

            IEnumerable<CourtDocInfo> downloadedDocs = downloader.DownloadDocs(procedure.CaseNo, docs, downloadSettings.SaveDirectory);
            // Select is deferred, so ManprocId is assigned only when the sequence is enumerated,
            // that is during SaveCourtDocsToDB's processing or the ToList after it, and never
            // earlier.
            downloadedDocs = downloadedDocs.Select(doc =>
            {
                doc.ManprocId = procedure.ManProcID;
                return doc;
            });
            // Checked after downloading and before the database save; a cancel here leaves files
            // on disk that have no database records yet.
            CheckCancellationRequested();

            List<CourtDocInfo> savedDocs = downloader.SaveCourtDocsToDB(downloadedDocs, existingDocs, fileStorageRoot).ToList();
            SendMessage(string.Format("..сохранили {0} файл{1}.", savedDocs.Count, StringUtils.GetWordEnding(savedDocs.Count, "", "а", "ов")));
            SendMessage(false, string.Empty);
            SendMessage(false, string.Empty);
            return savedDocs;
        }

        /// <summary>
        /// Turns court-session messages from one page into calendar appointments for the procedure
        /// and saves those not yet present. showMessages false is used for the archive pass in
        /// LoadCaseBookData, whose caller prints its own summary.
        /// </summary>
        private IEnumerable<Appointment> DownloadCourtDates(DataTransferProcedureInfo procedure, CaseBookPageData pageData, bool showMessages = true)
        {
            if (showMessages)
            {
                SendMessage("Загружаем сведения о судебных заседаниях в раздел \"Планирование\"..");
            }

            // The appointments are attributed to the settings' user; if that user no longer
            // exists, an empty user with Guid.Empty is used instead of failing.
            UserDS userDs = UserBO.GetById(_settings.UserId);
            global::GARTARO.Domain.User user;
            if (userDs.User.Count > 0)
            {
                user = new global::GARTARO.Domain.User
                {
                    Id = userDs.User[0].user_id,
                    Login = userDs.User[0].login,
                    FullName = userDs.User[0].fullname
                };
            }
            else
            {
                user = new global::GARTARO.Domain.User
                {
                    Id = Guid.Empty,
                    Login = string.Empty,
                    FullName = string.Empty
                };
            }

            List<CaseBookInfo> caseBookItems = pageData.Items.ToList();
            List<CourtMessageInfo> courtMessages = CalendarWorker.GetCourtMessageInfos(caseBookItems).ToList();
            // Only existing appointments of types 19 and 20 take part in the comparison, so
            // appointments of other types never block a new one.
            List<Appointment> existingAppointments = AppointmentBO.DSToList(AppointmentBO.GetAppoinmentsByManProcID(procedure.ManProcID))
                .Where(appointment => appointment.Type == 20 || appointment.Type == 19)
                .ToList();
            List<Appointment> availableAppointments = CalendarWorker.GetAvailableAppointments(courtMessages, existingAppointments, procedure, user);
            List<Appointment> savedAppointments = CalendarWorker.SaveAppointmentsToDB(availableAppointments).ToList();

            if (showMessages)
            {
                SendMessage(string.Format("..успешно загрузили сведения о {0} судебн{1} заседани{2}.", savedAppointments.Count,
                    StringUtils.GetWordEnding(savedAppointments.Count, "ом", "ых", "ых"),
                    StringUtils.GetWordEnding(savedAppointments.Count, "и", "ях", "ях")));
                SendMessage(false, string.Empty);
                SendMessage(false, string.Empty);
            }
            return savedAppointments;
        }

        /// <summary>
        /// Loads draft creditor claims for a procedure, links claims already stored to their court
        /// documents, saves the new ones and marks the court documents that now have claims.
        /// Returns the newly saved claims; a 404 or another repository error leaves the list empty,
        /// while unexpected errors return an empty list straight away.
        /// </summary>
        private IEnumerable<CourtCreditorClaim> DownloadCreditorClaims(DataTransferProcedureInfo procedure, string fileStorageRoot)
        {
            List<CourtCreditorClaim> claims = new List<CourtCreditorClaim>();
            CourtCreditorClaimsDownloader claimsDownloader = CreditorClaimsDownloader;
            CaseDocumentsDownloader docsDownloader = CaseBookDocumentsDownloader;
            DownloadSettings downloadSettings = procedure.DownloadSettings;
            // Set when the repository has no claims (404) and the case number also fails
            // IsValidCaseNumber; the warning is shown to the user only after the summary line.
            bool isCaseNoSuspicious = false;

            try
            {
                CheckCancellationRequested();
                SendMessage("Загружаем черновики требований..");
                claims = claimsDownloader.GetAvailableClaims(downloadSettings);
            }
            catch (DataTransferCancelledException)
            {
                throw;
            }
            catch (CaseBookException e)
            {
                // 404 counts as "no claims", not as an error; the case number is checked because a
                // mistyped number produces the same answer.
                if (e.Code == HttpStatusCode.NotFound)
                {
                    logger.ErrorFormat("Черновики требований отсутствуют на GalteNor (404). Процедура: '{0}, {1}', Номер дела: '{2}'.",
                        procedure.DebtorInfo.ShortName, procedure.ProcType, procedure.CaseNo);
                    claims = new List<CourtCreditorClaim>();
                    if (!IsValidCaseNumber(procedure.CaseNo))
                    {
                        logger.WarnFormat("Проверьте правильно ли задан номер процедуры на форме свойств процедуры. Номер процедуры: '{0}'.", procedure.CaseNo);
                        isCaseNoSuspicious = true;
                    }
                }
                else
                {
                    logger.Error("Непредвиденная ошибка при загрузке требований", e);
                    SendError(string.Format("{0}, {1} ({2})  - ", procedure.DebtorInfo.FullName, procedure.ProcType, procedure.CaseNo));
                    string reason = "Сервис GalteNor недоступен из-за временных технических работ";
                    SendError(string.Format("Возникла проблема при загрузке черновиков требований, по причине: {0}", reason));
                }
            }
            catch (Exception e)
            {
                SendError(string.Format("{0}, {1} ({2})  - ", procedure.DebtorInfo.FullName, procedure.ProcType, procedure.CaseNo));
                logger.Error("Непредвиденная ошибка при загрузке черновиков требований", e);
                SendError(string.Format("Возникла проблема при загрузке черновиков требований, по причине: '{0}'.", e.Message));
                return new List<CourtCreditorClaim>();
            }

            // ToList runs the Select right away, so every claim carries the procedure ID before
            // the comparisons below.
            claims = claims.Select(claim =>
            {
                claim.ManProcId = procedure.ManProcID;
                return claim;
            }).ToList();

            // Stored documents with IncludeType 1 and a known repository document ID are the only
            // ones claims can be matched against.
            List<CourtDocInfo> includeDocs = GetAllDocs(procedure.ManProcID)
                .Where(doc => doc.IncludeType == 1 && doc.CaseBookDocId != Guid.Empty)
                .ToList();
            // Distinct IDs of documents whose claims were already saved. GroupBy and First remove
            // repeated IDs, which would make ToDictionary throw; the dictionary only serves as a
            // fast lookup.
            IDictionary<Guid, Guid> savedClaimsDocIds = includeDocs
                .Where(doc => doc.IsClaimsSaved)
                .Select(doc => doc.CaseBookDocId)
                .GroupBy(id => id)
                .Select(group => group.First())
                .ToDictionary(id => id, id => id);
            // Claims coming from a document whose claims were already saved are dropped, so
            // rerunning the exchange does not save them again.
            claims = claims.Where(claim => !savedClaimsDocIds.ContainsKey(claim.CasebookDocId)).ToList();

            List<CourtCreditorClaim> existingClaims = GetAllCreditorClaims(procedure.ManProcID);
            List<CourtCreditorClaim> claimsToUpdate = new List<CourtCreditorClaim>();
            // Fills claimsToUpdate with stored claims that should receive a repository document
            // ID, matching them against the incoming claims.
            claimsDownloader.FillClaimsListToUpdateCaseBookId(claims, existingClaims, claimsToUpdate);
            // A linking failure is only logged, so the new claims are still saved below.
            try
            {
                claimsDownloader.UpdateExistClaimsCaseBookId(claimsToUpdate);
                ReportLinkedClaims(claimsToUpdate);
            }
            catch (Exception e)
            {
                string errorMessage = string.Format("Ошибка при связывании идентификатора судебного акта и существующего требования: {0}", e.Message);
                logger.Error(errorMessage, e);
            }

            List<CourtCreditorClaim> savedClaims = claimsDownloader.SaveCreditorClaims(claims);

            // Documents that still have no saved claims are checked against the claims just saved;
            // those that match get IsClaimsSaved set so the next run skips them.
            List<CourtDocInfo> docsWithoutClaims = includeDocs.Where(doc => doc.IncludeType == 1 && !doc.IsClaimsSaved).ToList();
            docsWithoutClaims = claimsDownloader.GetCourtDocsByClaims(savedClaims, docsWithoutClaims);
            foreach (CourtDocInfo doc in docsWithoutClaims)
            {
                doc.IsClaimsSaved = true;
            }
            // Stored documents are read again here because the linking and claim saving above may
            // have changed them since includeDocs was loaded.
            List<CourtDocInfo> allDocs = GetAllDocs(procedure.ManProcID);
            docsDownloader.SaveCourtDocsToDB(docsWithoutClaims, allDocs, fileStorageRoot);

            SendMessage(GetClaimsLoadedMessage(savedClaims.Count, claimsToUpdate.Count));
            if (isCaseNoSuspicious)
            {
                SendError("Проверьте правильно ли задан номер процедуры на форме свойств процедуры.");
                SendError(string.Format("Номер процедуры: '{0}'.", procedure.CaseNo));
            }
            SendMessage(false, string.Empty);
            SendMessage(false, string.Empty);
            return savedClaims;
        }

        /// <summary>
        /// The pattern needs a Cyrillic А, one to three digits, an optional Cyrillic П, a hyphen,
        /// four to six digits, a slash and four digits. For example "А40-12345/" plus four digits
        /// matches, while a Latin A, spaces or a missing slash fail. Regex.IsMatch throws on a null
        /// case number.
        /// </summary>
        private bool IsValidCaseNumber(string caseNo)
        {
            string pattern = "^А\\d{1,3}П?\\-\\d{4,6}\\/\\d{4}$";
            return Regex.IsMatch(caseNo, pattern);
        }

        /// <summary>
        /// Prints one line per stored claim that was linked to a court document: creditor, amount,
        /// queue and, for queue 3, its part. Prints nothing for an empty list.
        /// </summary>
        private void ReportLinkedClaims(List<CourtCreditorClaim> linkedClaims)
        {
            if (linkedClaims.Count > 0)
            {
                SendMessage("Привязываем судебные акты к существующим требованиям..");
                foreach (CourtCreditorClaim claim in linkedClaims)
                {
                    StringBuilder claimBuilder = new StringBuilder();
                    string creditorName = claim.CreditorShortName;
                    // Without a stored short name, one is derived from the full creditor name; if
                    // both are empty, the line shows an empty creditor.
                    if (string.IsNullOrEmpty(creditorName) && !string.IsNullOrEmpty(claim.CreditorName))
                    {
                        creditorName = StringUtils.GetOrganizationShortName(claim.CreditorName);
                    }
                    claimBuilder.AppendFormat("> кредитор: {0}", creditorName);

                    IFormatProvider formatProvider = CultureInfo.InvariantCulture;
                    // The amount is formatted with invariant culture and then has its separators
                    // swapped: 1234567.5 becomes "1,234,567.50", then "1 234 567.50", then "1 234
                    // 567,50 р.".
                    string claimSum = claim.ClaimSum.ToString("N2", formatProvider).Replace(",", " ").Replace(".", ",");
                    claimSum += " р.";
                    claimBuilder.AppendFormat(", сумма: {0}", claimSum);
                    claimBuilder.AppendFormat(", очередь: {0}", claim.QueueNumber);
                    // Only queue 3 has parts, and only parts 1–4 are named; Part is one-based, so
                    // part 2 picks index 1, "не обеспеченные залогом". Other values print the
                    // queue number alone.
                    if (claim.QueueNumber == 3 && claim.Part >= 1 && claim.Part <= 4)
                    {
                        string[] partNames = new string[] { "обеспеченные залогом", "не обеспеченные залогом", "мораторные проценты", "штрафные санкции" };
                        claimBuilder.AppendFormat(" ({0})", partNames[claim.Part - 1]);
                    }
                    SendMessage(claimBuilder.ToString());
                }
                SendMessage("..закончили привязывать судебные акты к существующим требованиям");
            }
        }

        /// <summary>
        /// Builds the claims summary. StringUtils.GetWordEnding picks one of three given endings
        /// from the count, so the Russian words agree with the number; the linking clause appears
        /// only when at least one claim was linked.
        /// </summary>
        private string GetClaimsLoadedMessage(int savedClaimsCount, int linkedClaimsCount)
        {
            StringBuilder messageBuilder = new StringBuilder();
            messageBuilder.AppendFormat("..успешно загрузили {0} черновик{1} требовани{2}", savedClaimsCount,
                StringUtils.GetWordEnding(savedClaimsCount, "", "а", "ов"),
                StringUtils.GetWordEnding(savedClaimsCount, "я", "й", "й"));
            if (linkedClaimsCount > 0)
            {
                messageBuilder.AppendFormat(" и связали {0} требовани{1} с судебным{2} акт{3}", linkedClaimsCount,
                    StringUtils.GetWordEnding(linkedClaimsCount, "е", "я", "й"),
                    StringUtils.GetWordEnding(linkedClaimsCount, "", "и", "и"),
                    StringUtils.GetWordEnding(linkedClaimsCount, "ом", "ами", "ами"));
            }
            messageBuilder.Append(".");
            return messageBuilder.ToString();
        }

        /// <summary>
        /// Start date for incremental court loading: the earlier of the latest stored repository
        /// document date and the latest stored repository appointment date. If either is missing,
        /// null is returned and the whole list is loaded.
        /// </summary>
        private DateTime? GetCourtDataStartDate(DataTransferProcedureInfo procedure)
        {
            DateTime? docsMaxDate = CourtDocumentsBO.GetCaseBookCourtDocMaxDateByManProcId(procedure.ManProcID);
            DateTime? appointmentsMaxDate = AppointmentBO.GetCaseBookAppointmentMaxDate(procedure.ManProcID);
            if (!docsMaxDate.HasValue || !appointmentsMaxDate.HasValue)
                return null;
            // Taking the earlier date means both documents and appointments are reloaded from a
            // point neither of them has passed.
            return docsMaxDate.Value < appointmentsMaxDate.Value ? docsMaxDate.Value : appointmentsMaxDate.Value;
        }

        /// <summary>
        /// EFRSB stage: loads new messages for the debtors of every procedure that has a name and
        /// an identifier, in batches of EFRSB_PROCEDURES_DEBTORS, and adds the returned counts to
        /// _downloadedEfrsbMessagesCount. Loader events are turned into log lines, and all handlers
        /// are detached in the finally block even when loading throws.
        /// </summary>
        public void LoadNewEfrsbMessage()
        {
            FedresursMessageLoader loader = null;
            try
            {
                loader = new FedresursMessageLoader(DB.g_Connection);
                loader.StartLoadMessagesByDebtors += EfrsbLoader_StartLoadMessagesByDebtors;
                loader.StartLoadMessages += EfrsbLoader_StartLoadMessages;
                loader.FinishedLoadMessages += EfrsbLoader_FinishedLoadMessages;
                loader.SavedMessages += EfrsbLoader_SavedMessages;
                loader.FinishedLoadMessagesByDebtors += EfrsbLoader_FinishedLoadMessagesByDebtors;
                loader.FailedLoadMessages += EfrsbLoader_FailedLoadMessages;
                loader.UnexpectedError += EfrsbLoader_Error;
                loader.FailedDebtorDataLoad += EfrsbLoader_Error;
                loader.FailedMessagesSave += EfrsbLoader_Error;

                // The loader is given at most this many debtor IDs per call.
                int portionSize = EFRSB_PROCEDURES_DEBTORS;
                List<Guid> debtorIds = new List<Guid>();
                List<DataTransferProcedureInfo> proceduresToLoad = new List<DataTransferProcedureInfo>();
                bool skipHeaderShown = false;

                foreach (var procedure in _procedureList)
                {
                    // Names are trimmed with null propagation, so a null or whitespace-only name
                    // counts as empty.
                    string shortName = procedure.DebtorInfo.ShortName?.Trim();
                    string fullName = procedure.DebtorInfo.FullName?.Trim();
                    if (string.IsNullOrEmpty(shortName) && string.IsNullOrEmpty(fullName))
                    {
                        // The "will be skipped for" header is printed once, before the first
                        // skipped procedure, and only if some procedure is skipped.
                        if (!skipHeaderShown)
                        {
                            SendMessage("Загрузка сообщений ЕФРСБ будет пропущена для:");
                            skipHeaderShown = true;
                        }
                        SendMessage("  > процедура № \"{0}\" — заполните ФИО или название организации должника.", procedure.CaseNo);
                    }
                    else
                    {
                        string inn = procedure.DebtorInfo.INN;
                        string ogrn = procedure.DebtorInfo.OGRN;
                        string snils = procedure.DebtorInfo.SNILS;
                        // A debtor needs at least one of INN, OGRN or SNILS; without any, the
                        // procedure is listed as skipped and left out of the load.
                        if (string.IsNullOrEmpty(inn) && string.IsNullOrEmpty(ogrn) && string.IsNullOrEmpty(snils))
                        {
                            if (!skipHeaderShown)
                            {
                                SendMessage("Загрузка сообщений ЕФРСБ будет пропущена для:");
                                skipHeaderShown = true;
                            }
                            SendMessage("  > процедура \"{0}\", {1} — заполните ИНН, ОГРН или СНИЛС.", shortName ?? fullName, procedure.ProcType);
                        }
                        else
                        {
                            proceduresToLoad.Add(procedure);
                        }
                    }
                }

                // IDs are collected and sent every time the batch fills. For example, 250 eligible
                // procedures give calls with 100 and 100 IDs in the loop and one with 50 after it.
                // Procedures of the same debtor add that ID once each.
                foreach (var procedure in proceduresToLoad)
                {
                    debtorIds.Add(procedure.DebtorInfo.ID);
                    if (debtorIds.Count == portionSize)
                    {
                        _downloadedEfrsbMessagesCount += loader.LoadMessages(debtorIds, _settings.ManagerId, _settings.Token);
                        debtorIds.Clear();
                    }
                }

                // Sends the remainder; with no eligible procedures no call is made.
                if (debtorIds.Count > 0)
                {
                    _downloadedEfrsbMessagesCount += loader.LoadMessages(debtorIds, _settings.ManagerId, _settings.Token);
                }
            }
            finally
            {
                if (loader != null)
                {
                    loader.StartLoadMessagesByDebtors -= EfrsbLoader_StartLoadMessagesByDebtors;
                    loader.StartLoadMessages -= EfrsbLoader_StartLoadMessages;
                    loader.FinishedLoadMessages -= EfrsbLoader_FinishedLoadMessages;
                    loader.SavedMessages -= EfrsbLoader_SavedMessages;
                    loader.FinishedLoadMessagesByDebtors -= EfrsbLoader_FinishedLoadMessagesByDebtors;
                    loader.FailedLoadMessages -= EfrsbLoader_FailedLoadMessages;
                    loader.UnexpectedError -= EfrsbLoader_Error;
                    loader.FailedDebtorDataLoad -= EfrsbLoader_Error;
                    loader.FailedMessagesSave -= EfrsbLoader_Error;
                }
            }
        }

        private void EfrsbLoader_StartLoadMessagesByDebtors(int debtorsCount)
        {
            SendMessage("Загрузка и сохранение объявлений ЕФРСБ по должникам (количество должников {0})..", debtorsCount);
        }

        private void EfrsbLoader_StartLoadMessages(int messagesCount)
        {
            SendMessage("  Загрузка объявлений (количество объявлений {0})..", messagesCount);
        }

        private void EfrsbLoader_FinishedLoadMessages()
        {
            SendMessage("  ..Объявления успешно загружены");
        }

        private void EfrsbLoader_SavedMessages(int savedCount, string debtorName)
        {
            // GetWordEnding adjusts the word "объявление" to savedCount.
            SendMessage("  Сохранено {0} объявлен{1} ЕФРСБ по должнику \"{2}\".", savedCount, StringUtils.GetWordEnding(savedCount, "ие", "ия", "ий"), debtorName);
        }

        private void EfrsbLoader_FinishedLoadMessagesByDebtors()
        {
            SendMessage("..Загрузка объявлений ЕФРСБ по должникам успешно завершена.");
        }

        /// <summary>
        /// A failed message download is shown as a possible temporary outage of the message
        /// service, with a hint to retry later; the exception itself is not logged here.
        /// </summary>
        private void EfrsbLoader_FailedLoadMessages(Exception error)
        {
            StringBuilder errorBuilder = new StringBuilder();
            errorBuilder.Append("..Произошла ошибка при получении объявлений с информационной системы mimelio.ru, ");
            errorBuilder.Append("возможно сервис недоступен из-за технических работ. ");
            errorBuilder.Append("Попробуйте провести обмен данными позже.");
            SendError(errorBuilder.ToString());
        }

        /// <summary>
        /// Shared handler for unexpected, debtor-data and save failures; all three show the same
        /// support message and the exception is not logged here.
        /// </summary>
        private void EfrsbLoader_Error(Exception error)
        {
            SendError("Произошла ошибка при загрузке объявлений ЕФРСБ, обратитесь в тех. поддержку.");
        }

        /// <summary>
        /// Creates planning tasks from EFRSB messages for every procedure. On cancel it returns
        /// instead of throwing, so the run ends through OnPublishDoWork's final _cancelStart check.
        /// </summary>
        private void CreateEfrsbAppointments()
        {
            foreach (var procedure in _procedureList)
            {
                if (_cancelStart) return;
                AddEfrsbAppointments(procedure);
            }
        }

        /// <summary>
        /// Adds trade and meeting tasks for one procedure and lists them. Any failure is logged and
        /// shown, and the loop in CreateEfrsbAppointments goes on with the next procedure.
        /// </summary>
        private void AddEfrsbAppointments(DataTransferProcedureInfo procedure)
        {
            try
            {
                Guid manProcId = procedure.ManProcID;
                SendMessage("Добавляем задачи в разделе \"Планирование\" по объявлениям ЕФРСБ");
                SendMessage("для должника \"{0}\"..", procedure.DebtorInfo.ShortName);
                // Both calls run against the same procedure and debtor; their results are combined
                // only for the count and the listing.
                List<Appointment> tradeAppointments = ElrolorAppointmentsBO.AddTradeAppointments(manProcId, procedure.DebtorInfo.ID);
                List<Appointment> meetingAppointments = ElrolorAppointmentsBO.AddMeetingAppointments(manProcId, procedure.DebtorInfo.ID);
                int addedCount = tradeAppointments.Count + meetingAppointments.Count;
                if (addedCount > 0)
                {
                    foreach (Appointment appointment in tradeAppointments.Concat(meetingAppointments))
                    {
                        SendMessage("  > {0} {1}", appointment.ShortDescription, appointment.AppointmentDate.ToString("dd.MM.yyyy"));
                    }
                    SendMessage("..задачи успешно добавлены в раздел планирование.");
                }
                else
                {
                    SendMessage("..нет объявлений ЕФРСБ для создания задач.");
                }
            }
            catch (Exception e)
            {
                logger.Error("Обмен данных: Произошла ошибка при создании задач по сообщениям ЕФРСБ в разделе планирование", e);
                SendError("Произошла ошибка при создании задач по сообщениям ЕФРСБ в разделе планирование.");
            }
        }

        /// <summary>
        /// Records expenses for EFRSB messages per procedure, after checking that the accounts
        /// needed to pay them exist. procedureCounter numbers the messages and is raised on every
        /// path, including skips and errors, so numbering stays aligned with the procedure list.
        /// </summary>
        private void AddEfrsbOutcomes()
        {
            int procedureCounter = 1;
            foreach (var procedure in _procedureList)
            {
                CheckCancellationRequested();
                SendMessage(string.Format("{0}) Добавляем расходы по объявлениям ЕФРСБ для {1} \"{2}\"..", procedureCounter, procedure.ProcType, procedure.DebtorInfo.ShortName));
                try
                {
                    // When the debtor pays, the procedure needs the account group with
                    // account_group 1, at least one debtor account, and one debtor account of type
                    // 1; otherwise it needs the group with account_group 0. The first missing item
                    // ends the checks with a message.
                    if (procedure.IsDeptorPayer)
                    {
                        if (!HasDebtorFundsAccountGroup(procedure.ManProcID))
                        {
                            SendMessage(string.Format("..Поскольку учётная группа \"Средства должника\" отсутствует, расходы по объявлениям ЕФРСБ для {1} \"{2}\" добавлены не будут", procedureCounter, procedure.ProcType, procedure.DebtorInfo.ShortName));
                            procedureCounter++;
                            continue;
                        }
                        if (!HasDebtorAccounts(procedure.DebtorInfo.ID))
                        {
                            SendMessage(string.Format("..Поскольку не зарегистрирован ни один счет должника, расходы по объявлениям ЕФРСБ для {1} \"{2}\" добавлены не будут", procedureCounter, procedure.ProcType, procedure.DebtorInfo.ShortName));
                            procedureCounter++;
                            continue;
                        }
                        if (!HasDebtorMainAccount(procedure.DebtorInfo.ID))
                        {
                            SendMessage(string.Format("..Поскольку ни один из счетов должника не назначен основным, расходы по объявлениям ЕФРСБ для {1} \"{2}\" добавлены не будут", procedureCounter, procedure.ProcType, procedure.DebtorInfo.ShortName));
                            procedureCounter++;
                            continue;
                        }
                    }
                    else
                    {
                        if (!HasOwnFundsAccountGroup(procedure.ManProcID))
                        {
                            SendMessage(string.Format("..Поскольку учётная группа \"Собственные средства АУ\" отсутствует, расходы по объявлениям ЕФРСБ для {1} \"{2}\" добавлены не будут", procedureCounter, procedure.ProcType, procedure.DebtorInfo.ShortName));
                            procedureCounter++;
                            continue;
                        }
                    }
                }
                catch (Exception e)
                {
                    SendError("Произошла ошибка во время подготовки к добавлению расходов по объявлениям ЕФРСБ");
                    logger.Error("Произошла ошибка во время подготовки к добавлению расходов по объявлениям ЕФРСБ", e);
                    procedureCounter++;
                    continue;
                }

                // A new business object is created per procedure and its events are attached only
                // for this call; the finally block detaches them and raises the counter even when
                // adding fails.
                ElrolorOutcomesBO outcomesBO = new ElrolorOutcomesBO();
                try
                {
                    outcomesBO.AddedOutcome += ElrolorOutcomes_AddedOutcome;
                    outcomesBO.SkippedDublicateOutcome += ElrolorOutcomes_SkippedDublicateOutcome;
                    outcomesBO.AddOutcomesOnElrolorMessages(procedure.ManProcID, procedure.IsDeptorPayer, _settings.UserId, _settings.IsConfirmedOutcomes);
                    SendMessage(string.Format("..Закончили добавление расходов по объявлениям ЕФРСБ для {0} \"{1}\"", procedure.ProcType, procedure.DebtorInfo.ShortName));
                }
                catch (Exception e)
                {
                    SendError("Произошла ошибка во время добавления расходов по объявлениям ЕФРСБ");
                    logger.Error("Произошла ошибка во время добавления расходов по объявлениям ЕФРСБ", e);
                }
                finally
                {
                    outcomesBO.AddedOutcome -= ElrolorOutcomes_AddedOutcome;
                    outcomesBO.SkippedDublicateOutcome -= ElrolorOutcomes_SkippedDublicateOutcome;
                    procedureCounter++;
                }
            }
        }

        private void ElrolorOutcomes_AddedOutcome(object sender, OutcomeAddedEventArgs e)
        {
            SendMessage(string.Format("> расход от {0} на сумму {1} руб.", e.PaymentDate.ToString("dd.MM.yyyy"), e.Sum));
            // Counts every added expense for the run summary in GetDescription.
            _outcomesCount++;
        }

        private void ElrolorOutcomes_SkippedDublicateOutcome(FedresursMsgNumberAccountTransactionInfo info)
        {
            SendMessage(string.Format("> пропущен расход по объявлению №{0}, поскольку такой уже зарегистрирован по должнику {1}", info.FedresursMessageNum, info.DebtorName));
        }

        /// <summary>
        /// True if any account of the procedure has account_group 0; rows with a null group are
        /// ignored. An empty account list gives false.
        /// </summary>
        private bool HasOwnFundsAccountGroup(Guid manProcId)
        {
            AccountDS accountDs = AccountBO.GetAll(manProcId);
            AccountDS.AccountRow foundRow = null;
            foreach (AccountDS.AccountRow row in accountDs.Account)
            {
                if (!row.Isaccount_groupNull())
                {
                    if (row.account_group == 0)
                    {
                        foundRow = row;
                        break;
                    }
                }
            }
            return foundRow != null;
        }

        /// <summary>
        /// Same scan as HasOwnFundsAccountGroup, looking for account_group 1.
        /// </summary>
        private bool HasDebtorFundsAccountGroup(Guid manProcId)
        {
            AccountDS accountDs = AccountBO.GetAll(manProcId);
            AccountDS.AccountRow foundRow = null;
            foreach (AccountDS.AccountRow row in accountDs.Account)
            {
                if (!row.Isaccount_groupNull())
                {
                    if (row.account_group == 1)
                    {
                        foundRow = row;
                        break;
                    }
                }
            }
            return foundRow != null;
        }

        /// <summary>
        /// Any stored account for the debtor counts, whatever its type.
        /// </summary>
        private bool HasDebtorAccounts(Guid debtorId)
        {
            DeptorAccountDS accountDs = DeptorAccountBO.GetByDeptorId(debtorId);
            return accountDs.DeptorAccount.Count > 0;
        }

        /// <summary>
        /// Looks only for debtor accounts of type 1.
        /// </summary>
        private bool HasDebtorMainAccount(Guid debtorId)
        {
            DeptorAccountDS accountDs = DeptorAccountBO.GetByDeptorIdAndAccountType(debtorId, 1);
            return accountDs.DeptorAccount.Count > 0;
        }

        /// <summary>
        /// Court-data stage. For each procedure with a data-mart flag it loads the repository's
        /// document pages, saves documents, court dates and claims, and stores the items and dates
        /// on the procedure. A load failure skips only that procedure; cancellation goes out to
        /// OnPublishDoWork.
        /// </summary>
        private void LoadCaseBookData()
        {
            List<DataTransferProcedureInfo> procedures = _procedureList
                .Where(p => p.AllowSendRegistryToDatamart || p.AllowSendReportToDatamart || p.AllowSendKmToDatamart || p.AllowSendRttToDatamart)
                .ToList();
            // Every procedure's DownloadSettings.ShouldDownloadClaims comes from the same
            // _settings value, so checking the first procedure is enough to show the notice once.
            if (procedures.Count > 0 && !procedures[0].DownloadSettings.ShouldDownloadClaims)
            {
                SendMessage("Поскольку пункт \"Сохранять черновики требований\" не был выбран, найденная информация по новым черновикам требований сохранена не будет.");
            }

            for (int i = 0; i < procedures.Count; i++)
            {
                CheckCancellationRequested();
                DataTransferProcedureInfo procedure = procedures[i];
                SendMessage(string.Format("{0}) Обновляем судебные акты для", i + 1));
                // Indent as wide as the number prefix: "1) " gives three spaces and "10) " four,
                // so the second line lines up under the first.
                string indent = new StringBuilder().Append(' ', string.Format("{0}) ", i + 1).Length).ToString();
                SendMessage(string.Format("{0}{1} \"{2}\":\r\n\r\n", indent, procedure.ProcType, procedure.DebtorInfo.FullName));

                // Court data is loaded only if the procedure allows the exchange and its upload
                // succeeded in this run; the else branch below tells the user which of the two was
                // missing.
                if (procedure.AllowCTB && procedure.ExportedToDataMart)
                {
                    try
                    {
                        // A failed card lookup is only logged; the document pages below are still
                        // requested by case number.
                        procedure.CaseBookProcedureId = CaseBookApi.GetCaseCardId(procedure.CaseNo);
                    }
                    catch (Exception e)
                    {
                        logger.Error("Обмен данных: Произошла ошибка при получении идентификатора процедуры с GalteNor. Возможно процедура отсутствует на GalteNor.", e);
                    }

                    List<CourtDocInfo> courtDocs = new List<CourtDocInfo>();
                    List<Appointment> courtDates = new List<Appointment>();
                    List<CaseBookInfo> caseBookItems = new List<CaseBookInfo>();
                    DateTime? startDate = null;
                    try
                    {
                        // If the start date cannot be computed, it stays null and the full list is
                        // requested.
                        startDate = GetCourtDataStartDate(procedure);
                    }
                    catch (Exception e)
                    {
                        logger.Error("Ошибка при вычислении даты начала загрузки перечня судебных актов", e);
                    }

                    try
                    {
                        CaseBookPageData firstPage = LoadCaseBookPage(procedure.CaseNo, 1, startDate);
                        // Page 1 is requested first only to learn PagesCount, and a count below 1
                        // is treated as 1. The loop below requests page 1 again.
                        int pagesCount = firstPage.PagesCount >= 1 ? firstPage.PagesCount : 1;
                        int pageCounter = 1;
                        // Pages are requested from the last to the first, while pageCounter
                        // numbers them upwards in the messages: with 3 pages the requests go 3, 2,
                        // 1 and the messages say 1, 2, 3.
                        for (int pageNumber = pagesCount; pageNumber >= 1; pageNumber--)
                        {
                            CheckCancellationRequested();
                            SendMessage(string.Format("Загружаем {0} страницу перечня судебных актов с Bankro.TECH..", pageCounter));
                            CaseBookPageData pageData = LoadCaseBookPage(procedure.CaseNo, pageNumber, startDate);
                            caseBookItems.AddRange(pageData.Items);

                            List<CourtDocInfo> pageDocs = DownloadCourtDocuments(procedure, pageData).ToList();
                            courtDocs.AddRange(pageDocs);
                            _downloadedCourtDocsCount += pageDocs.Count;

                            if (_settings.GetCourtDates)
                            {
                                List<Appointment> pageDates = DownloadCourtDates(procedure, pageData, true).ToList();
                                courtDates.AddRange(pageDates);
                                _downloadedCourtDatesCount += pageDates.Count;
                            }
                            pageCounter++;
                        }
                        // The procedure keeps a reference to this same list, so the archive items
                        // appended later also show up in procedure.CaseBookInfo.
                        procedure.CaseBookInfo = caseBookItems;
                    }
                    catch (DataTransferCancelledException)
                    {
                        throw;
                    }
                    catch (Exception e)
                    {
                        logger.Error("Ошибка во время загрузке данных по процедуре", e);
                        SendError(string.Format("{0}, {1} ({2}) - ", procedure.DebtorInfo.FullName, procedure.ProcType, procedure.CaseNo));
                        SendError("Возникла проблема при загрузке перечня судебных актов, по причине:");
                        SendError(string.Format("\"{0}\".", e.Message));
                        SendError("Возможно перезапуск обмена данными решит эту проблему.");
                        continue;
                    }

                    CheckCancellationRequested();
                    List<CourtCreditorClaim> claims = new List<CourtCreditorClaim>();
                    // Claim files go under the file-storage root given by
                    // Settings.Instance.AFMRoot.
                    if (_settings.ShouldSaveClaims)
                    {
                        claims = DownloadCreditorClaims(procedure, Settings.Instance.AFMRoot).ToList();
                        _downloadedClaimsCount += claims.Count;
                    }

                    CheckCancellationRequested();
                    if (_settings.GetCourtDates)
                    {
                        SendMessage("Проверяем архив дат судебных заседаний..");
                        try
                        {
                            // Archive pass: page 1 is fetched again without a start date to add
                            // court dates that the incremental load can miss. Its failure is only
                            // logged.
                            CaseBookPageData archivePage = LoadCaseBookPage(procedure.CaseNo, 1, null);
                            List<Appointment> archiveDates = DownloadCourtDates(procedure, archivePage, false).ToList();
                            SendMessage(string.Format("Найдено {0} судебн{1} заседан{2}.", archiveDates.Count,
                                StringUtils.GetWordEnding(archiveDates.Count, "ое", "ых", "ых"),
                                StringUtils.GetWordEnding(archiveDates.Count, "ие", "ия", "ий")));
                            courtDates.AddRange(archiveDates);
                            caseBookItems.AddRange(archivePage.Items);
                            _downloadedCourtDatesCount += archiveDates.Count;
                        }
                        catch (Exception e)
                        {
                            logger.Error("Обмен данными: Не удалось загрузить первую страницу судебных актов, во время проверки пропущенных дат судебных заседаний", e);
                        }
                    }

                    SendMessage("Закончили обновление судебных актов для");
                    SendMessage(string.Format("{0} \"{1}\".", procedure.ProcType, procedure.DebtorInfo.FullName));
                    // Dates from the paged pass and the archive pass can repeat; only the first
                    // appointment per RefID is kept for the count and for procedure.CourtDates.
                    courtDates = courtDates.GroupBy(appointment => appointment.RefID).Select(group => group.First()).ToList();
                    SendMessage(string.Format("Загружено: судебных актов - {0}, дат судебных заседаний - {1}, черновиков требований - {2}.", courtDocs.Count, courtDates.Count, claims.Count));
                    procedure.CourtDates = courtDates;
                }
                else
                {
                    // Explains why nothing was loaded: either this run's upload did not succeed,
                    // or the exchange is not allowed for the procedure.
                    if (procedure.AllowCTB && !procedure.ExportedToDataMart)
                    {
                        SendMessage("Поскольку отправка данных по данной процедуре не состоялась, получение данных в соответствии с офертой НЕ производится!");
                    }
                    else
                    {
                        SendMessage("Поскольку пользователь не дал разрешение на обмен данных по данной процедуре, получение данных в соответствии с офертой НЕ производится!");
                    }
                }
                SendMessage("..Закончили обновление судебных актов для");
                SendMessage(string.Format("{0} \"{1}\".", procedure.ProcType, procedure.DebtorInfo.FullName));
            }
        }

        /// <summary>
        /// Syncs the user's Google Calendar if an account is linked, reporting events through this
        /// class's handlers. Cancellation can be thrown from inside the download and sending start
        /// events.
        /// </summary>
        private void SyncGoogleCalendar()
        {
            GoogleCalendarSync calendarSync = null;
            try
            {
                calendarSync = new GoogleCalendarSync(_settings.UserId);
                // Without a linked account the method returns before attaching handlers; the
                // finally block still runs, and removing handlers that were never attached has no
                // effect.
                if (!calendarSync.IsAuthorized())
                {
                    SendMessage("Поскольку Google календарь не привязан синхронизация с Google календарём проводиться не будет");
                    return;
                }
                calendarSync.DownloadedFromGoogle += GoogleCalendar_DownloadedFromGoogle;
                calendarSync.SentToGoogle += ReportCalendarEvent;
                calendarSync.DownloadStarted += GoogleCalendar_DownloadStarted;
                calendarSync.DownloadEnded += GoogleCalendar_DownloadEnded;
                calendarSync.SendingStarted += GoogleCalendar_SendingStarted;
                calendarSync.SendingEnded += GoogleCalendar_SendingEnded;
                calendarSync.SentToGoogleFailed += GoogleCalendar_SentToGoogleFailed;
                calendarSync.UpdateStarted += GoogleCalendar_UpdateStarted;
                calendarSync.UpdateFinished += GoogleCalendar_UpdateFinished;
                calendarSync.UpdatedGoogleEvent += ReportCalendarEvent;
                // The argument false is passed as DoSync's only option.
                calendarSync.DoSync(false);
            }
            finally
            {
                if (calendarSync != null)
                {
                    calendarSync.DownloadedFromGoogle -= ReportCalendarEvent;
                    calendarSync.SentToGoogle -= ReportCalendarEvent;
                    calendarSync.DownloadStarted -= GoogleCalendar_DownloadStarted;
                    calendarSync.DownloadEnded -= GoogleCalendar_DownloadEnded;
                    calendarSync.SendingStarted -= GoogleCalendar_SendingStarted;
                    calendarSync.SendingEnded -= GoogleCalendar_SendingEnded;
                    calendarSync.SentToGoogleFailed -= GoogleCalendar_SentToGoogleFailed;
                    calendarSync.UpdateStarted -= GoogleCalendar_UpdateStarted;
                    calendarSync.UpdateFinished -= GoogleCalendar_UpdateFinished;
                    calendarSync.UpdatedGoogleEvent -= ReportCalendarEvent;
                }
            }
        }

        /// <summary>
        /// Only events downloaded from Google are counted for the run summary; sent and updated
        /// events are just listed.
        /// </summary>
        private void GoogleCalendar_DownloadedFromGoogle(Appointment appointment)
        {
            _downloadedCalendarEventsCount++;
            ReportCalendarEvent(appointment);
        }

        private void ReportCalendarEvent(Appointment appointment)
        {
            SendMessage(string.Format("> {0} - {1}", appointment.ShortDescription, appointment.AppointmentDate.ToString("dd.MM.yyyy HH:mm")));
        }

        private void GoogleCalendar_SentToGoogleFailed(Appointment appointment, Exception error)
        {
            SendError("Произошла ошибка при отправке мероприятия:");
            string appointmentDate = appointment.AppointmentDate.ToString("dd.MM.yyyy HH:mm");
            SendError(string.Format("{0} - {1}", appointment.ShortDescription, appointmentDate));
            SendError(string.Format("Причина: {0}", error.Message));
        }

        /// <summary>
        /// Checked when a phase starts, so a cancel throws from inside the event that DoSync
        /// raises.
        /// </summary>
        private void GoogleCalendar_DownloadStarted()
        {
            CheckCancellationRequested();
            SendMessage("Загружаем события из Google календаря..");
        }

        private void GoogleCalendar_DownloadEnded()
        {
            SendMessage("..закончили загрузку событий из Google календаря");
        }

        private void GoogleCalendar_SendingStarted()
        {
            CheckCancellationRequested();
            SendMessage("Отправляем события в Google календарь..");
        }

        private void GoogleCalendar_SendingEnded()
        {
            SendMessage("..закончили отправку событий в Google календарь");
        }

        private void GoogleCalendar_UpdateStarted()
        {
            SendMessage("Начало обновления событий Google календаря..");
        }

        private void GoogleCalendar_UpdateFinished()
        {
            SendMessage("..окончание обновления событий Google календаря");
        }

        /// <summary>
        /// Worker body. Runs the stages in order; each stage after the first two runs only if its
        /// setting is on and no cancel was requested. Roman stage numbers count only the stages
        /// that actually ran. The result goes to e.Result, or e.Cancel is set when cancelled, for
        /// OnPublishRunWorkerCompleted.
        /// </summary>
        private void OnPublishDoWork(object sender, DoWorkEventArgs e)
        {
            // Signalled first, so a CancelStart call that is waiting can go ahead as soon as the
            // worker is running.
            _sendEventThreadStarted.Set();
            DataTransferResult result = DataTransferResult.OK;
            // Procedures with any data-mart flag; with none, both the upload and the court-data
            // stages are skipped.
            int datamartProceduresCount = _procedureList.Count(p => p.AllowSendRegistryToDatamart || p.AllowSendReportToDatamart || p.AllowSendKmToDatamart || p.AllowSendRttToDatamart);
            string separator = "-------------------------------------------";
            int stageNumber = 1;
            SendMessage("Обновляем данные:");
            SendMessage(separator);
            try
            {
                SendMessage(string.Format("{0} Передаём данные на Витрину:", ToRomanNumber(stageNumber)));
                // Starts as true so that the court-data stage is not blocked by a login that was
                // never needed.
                bool datamartAuthSucceeded = true;
                if (datamartProceduresCount > 0)
                {
                    datamartAuthSucceeded = DataMartAuth();
                    if (!_cancelStart && datamartAuthSucceeded)
                    {
                        DataMartXMLProceduresPacking();
                        SendMessage("Закончили передачу данных на витрину.");
                    }
                }
                else
                {
                    SendMessage("...нет данных для отправки на витрину");
                    SendMessage("Закончили передачу данных на витрину.");
                }
                SendMessage(separator);
                stageNumber++;

                // The court stage runs only after a successful data-mart login; a failed login
                // skips it without printing its header. On cancel during login the separator and
                // stage number are not printed either.
                if (datamartProceduresCount > 0)
                {
                    if (datamartAuthSucceeded)
                    {
                        SendMessage(string.Format("{0} Получаем данные от Bankro.TECH:", ToRomanNumber(stageNumber)));
                        bool caseBookAuthSucceeded = CaseBookAuth();
                        if (!_cancelStart)
                        {
                            if (caseBookAuthSucceeded)
                            {
                                LoadCaseBookData();
                                SendMessage("Закончили получение данных от Bankro.TECH.");
                            }
                            SendMessage(separator);
                            stageNumber++;
                        }
                    }
                }

                // The remaining stages share one pattern: cancel flag, setting, header with the
                // current Roman number, the work, a closing line, a separator and the next number.
                if (!_cancelStart && _settings.ShouldSyncWithGoogleCalendar)
                {
                    SendMessage(string.Format("{0} Синхронизация с Google календарём:", ToRomanNumber(stageNumber)));
                    SyncGoogleCalendar();
                    SendMessage("Завершили синхронизацию с Google календарём.");
                    SendMessage(separator);
                    stageNumber++;
                }

                if (!_cancelStart && _settings.DownloadEfrsbMessage)
                {
                    SendMessage(string.Format("{0} Получение новых сообщений с сайта ЕФРСБ:", ToRomanNumber(stageNumber)));
                    LoadNewEfrsbMessage();
                    SendMessage("Завершили получение новых сообщений с сайта ЕФРСБ.");
                    SendMessage(separator);
                    stageNumber++;
                }

                // Uses the same setting as the previous stage, so message loading and task
                // creation always run together.
                if (!_cancelStart && _settings.DownloadEfrsbMessage)
                {
                    SendMessage(string.Format("{0} Создание задач по объявлениям ЕФРСБ в разделе планирование:", ToRomanNumber(stageNumber)));
                    CreateEfrsbAppointments();
                    SendMessage("Завершили создание задач по объявлениям ЕФРСБ в разделе планирование.");
                    SendMessage(separator);
                    stageNumber++;
                }

                if (!_cancelStart && _settings.AddElrolorOutcomes)
                {
                    SendMessage(string.Format("{0} Учёт расходов на объявления ЕФРСБ", ToRomanNumber(stageNumber)));
                    AddEfrsbOutcomes();
                    SendMessage("Завершили учёт расходов на объявления ЕФРСБ.");
                    SendMessage(separator);
                    stageNumber++;
                }

                if (!_cancelStart && _settings.AutomationEfrsbMessageInManagerProcedureProps)
                {
                    SendMessage(string.Format("{0} {1}", ToRomanNumber(stageNumber), "Проверка объявлений ЕФРСБ о введении процедуры"));
                    // The helpers get this class's cancel check and reporters as delegates, so
                    // their output reaches the same log and their cancel throws through here.
                    EfrsbMessagesAutomation.CheckProcedureIntroductionMessages(_procedureList, CheckCancellationRequested, SendMessage, SendError);
                    SendMessage("Завершили проверку объявлений ЕФРСБ о введении процедуры");
                    SendMessage(separator);
                    stageNumber++;
                }

                if (!_cancelStart && _settings.AutomationEfrsbMessageInMeetingProps)
                {
                    SendMessage(string.Format("{0} {1}", ToRomanNumber(stageNumber), "Проверка объявлений ЕФРСБ о собраниях"));
                    EfrsbMessagesAutomation.CheckMeetingMessages(_procedureList, CheckCancellationRequested, SendMessage, SendError);
                    SendMessage("Завершили проверку объявлений ЕФРСБ о собраниях");
                    SendMessage(separator);
                    stageNumber++;
                }

                if (!_cancelStart && _settings.AutomationEfrsbMessageInCreditorClaimAboutReceiving)
                {
                    SendMessage(string.Format("{0} {1}", ToRomanNumber(stageNumber), "Проверка объявлений ЕФРСБ о получении требований кредитора"));
                    CreditorClaimReceivingMessagesAutomation.Check(_procedureList, CheckCancellationRequested, SendMessage, SendError);
                    SendMessage("Завершили проверку объявлений ЕФРСБ о получении требований кредитора");
                    SendMessage(separator);
                    stageNumber++;
                }

                if (!_cancelStart && _settings.AutomationEfrsbMessageInCreditorClaimAboutInclusion)
                {
                    SendMessage(string.Format("{0} {1}", ToRomanNumber(stageNumber), "Проверка объявлений ЕФРСБ о включении заявленных требований в реестр"));
                    CreditorClaimInclusionMessagesAutomation.Check(_procedureList, CheckCancellationRequested, SendMessage, SendError);
                    SendMessage("Завершили проверку объявлений ЕФРСБ о включении заявленных требований в реестр");
                    SendMessage(separator);
                    stageNumber++;
                }

                if (!_cancelStart && _settings.IsSendDebtorsDebt)
                {
                    SendMessage(string.Format("{0} Отправляем данные о дебиторских задолженностях:", ToRomanNumber(stageNumber)));
                    SendDebitorDebtsData();
                    SendMessage("Завершили отправку данных о дебиторских задолженностях.");
                    SendMessage(separator);
                    stageNumber++;
                }

                // Also gated on IsSendDebtorsDebt: sending debts and fetching analyses always run
                // together.
                if (!_cancelStart && _settings.IsSendDebtorsDebt)
                {
                    SendMessage(string.Format("{0} Получаем данные об анализе дебиторских задолженностей:", ToRomanNumber(stageNumber)));
                    UpdateDebitorDebtAnalyses();
                    SendMessage("Завершили отправку данных о дебиторских задолженностях.");
                    SendMessage(separator);
                    stageNumber++;
                }

                // A null or empty ContentSyncPath turns off both the folder sync and the
                // attached-files update.
                if (!_cancelStart && (_settings.ContentSyncPath != string.Empty && _settings.ContentSyncPath != null))
                {
                    SendMessage(string.Format("{0} Синхронизируем директорию LORDATEC с Я.Диском, загружаем:", ToRomanNumber(stageNumber)));
                    SyncContentFolder();
                    SendMessage(separator);
                    stageNumber++;
                }

                if (!_cancelStart && (_settings.ContentSyncPath != string.Empty && _settings.ContentSyncPath != null))
                {
                    SendMessage(string.Format("{0} Обновляем сведения о приложенных файлах:", ToRomanNumber(stageNumber)));
                    UpdatePinnedFilesInfo();
                    SendMessage("Завершили обновление сведений о приложенных файлах.");
                    SendMessage(separator);
                    stageNumber++;
                }

                if (!_cancelStart && _settings.SendKmForBidding)
                {
                    SendMessage(string.Format("{0} Отправка объектов на витрину данных с целью подготовки к торгам:", ToRomanNumber(stageNumber)));
                    SendExposureObjectsToDataMart();
                    SendMessage("Завершили отправку объектов на витрину данных с целью подготовки к торгам.");
                    SendMessage(separator);
                    stageNumber++;
                }

                if (!_cancelStart && _settings.LoadControlPersons)
                {
                    SendMessage(string.Format("{0} Загрузка информации о КДЛ:", ToRomanNumber(stageNumber)));
                    // A failed control-persons load is the only stage here that turns the run
                    // result into Error; the later stages still run.
                    bool controlPersonsLoaded = LoadControlPersons();
                    if (!controlPersonsLoaded) result = DataTransferResult.Error;
                    SendMessage("Завершение загрузки информации о КДЛ.");
                    SendMessage(separator);
                    stageNumber++;
                }

                if (!_cancelStart && global::GARTARO.Settings.CommonSettings.AMASettings.IsShowEVRONO)
                {
                    SendMessage(string.Format("{0} Загрузка данных из АБЭДО", ToRomanNumber(stageNumber)));
                    try
                    {
                        // The external module gets the connection string and returns text lines.
                        // Lines starting with "msg:" or "err:" are routed, without their prefix,
                        // to messages or errors; other lines are dropped.
                        List<string> moduleOutput = valvinia.mod.evrono.binded.Module.ABCSDataProcessPackage(DB.g_Connection.ConnectionString);
                        string messagePrefix = "msg:";
                        string errorPrefix = "err:";
                        foreach (string line in moduleOutput)
                        {
                            if (line.StartsWith(messagePrefix))
                            {
                                SendMessage(line.Substring(messagePrefix.Length));
                            }
                            if (line.StartsWith(errorPrefix))
                            {
                                SendError(line.Substring(errorPrefix.Length));
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        string errorMessage = string.Format("Ошибка формы модуля evrono: {0}", ex.Message);
                        logger.Error(errorMessage, ex);
                        SendError("Ошибка модуля АБЭДО");
                    }
                    SendMessage("Завершили загрузку");
                    SendMessage(separator);
                    stageNumber++;
                }

                // Stages that return on cancel without throwing end up here, so the run is still
                // marked cancelled.
                if (_cancelStart)
                {
                    e.Cancel = true;
                    result = DataTransferResult.Cancel;
                    AddCancelledCloseConfirmation();
                }
            }
            catch (DataTransferCancelledException)
            {
                e.Cancel = true;
                result = DataTransferResult.Cancel;
                AddCancelledCloseConfirmation();
            }
            catch (Exception ex)
            {
                result = DataTransferResult.Error;
                string errorMessage = string.Format("Непредвиденная ошибка обмена данных: {0}", ex.Message);
                logger.ErrorFormat(errorMessage, ex);
                logger.Error(ex.StackTrace);
                SendError("Произошла непредвиденная ошибка во время обмена данными.");
            }
            // Always set, so OnPublishRunWorkerCompleted can read the result when the run was not
            // cancelled.
            e.Result = result;
        }

        /// <summary>
        /// Public static wrapper around StringUtils.ToRomanNumber used for stage headers.
        /// </summary>
        public static string ToRomanNumber(int number)
        {
            return StringUtils.ToRomanNumber(number);
        }

        /// <summary>
        /// Recomputes the "has attached file" flags from the file storage in three independent
        /// passes: receivables, estate items and money transactions. Each pass first clears all
        /// flags and then sets them again for object folders that hold at least one file other than
        /// a .bnd file. A failure in one pass is logged and does not stop the next.
        /// </summary>
        private void UpdatePinnedFilesInfo()
        {
            // All managers are scanned, not just the one in this run, because every pass resets
            // the flags of every record.
            ManagerDS managers = ManagerBO.GetAll();

            //приложенные файлы дебиторской задолженности
            try
            {
                // Clearing first means a record whose folder was emptied or removed ends up false.
                DeptorDebtsBO.UpdateHasPinnedFileAllToFalse();
                List<string> managerFolders = new List<string>();
                foreach (ManagerDS.ManagerRow manager in managers.Manager)
                {
                    managerFolders.Add(FileStorageBO.GetManagerFolderPath(manager.manager_id));
                }
                List<string> procedureFolders = new List<string>();
                foreach (string managerFolder in managerFolders)
                {
                    if (Directory.Exists(managerFolder))
                    {
                        procedureFolders.AddRange(Directory.GetDirectories(managerFolder));
                    }
                }
                foreach (string procedureFolder in procedureFolders)
                {
                    string photosFolder = Path.Combine(procedureFolder, "Фотографии");
                    if (Directory.Exists(photosFolder))
                    {
                        foreach (string objectFolder in Directory.GetDirectories(photosFolder))
                        {
                            // Only files directly in the object folder count, and .bnd descriptor
                            // files are ignored, so a folder holding just descriptors leaves the
                            // flag false.
                            if (Directory.GetFiles(objectFolder, "*.*", SearchOption.TopDirectoryOnly).Count(file => !file.EndsWith(".bnd")) > 0)
                            {
                                try
                                {
                                    // The folder name must be a GUID; other folder names throw
                                    // FormatException, which is logged, and the scan goes on.
                                    Guid debtId = new Guid(Path.GetFileName(objectFolder));
                                    DeptorDebtsBO.UpdateHasPinnedFile(debtId, true);
                                }
                                catch (ArgumentNullException ex)
                                {
                                    logger.Error("Входная строка равна null", ex);
                                }
                                catch (FormatException ex)
                                {
                                    logger.Error("Входная строка имеет неверный формат", ex);
                                }
                                catch (Exception ex)
                                {
                                    logger.Error(ex);
                                }
                            }
                        }
                    }
                }
            }
            catch (ArgumentNullException ex)
            {
                logger.Error("Ошибка при обновлении данных дебиторской задолженности во время планового сканирования приложенных файлов, входная строка равна null", ex);
            }
            catch (FormatException ex)
            {
                logger.Error("Ошибка при обновлении данных дебиторской задолженности во время планового сканирования приложенных файлов, входная строка имеет неверный формат", ex);
            }
            catch (Exception ex)
            {
                logger.Error("Ошибка при обновлении данных дебиторской задолженности во время планового сканирования приложенных файлов", ex);
            }

            //приложенные файлы конкурсной массы
            try
            {
                // Scans the same photo folders as the receivables pass; each GUID folder is
                // applied to both tables, and a record is flagged only where its ID exists.
                ItemListBO.UpdateHasPinnedFileAllToFalse();
                List<string> managerFolders = new List<string>();
                foreach (ManagerDS.ManagerRow manager in managers.Manager)
                {
                    managerFolders.Add(FileStorageBO.GetManagerFolderPath(manager.manager_id));
                }
                List<string> procedureFolders = new List<string>();
                foreach (string managerFolder in managerFolders)
                {
                    if (Directory.Exists(managerFolder))
                    {
                        procedureFolders.AddRange(Directory.GetDirectories(managerFolder));
                    }
                }
                foreach (string procedureFolder in procedureFolders)
                {
                    string photosFolder = Path.Combine(procedureFolder, "Фотографии");
                    if (Directory.Exists(photosFolder))
                    {
                        foreach (string objectFolder in Directory.GetDirectories(photosFolder))
                        {
                            if (Directory.GetFiles(objectFolder, "*.*", SearchOption.TopDirectoryOnly).Count(file => !file.EndsWith(".bnd")) > 0)
                            {
                                try
                                {
                                    Guid itemId = new Guid(Path.GetFileName(objectFolder));
                                    ItemListBO.UpdateHasPinnedFile(itemId, true);
                                }
                                catch (ArgumentNullException ex)
                                {
                                    logger.Error("Входная строка равна null", ex);
                                }
                                catch (FormatException ex)
                                {
                                    logger.Error("Входная строка имеет неверный формат", ex);
                                }
                                catch (Exception ex)
                                {
                                    logger.Error(ex);
                                }
                            }
                        }
                    }
                }
            }
            catch (ArgumentNullException ex)
            {
                logger.Error("Ошибка при обновлении данных таблицы конкурсной массы во время планового сканирования приложенных файлов, входная строка равна null", ex);
            }
            catch (FormatException ex)
            {
                logger.Error("Ошибка при обновлении данных таблицы конкурсной массы во время планового сканирования приложенных файлов, входная строка имеет неверный формат", ex);
            }
            catch (Exception ex)
            {
                logger.Error("Ошибка при обновлении данных таблицы конкурсной массы во время планового сканирования приложенных файлов", ex);
            }

            //приложенные файлы денежных операций
            try
            {
                // Transaction files sit two levels down, under a group folder and then a folder
                // named by the transaction GUID.
                AccountTransactionBO.UpdateHasPinnedFileAllToFalse();
                List<string> managerFolders = new List<string>();
                foreach (ManagerDS.ManagerRow manager in managers.Manager)
                {
                    managerFolders.Add(FileStorageBO.GetManagerFolderPath(manager.manager_id));
                }
                List<string> procedureFolders = new List<string>();
                foreach (string managerFolder in managerFolders)
                {
                    if (Directory.Exists(managerFolder))
                    {
                        procedureFolders.AddRange(Directory.GetDirectories(managerFolder));
                    }
                }
                foreach (string procedureFolder in procedureFolders)
                {
                    string transactionsFolder = Path.Combine(procedureFolder, "Денежные операции");
                    if (Directory.Exists(transactionsFolder))
                    {
                        foreach (string groupFolder in Directory.GetDirectories(transactionsFolder))
                        {
                            foreach (string transactionFolder in Directory.GetDirectories(groupFolder))
                            {
                                if (Directory.GetFiles(transactionFolder, "*.*", SearchOption.TopDirectoryOnly).Count(file => !file.EndsWith(".bnd")) > 0)
                                {
                                    try
                                    {
                                        Guid transactionId = new Guid(Path.GetFileName(transactionFolder));
                                        AccountTransactionBO.UpdateHasPinnedFile(transactionId, true);
                                    }
                                    catch (ArgumentNullException ex)
                                    {
                                        logger.Error("Входная строка равна null", ex);
                                    }
                                    catch (FormatException ex)
                                    {
                                        logger.Error("Входная строка имеет неверный формат", ex);
                                    }
                                    catch (Exception ex)
                                    {
                                        logger.Error(ex);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            catch (ArgumentNullException ex)
            {
                logger.Error("Ошибка при обновлении данных движения денежных средств во время планового сканирования приложенных файлов, входная строка равна null", ex);
            }
            catch (FormatException ex)
            {
                logger.Error("Ошибка при обновлении данных движения денежных средствво время планового сканирования приложенных файлов, входная строка имеет неверный формат", ex);
            }
            catch (Exception ex)
            {
                logger.Error("Ошибка при обновлении данных движения денежных средств во время планового сканирования приложенных файлов", ex);
            }
        }

        /// <summary>
        /// Copies files from the content-sync folder into the procedures' photo folders. Each file
        /// comes with a .bnd JSON descriptor naming the debtor, procedure type, target object and
        /// expected size. A file is copied only when it matches a procedure in this run and is
        /// complete, and the descriptor copy marks it as done so later runs skip it.
        /// </summary>
        private void SyncContentFolder()
        {
            string fileStorageRoot = Settings.Instance.AFMRoot;
            string contentSyncPath = _settings.ContentSyncPath;
            logger.DebugFormat("Путь до файлового хранилища LORDATEC: {0}", fileStorageRoot);
            logger.DebugFormat("Путь до Я.Диска: {0}", contentSyncPath);

            int copiedFilesCount = 0;
            // Recursive search for *.bnd descriptors under the sync path; each match's first
            // element is the descriptor path.
            using (FileSystemEnumerator enumerator = new FileSystemEnumerator(contentSyncPath, "*.bnd", true))
            {
                foreach (object[] match in enumerator.Matches())
                {
                    string linkedFilePath = string.Empty;
                    try
                    {
                        string bndFileName = Path.GetFileName(match[0].ToString());
                        // The described file sits beside its descriptor with the .bnd removed:
                        // "photo.jpg.bnd" describes "photo.jpg".
                        string linkedFileName = Path.GetFileName(bndFileName.Replace(".bnd", ""));
                        string bndFilePath = match[0].ToString();
                        linkedFilePath = bndFilePath.Replace(".bnd", "");
                        FileInfo linkedFile = new FileInfo(linkedFilePath);
                        // -1 marks a missing file, so the size check below fails unless the
                        // descriptor records -1.
                        long linkedFileSize = linkedFile.Exists ? linkedFile.Length : -1;

                        BndFileModel bndFile;
                        string bndContent = string.Empty;
                        // Normal read first; a file that cannot be read leaves bndContent empty,
                        // while a read that succeeded but held bad JSON keeps its text.
                        try
                        {
                            bndContent = File.ReadAllText(bndFilePath, Encoding.UTF8);
                            bndFile = JsonConvert.DeserializeObject<BndFileModel>(bndContent);
                        }
                        catch
                        {
                            // Empty content means the read itself failed, as with an overlong
                            // path. The descriptor is then copied through the \\?\ prefix into the
                            // storage root, read there and deleted. Bad JSON is rethrown and
                            // reported by the outer catch.
                            if (string.IsNullOrEmpty(bndContent))
                            {
                                //файл с длинным путём читаем через временную копию в файловом хранилище
                                string tempBndPath = Path.Combine(fileStorageRoot, bndFileName);
                                CopyFile("\\\\?\\" + bndFilePath, tempBndPath, true);
                                string copiedContent = File.ReadAllText(tempBndPath, Encoding.UTF8);
                                File.Delete(tempBndPath);
                                bndFile = JsonConvert.DeserializeObject<BndFileModel>(copiedContent);
                            }
                            else
                            {
                                throw;
                            }
                        }

                        // A descriptor can match several procedures of the same debtor and type,
                        // and is then copied into each of them.
                        foreach (var procedure in _procedureList)
                        {
                            string bndDebtorKey = string.Empty;
                            string procedureDebtorKey = string.Empty;
                            // The first identifier present on both sides is compared: INN, then
                            // OGRN, then the full name. Values are compared exactly, so an INN on
                            // one side only moves on to OGRN.
                            if (!string.IsNullOrEmpty(bndFile.Должник.ИНН) && !string.IsNullOrEmpty(procedure.DebtorInfo.INN))
                            {
                                bndDebtorKey = bndFile.Должник.ИНН;
                                procedureDebtorKey = procedure.DebtorInfo.INN;
                            }
                            else if (!string.IsNullOrEmpty(bndFile.Должник.ОГРН) && !string.IsNullOrEmpty(procedure.DebtorInfo.OGRN))
                            {
                                bndDebtorKey = bndFile.Должник.ОГРН;
                                procedureDebtorKey = procedure.DebtorInfo.OGRN;
                            }
                            else if (!string.IsNullOrEmpty(bndFile.Должник.Наименование) && !string.IsNullOrEmpty(procedure.DebtorInfo.FullName))
                            {
                                bndDebtorKey = bndFile.Должник.Наименование;
                                procedureDebtorKey = procedure.DebtorInfo.FullName;
                            }

                            if (!string.IsNullOrEmpty(bndDebtorKey) && !string.IsNullOrEmpty(procedureDebtorKey) && bndDebtorKey == procedureDebtorKey)
                            {
                                // The procedure's short type must equal the short form of the
                                // descriptor's procedure type.
                                if (procedure.ProcType == StringUtil.GetShortProcedureType(bndFile.Тип_процедуры))
                                {
                                    string targetFolder = string.Empty;
                                    OBVEVO.SharpUtils.FileHelper.FileOperation.CreateIfNotExist(procedure.PhotosFolder);
                                    // Target folder: the estate object's ID, else the debt ID,
                                    // else the photo folder itself when no object is given. These
                                    // GUID folder names are what UpdatePinnedFilesInfo reads back.
                                    if (bndFile.Объект_конкурсной_массы != null)
                                    {
                                        if (bndFile.Объект_конкурсной_массы.ID_Объекта != Guid.Empty)
                                        {
                                            targetFolder = Path.Combine(procedure.PhotosFolder, bndFile.Объект_конкурсной_массы.ID_Объекта.ToString());
                                            OBVEVO.SharpUtils.FileHelper.FileOperation.CreateIfNotExist(targetFolder);
                                        }
                                        else
                                        {
                                            targetFolder = Path.Combine(procedure.PhotosFolder, bndFile.Объект_конкурсной_массы.Идентификатор_Задолженности.ToString());
                                            OBVEVO.SharpUtils.FileHelper.FileOperation.CreateIfNotExist(targetFolder);
                                        }
                                    }
                                    else
                                    {
                                        targetFolder = procedure.PhotosFolder;
                                    }

                                    string targetBndPath = Path.Combine(targetFolder, bndFileName);
                                    string targetFilePath = Path.Combine(targetFolder, linkedFileName);
                                    // A size mismatch means the file is not fully synced yet; it
                                    // is skipped now and picked up by a later run.
                                    if (linkedFileSize == bndFile.Размер_связанного_файла)
                                    {
                                        // An existing descriptor in the target means the file was
                                        // already imported; copying is also refused for existing
                                        // files because failIfExists is true.
                                        if (!File.Exists(targetBndPath))
                                        {
                                            // CopyFile's result is not read; File.Exists decides
                                            // whether the file counts as copied.
                                            CopyFile("\\\\?\\" + linkedFilePath, targetFilePath, true);
                                            if (File.Exists(targetFilePath))
                                            {
                                                copiedFilesCount++;
                                                SendMessage(string.Format("> {0} для {1}, {2}", linkedFileName, bndFile.Должник.Наименование, StringUtil.GetShortProcedureType(bndFile.Тип_процедуры)));
                                                // The descriptor is copied last, so an import that
                                                // failed halfway is retried next time.
                                                CopyFile("\\\\?\\" + bndFilePath, targetBndPath, true);
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        SendError(string.Format("Не удалось скопировать файл {0}", linkedFilePath));
                        logger.ErrorFormat("Ошибка при копировании файла {0} из Я.Диска: {1}", linkedFilePath, ex);
                    }
                }
            }

            if (copiedFilesCount == 0)
            {
                SendMessage("...нет новых файлов для загрузки");
            }
            SendMessage("Завершили синхронизацию с Я.Диском.");
        }

        // объекты экспозиции передаются только при входе как АУ
        private bool DataMartAuthForExposure()
        {
            // Password login is accepted here only when the stored category is "manager"; a buyer
            // account gets an explanation and false. Without a stored password the license-token
            // path is used, as in DataMartAuth.
            bool authSucceeded = false;
            var authHelper = new DatamartAuthHelper(DB.g_Connection);
            if (authHelper.CanAuthByPassword(_settings.ManagerId))
            {
                string authCategory = authHelper.GetManagerAuthCategory(_settings.ManagerId);
                if (authCategory == "manager")
                {
                    authSucceeded = AuthAsManagerWithEarlyWrittenPassword(authHelper);
                }
                else
                {
                    SendMessage("Авторизуемся на витрине по адресу: {0},", DataMartClient.base_url);
                    SendError("Авторизация с помощью учётных данных покупателя LORDATEC не поддерживается.");
                    SendError("Для отправки объектов с целью подготовки к торгам, ");
                    SendError("на форме свойств арбитражного управляющего выберите пункт ");
                    SendError("\"Войти как АУ с паролем, выданным на Витрине данных LORDATEC\" и заполните поле \"Email\".");
                    return false;
                }
            }
            else
            {
                authSucceeded = AuthAsManagerWithLicenseToken(authHelper);
            }
            return authSucceeded;
        }

        /// <summary>
        /// Sends estate objects for bidding for every procedure that has SendKmForBidding, after a
        /// separate data-mart login. The counter numbers only those procedures.
        /// </summary>
        private void SendExposureObjectsToDataMart()
        {
            if (!DataMartAuthForExposure()) return;
            int i = 0;
            try
            {
                foreach (var procedure in _procedureList)
                {
                    // Прерываем цикл если пользователь дал отмену обмена данными
                    if (_cancelStart) return;
                    if (!procedure.SendKmForBidding) continue;
                    i++;
                    SendExposureObjectsToDataMart(procedure, i);
                }
            }
            catch (WebException)
            {
                // ошибка уже записана в журнал при отправке по процедуре
            }
            // The exchanger is cleared after the loop, so the event handlers that read it are
            // usable only during a send.
            _exposureDataExchanger = null;
        }

        // для хранения данных между отсылкой объекта и загрузкой данных об объекте в случае ошибки функции передачи данных на витрину
        private ExposureDataExchanger _exposureDataExchanger = null;

        /// <summary>
        /// Sends one procedure's objects. The field is assigned first because the exchange events
        /// call back into handlers that read _exposureDataExchanger. Handlers are attached for this
        /// call and detached in finally.
        /// </summary>
        private void SendExposureObjectsToDataMart(DataTransferProcedureInfo procedure, int procedureCounter)
        {
            _exposureDataExchanger = new ExposureDataExchanger(procedure);
            Обмен_данных_экспозиции_КМ exposureExchanger = new Обмен_данных_экспозиции_КМ(_exposureDataExchanger, DataMartClient);
            try
            {
                HookupDataSetupEvents(_exposureDataExchanger);
                HookupExchangeEvents(exposureExchanger);

                SendMessage("{0}) Передаём данные по процедуре \"{1}\"..", procedureCounter, procedure.DebtorInfo.ShortName);
                exposureExchanger.Синхронизировать_объекты_КМ_на_экспозицию(_exposureDataExchanger.Procedure);

                // After the sync, the "sent for bidding" flags in the database are matched to what
                // the data mart now holds; a failure there is only logged.
                ClearDmItemsForBiddingAndStatusOnManagerProc(_exposureDataExchanger.Procedure, procedure.ManProcID);
                
                SendMessage("..Отправка прошла успешно.");
            }
            catch (gartaro.datamart.Client.Exception exc)
            {
                WriteUserTradeDataPostError(exc);
            }
            catch (WebException e)
            {
                WriteUserTradeDataPostError(e);
                // With no response the connection is lost, so the exception is passed up to stop
                // the remaining procedures; HTTP errors from the server stay per procedure.
                if (e.Response == null) throw e;
            }
            catch (BOException exception)
            {
                logger.Error("Отправка объектов на витрину для подготовки к торгам - ошибка при работе с базой данных LORDATEC.", exception);
                SendError("..Ошибка при работе с базой данных. Обратитесь в тех. поддержку.");
            }
            catch (Exception e)
            {
                logger.Error("Ошибка при отправке объектов на витрину данных с целью подготовки к торгам. Непредвиденная ошибка.", e);
                SendError("..Ошибка при отправке объектов на витрину данных с целью подготовки к торгам. Причина: \"Непредвиденная ошибка\". Обратитесь в тех. поддержку.");
            }
            finally
            {
                UnhookingDataSetupEvents(_exposureDataExchanger);
                UnhookingExchangeEvents(exposureExchanger);
            }
        }

        /// <summary>
        /// Logging wrapper, so that a failed flag update never fails the send itself.
        /// </summary>
        private void ClearDmItemsForBiddingAndStatusOnManagerProc(Процедура_над_должником procedure, Guid id)
        {
            try
            {
                InternalClearDmItemsForBiddingAndStatusOnManagerProc(procedure, id);
            }
            catch (Exception ex)
            {
                logger.Error("Ошибка при сохранении признака \"отправлен на витрину для подготовки к торгам\".", ex);
            }
        }

        /// <summary>
        /// Pages through the data mart's digest of this procedure's objects, ordered by ID, and
        /// records every ID seen. Then sets the flag to true on receivables and items that are
        /// present there but not flagged, and to false on those flagged but absent. If a page
        /// request fails, paging stops and the comparison uses only the IDs gathered so far.
        /// </summary>
        private void InternalClearDmItemsForBiddingAndStatusOnManagerProc(Процедура_над_должником procedure, Guid id)
        {
            string sParam = null;
            Имущество_для_экспозиции_digest res = null;

            // Both maps are keyed by record ID, and their value is the current "sent for bidding"
            // flag.
            Dictionary<Guid, bool> dLoadedProcDebtDebts = DeptorDebtsBO.GetDMItemsForBiddingIdsAndStatus(id);
            Dictionary<Guid, bool> dLoadedItemlists = ItemListBO.GetDMItemsForBiddingIdsAndStatus(id);

            Dictionary<Guid, bool> dAllDm = new Dictionary<Guid, bool>();

            // - идентификаторы найденных на витрине объектов, ещё не отмеченных в LORDATEC как отправленные
            List<Guid> idLoadedTrue = new List<Guid>();
            List<Guid> idFoundFalse = new List<Guid>();

            //  - идентификаторы не найденных объектов (если объекты исчезли с Витрины)
            List<Guid> idNonLoadedTrue = new List<Guid>();
            List<Guid> idFoundNonLoadedFalse = new List<Guid>();

            do
            {
                try
                {
                    // Keyset paging: sParam holds the last ID of the previous portion and starts
                    // as null for the first request; each portion has up to
                    // EFRSB_PROCEDURES_DEBTORS items.
                    res = DataMartClient.GetExposureAssetDigestsOrderedBy_ID_Object(procedure, sParam, EFRSB_PROCEDURES_DEBTORS);
                }
                catch
                {
                    res = null; break;
                }

                if (res.portion == null)
                    break;

                foreach (var item in res.portion)
                {
                    // ID_Object must be a GUID string; anything else throws FormatException to the
                    // wrapper.
                    Guid id_Compare = new Guid(item.ID_Object);

                    // A receivable present on the data mart but flagged false goes to the list
                    // that is later set to true.
                    if (dLoadedProcDebtDebts.ContainsKey(id_Compare) && (!dLoadedProcDebtDebts[id_Compare]))
                    {
                        idFoundFalse.Add(id_Compare);
                    }

                    // The same rule for estate items: present on the data mart and flagged false,
                    // so it will be set to true.
                    if (dLoadedItemlists.ContainsKey(id_Compare) && (!dLoadedItemlists[id_Compare]))
                    {
                        idLoadedTrue.Add(id_Compare);
                    }

                    // Every ID seen on the data mart, used below to find records that are no
                    // longer there.
                    dAllDm.Add(id_Compare, true);
                }
                // The last ID of the portion becomes the cursor; an empty portion ends the loop.
                if ((res.portion != null) && (res.portion.Count > 0))
                {
                    sParam = res.portion.Last().ID_Object;
                }
            }
            while ((res.portion != null) && (res.portion.Count > 0));

            // Составляем список объектов LORDATEC, которых нет на Витрине
            // для проставления признака на LORDATEC "не опубликован для подготовки к торгам"
            foreach (var DmPau in dLoadedProcDebtDebts.Keys)
            {
                // A receivable flagged true but missing from the data mart goes to the list that
                // is reset to false.
                if (!dAllDm.ContainsKey(DmPau))
                    if (dLoadedProcDebtDebts[DmPau])
                        idNonLoadedTrue.Add(DmPau);
            }
            foreach (var DmPau in dLoadedItemlists.Keys)
            {
                // The same rule for estate items: flagged true but absent, so reset to false.
                if (!dAllDm.ContainsKey(DmPau))
                    if (dLoadedItemlists[DmPau])
                        idFoundNonLoadedFalse.Add(DmPau);
            }

            // Each update runs only for a non-empty list, so an unchanged state causes no database
            // writes.
            if (idLoadedTrue.Count > 0)
                ItemListBO.UpdateAtDMForBiddingByItemId(idLoadedTrue, true);
            if (idFoundNonLoadedFalse.Count > 0)
                ItemListBO.UpdateAtDMForBiddingByItemId(idFoundNonLoadedFalse, false);
            if (idFoundFalse.Count > 0)
                DeptorDebtsBO.UpdateAtDMForBiddingByItemId(idFoundFalse, true);
            if (idNonLoadedTrue.Count > 0)
                DeptorDebtsBO.UpdateAtDMForBiddingByItemId(idNonLoadedTrue, false);
        }
        
        /// <summary>
        /// The data-mart client's exception carries the HTTP status and the response body; both go
        /// to the log, and the user sees only a generic server error.
        /// </summary>
        private void WriteUserTradeDataPostError(gartaro.datamart.Client.Exception exc)
        {
            StringBuilder errorBuilder = new StringBuilder();
            errorBuilder.Append("Ошибка при отправке объектов на витрину данных с целью подготовки к торгам.");
            errorBuilder.AppendFormat(" Код ответа: {0}", exc.status);
            errorBuilder.AppendFormat(", Ответ: {0}", exc.response_body);
            errorBuilder.Append(".");
            logger.Error(errorBuilder.ToString(), exc);
            SendError("..Ошибка при отправке объектов на витрину данных с целью подготовки к торгам. Внутренняя ошибка сервера.");
        }

        /// <summary>
        /// Logs the request details, then shows the user a cause: 401 is an authorisation error,
        /// any other status is a server error, and no response is a connection problem.
        /// </summary>
        private void WriteUserTradeDataPostError(WebException exc)
        {
            LogHttpWebResponseError(exc, "Ошибка при отправке объектов на витрину данных с целью подготовки к торгам");
            if (exc.Response != null)
            {
                var webResponse = (HttpWebResponse)exc.Response;
                int httpStatusCode = (int)webResponse.StatusCode;
                string cause = string.Empty;
                if (httpStatusCode == 401)
                {
                    cause = "Ошибка авторизации";
                }
                else
                {
                    cause = "Внутренняя ошибка сервера";
                }
                SendError("..Ошибка при отправке объектов на витрину данных с целью подготовки к торгам. {0}.", cause);
            }
            else
            {
                SendError("..Ошибка при отправке объектов на витрину данных с целью подготовки к торгам. Проблемы с соединением сети интернет.");
            }
        }


        /// <summary>
        /// Does nothing for a null exchanger.
        /// </summary>
        private void HookupDataSetupEvents(ExposureDataExchanger dataExchanger)
        {
            if (dataExchanger == null) return;
            dataExchanger.SkipLargeAttachment += ExposureMessageDataExchanger_SkipLargeAttachment;
            dataExchanger.SkipObject += dataExchanger_SkipObject;
        }

        /// <summary>
        /// Detach errors are swallowed so that cleanup in a finally block cannot hide the original
        /// exception.
        /// </summary>
        private void UnhookingDataSetupEvents(ExposureDataExchanger dataExchanger)
        {
            try
            {
                if (dataExchanger != null)
                {
                    dataExchanger.SkipLargeAttachment -= ExposureMessageDataExchanger_SkipLargeAttachment;
                    dataExchanger.SkipObject -= dataExchanger_SkipObject;
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Routes each request, response, document and deletion phase of the exchange into log
        /// lines.
        /// </summary>
        private void HookupExchangeEvents(Обмен_данных_экспозиции_КМ exposureExchanger)
        {
            exposureExchanger.on_Запрос_объектов_с_витрины += exposureExchanger_on_Запрос_объектов_с_витрины;
            exposureExchanger.on_Получены_объекты_с_витрины += exposureExchanger_on_Получены_объекты_с_витрины;

            exposureExchanger.on_Отправка_информация_об_объектах_на_витрину += exposureExchanger_on_Отправка_информации_об_объекте_на_витрину;
            exposureExchanger.on_Отправлена_информация_об_объектах_на_витрину += exposureExchanger_on_Отправлена_информация_об_объектах_на_витрину;

            exposureExchanger.on_Отправка_документа_на_витрину += exposureExchanger_on_Отправка_документа_на_витрину;
            exposureExchanger.on_Отправлен_документ_на_витрину += exposureExchanger_on_Отправлен_документ_на_витрину;

            exposureExchanger.on_Отправка_списка_документов_для_удаления_с_витрины += exposureExchanger_on_Отправка_списка_документов_для_удаления_с_витрины;
            exposureExchanger.on_Отправлен_список_документов_для_удаления_с_витрины += exposureExchanger_on_Отправлен_список_документов_для_удаления_с_витрины;
        }

        /// <summary>
        /// Same tolerant cleanup as UnhookingDataSetupEvents.
        /// </summary>
        private void UnhookingExchangeEvents(Обмен_данных_экспозиции_КМ exposureExchanger)
        {
            try
            {
                if (exposureExchanger != null)
                {
                    exposureExchanger.on_Запрос_объектов_с_витрины -= exposureExchanger_on_Запрос_объектов_с_витрины;
                    exposureExchanger.on_Получены_объекты_с_витрины -= exposureExchanger_on_Получены_объекты_с_витрины;

                    exposureExchanger.on_Отправка_информация_об_объектах_на_витрину -= exposureExchanger_on_Отправка_информации_об_объекте_на_витрину;
                    exposureExchanger.on_Отправлена_информация_об_объектах_на_витрину -= exposureExchanger_on_Отправлена_информация_об_объектах_на_витрину;

                    exposureExchanger.on_Отправка_документа_на_витрину -= exposureExchanger_on_Отправка_документа_на_витрину;
                    exposureExchanger.on_Отправлен_документ_на_витрину -= exposureExchanger_on_Отправлен_документ_на_витрину;

                    exposureExchanger.on_Отправка_списка_документов_для_удаления_с_витрины -= exposureExchanger_on_Отправка_списка_документов_для_удаления_с_витрины;
                    exposureExchanger.on_Отправлен_список_документов_для_удаления_с_витрины -= exposureExchanger_on_Отправлен_список_документов_для_удаления_с_витрины;
                }
            }
            catch
            {
            }
        }

        private void exposureExchanger_on_Запрос_объектов_с_витрины(int portion_size)
        {
            // portion_size is only printed; the counts of the reply are not shown.
            SendMessage("  Загрузка объектов конкурсной массы с витрины данных (порция {0} штук)..", portion_size);
        }

        private void exposureExchanger_on_Получены_объекты_с_витрины(int downloadedObjectsCounter, int downloadedSumAttachedFileSizes)
        {
            SendMessage(" ..Загрузка объектов прошла успешно.");
        }

        private void exposureExchanger_on_Отправка_информации_об_объекте_на_витрину(int exposureObjectCounter, int exposureObjectCount)
        {
            SendMessage("  Отправка объектов на витрину данных..");
        }

        /// <summary>
        /// Objects that were sent get the "attachment transferred" mark and removed objects lose
        /// it; empty IDs are skipped, and every other ID must parse as a GUID. The reported counts
        /// include entries with empty IDs.
        /// </summary>
        private void exposureExchanger_on_Отправлена_информация_об_объектах_на_витрину(List<ОбъектКМ_для_экспозиции> ids_out_data, List<string> ids_remove_data)
        {
            var uploadedIds = ids_out_data.Where(x => !string.IsNullOrEmpty(x.ID_Object)).Select(x => new Guid(x.ID_Object));
            _exposureDataExchanger.SetTransferredAttachmentInUpdatingAssets(uploadedIds, true);
            var removedIds = ids_remove_data.Where(x => !string.IsNullOrEmpty(x)).Select(x => new Guid(x));
            _exposureDataExchanger.SetTransferredAttachmentInUpdatingAssets(removedIds, false);
            SendMessage("  .. Отправка объектов прошла успешно.");
            SendMessage("  Отправлено объектов: {0}, удалено объектов {1}.", ids_out_data.Count, ids_remove_data.Count);
        }

        private void exposureExchanger_on_Отправка_документа_на_витрину(Документ_для_экспозиции_на_загрузку document)
        {
            string name = Path.GetFileName(document.filename);
            // content.Length is an int, so the int overload of FormatFileSize is used.
            int size = document.content.Length;
            SendMessage("  Отправка приложенного файла:");
            SendMessage("  > {0} {1}", name, FormatFileSize(size));
        }

        private void exposureExchanger_on_Отправлен_документ_на_витрину()
        {
            SendMessage("  ..Приложенный файл успешно отправлен.");
        }

        private void exposureExchanger_on_Отправка_списка_документов_для_удаления_с_витрины(string id_object, List<string> ids_attached_file)
        {
            // The object is looked up only for its display name; if it cannot be found, nothing is
            // printed for this deletion.
            var item = _exposureDataExchanger.Получить_объект_КМ(_exposureDataExchanger.Procedure, id_object);
            if (item != null)
            {
                SendMessage("  Удаление приложенных файлов объекта \"{0}\" ..", item.Краткое_наименование);
                // Repeated file IDs are printed once.
                foreach (var file_id in ids_attached_file.Distinct())
                    SendMessage("  > {0}", file_id);
            }
        }

        private void exposureExchanger_on_Отправлен_список_документов_для_удаления_с_витрины()
        {
            SendMessage("  ..Удаление приложенных файлов объекта прошло успешно.");
        }
        

        /// <summary>
        /// The exchanger skips large attachments itself; this only reports the name and the size.
        /// </summary>
        private void ExposureMessageDataExchanger_SkipLargeAttachment(string fileName, long size)
        {
            SendMessage("  Пропущен приложенный файл большого размера:");
            string size_KMG = FormatFileSize(size);
            SendMessage("  > {0} {1}", fileName, size_KMG);
        }

        /// <summary>
        /// Lists the required fields that made the exchanger skip an object: stage, category, EFRSB
        /// classification and location (ОКАТО). More than one missing field uses the plural
        /// wording.
        /// </summary>
        private void dataExchanger_SkipObject(ОбъектКМ_для_экспозиции item)
        {
            int count = 0;
            var sb = new StringBuilder();
            if (string.IsNullOrEmpty(item.Стадия))
            {
                sb.Append("\"Стадия работы с имуществом\"");
                count++;
            }
            if (string.IsNullOrEmpty(item.Категория))
            {
                if (sb.Length > 0) sb.Append(", ");
                sb.Append("\"Категория имущества\"");
                count++;
            }
            if ((item.КлассификацияЕФРСБ == null) || (item.КлассификацияЕФРСБ.Count == 0))
            {
                if (sb.Length > 0) sb.Append(", ");
                sb.Append("\"Классификация имущества в соответствии с ЕФРСБ\"");
                count++;
            }
            if (string.IsNullOrEmpty(item.ОКАТО)) // Местоположение объекта
            {
                if (sb.Length > 0) sb.Append(", ");
                sb.Append("\"Местоположение объекта\"");
                count++;
            }
            SendError("  Пропущен объект конкурсной массы: \"{0}\". Причина:", item.Краткое_наименование);
            if (count > 1)
            {
                SendError("  не заполнены поля: {0}.", sb.ToString());
            }
            else
            {
                SendError("  не заполнено поле: {0}.", sb.ToString());
            }
        }
        #region Credit Claims App

        /// <summary>
        /// Loads control-person data for procedures of types Н, КП, ВУ and ОД, using the license
        /// token, and returns the loader's result. With no such procedures it returns false, which
        /// OnPublishDoWork records as an Error result.
        /// </summary>
        public bool LoadControlPersons()
        {
            var controlPersonsLoader = new ControlPersonsLoader();
            var supportedProcTypes = new string[] { "Н", "КП", "ВУ", "ОД" };
            var selectQue = _procedureList.Where(procedure => supportedProcTypes.Contains(procedure.ProcType)).ToList();
            if (selectQue.Any())
                try
                {
                    // Loader messages go through the normal log writers; the handlers are detached
                    // in finally even when loading throws.
                    controlPersonsLoader.MessageSent += Loader_MessageSent;
                    controlPersonsLoader.ErrorSent += Loader_ErrorSent;
                    return controlPersonsLoader.LoadControlPersonsCaseCard(selectQue, _settings.Token);
                }
                finally
                {
                    controlPersonsLoader.MessageSent -= Loader_MessageSent;
                    controlPersonsLoader.ErrorSent -= Loader_ErrorSent;
                }
            return false;
        }

        void Loader_MessageSent(string message)
        {
            SendMessage(message);
        }

        void Loader_ErrorSent(string error)
        {
            SendError(error);
        }

        #endregion

        /// <summary>
        /// Widens to long so that both sizes share one implementation.
        /// </summary>
        private string FormatFileSize(int fileSize)
        {
            return FormatFileSize((long)fileSize);
        }

        /// <summary>
        /// Uses the largest unit the size reaches, with integer division: 1536 gives "1 КБ",
        /// 5000000 gives "4 МБ", and 500 gives "500 Б".
        /// </summary>
        private string FormatFileSize(long fileSize)
        {
            string res = string.Empty;
            if (fileSize >= GB)
            {
                res = string.Format("{0} ГБ", fileSize / GB);
            }
            else if (fileSize >= MB)
            {
                res = string.Format("{0} МБ", fileSize / MB);
            }
            else if (fileSize >= KB)
            {
                res = string.Format("{0} КБ", fileSize / KB);
            }
            else
            {
                res = string.Format("{0} Б", fileSize);
            }
            return res;
        }

        //for Debitor Debts App
        private void SendDebitorDebtsData()
        {
            // For each procedure, sends the receivables not yet sent for analysis, but only if the
            // debtor has an OGRN. A WebException ends the whole loop and the remaining procedures
            // are not sent.
            try
            {
                DebtorDebtAnalyseBO repository = new DebtorDebtAnalyseBO();
                DebtorAnalyticsAPI analyseApi = new DebtorAnalyticsAPI(Settings.Instance.ALinkAnalytics, "", this._settings.Token);

                foreach (var procedure in _procedureList)
                {
                    // Only debts not yet sent are read; the repository decides what counts as
                    // sent.
                    var notSendedDebts = repository.GetUnsendedDebtsByManProcId(procedure.ManProcID);

                    logger.DebugFormat("ID: {0}", procedure.ManProcID);
                    logger.DebugFormat("Count: {0}", notSendedDebts.DeptorsDebt.Count());
                    if (notSendedDebts.DeptorsDebt.Count > 0)
                    {

                        //заполняем structure для запроса
                        var analyticsDebts = InitializeDebitorAnalyticsInfo(notSendedDebts, procedure.DebtorInfo);
                        // A null request means building it failed; the reason is in the log and
                        // the user only sees that the data was not sent.
                        if (analyticsDebts != null)
                        {
                            // The analytics request needs the debtor's OGRN; without it the
                            // procedure is reported as not sent and skipped.
                            if (analyticsDebts.Debtor != null && !string.IsNullOrEmpty(analyticsDebts.Debtor.Ogrn))
                            {
                                analyseApi.SendReceivableAnalyseRequest(analyticsDebts);
                                SendMessage($"  Данные о дебиторских задолженностях по {procedure.DebtorInfo.ShortName} отправлены.");
                            }
                            else
                            {
                                SendMessage($"  Данные о дебиторских задолженностях по {procedure.DebtorInfo.ShortName} не отправлены, т.к. не заполнен ОГРН должника.");
                            }
                        }
                        else
                        {
                            SendError($"  Данные о дебиторских задолженностях по {procedure.DebtorInfo.ShortName} не отправлены.");
                        }
                    }
                }
            }
            catch (WebException e)
            {
                SendError("Ошибка при отправке данных о дебиторских задолженностях");

                if (e.Response != null)
                {
                    var httpResponse = (HttpWebResponse) e.Response;
                    // Only the URL and the numeric status are logged; the response body is not
                    // read.
                    logger.ErrorFormat("Ошибка при отправке данных о дебиторских задолженностях, URL: {0}, Ответ: {1}", httpResponse.ResponseUri, (int)httpResponse.StatusCode);
                }
                else
                {
                    logger.Error("Ошибка при отправке данных о дебиторских задолженностях, причина: \"проблемы с подключением к сети интернет\".");
                }
            }
            catch (Exception e)
            {
                SendError("Ошибка при отправке данных о дебиторских задолженностях");
                logger.Error("Ошибка при отправке данных о дебиторских задолженностях", e);
            }
        }

        /// <summary>
        /// Builds the analytics request from the debtor and the unsent debts, keyed by debt ID.
        /// Dates use yyyy-MM-dd, or an empty string when missing; the start amount is "0" when
        /// missing. Any failure, such as a repeated debt ID in the dictionary, is logged and
        /// returns null.
        /// </summary>
        private DebitorAnalyticsRequest InitializeDebitorAnalyticsInfo(OBVEVO.Data.DeptorsDebtDS deptorsDebts, DebtorInfo debtorInfo)
        {
            try
            {
                DebitorAnalyticsRequest structure = new DebitorAnalyticsRequest
                {
                    Debtor = new global::Interop.Mimelio.DebtorAnalytics.Model.Debtor
                    {
                        FullName = debtorInfo.FullName,
                        Inn = debtorInfo.INN,
                        Ogrn = debtorInfo.OGRN,
                        Snils = debtorInfo.SNILS
                    },
                    DebtList = new Dictionary<Guid, DebtData>()
                };
                foreach (var debt in deptorsDebts.DeptorsDebt)
                {
                    // Amounts are converted with ToString() under the current culture, so the
                    // decimal separator follows the machine's settings.
                    structure.DebtList.Add(debt.ID, new DebtData
                    {
                        DateOfCreation = debt.IsDebtDateNull() ? "" : debt.DebtDate.ToString("yyyy-MM-dd"),
                        Debitor = new global::Interop.Mimelio.DebtorAnalytics.Model.Debitor
                        {
                            Inn = debt.inn,
                            Ogrn = debt.debitor_ogrn,
                            Snils = "",
                            Title = debt.DebitorName
                        },
                        RestAmount = GetRestSummOfDebt(debt).ToString(),
                        StartAmount = debt.IsSummNull() ? "0" : debt.Summ.ToString()
                    });
                }

                return structure;
            }
            catch (Exception e)
            {
                logger.ErrorFormat("Ошибка при подготовке запроса для отправки данных о дебиторских задолженностях: {0}", e.Message);
            }

            return null;
        }

        /// <summary>
        /// Remaining amount = total − price sold − exact sum − debt value, with each missing value
        /// taken as 0. For example, 1000 − 200 − 100 − 50 = 650. The result can be negative, and it
        /// is not clamped.
        /// </summary>
        private static double GetRestSummOfDebt(OBVEVO.Data.DeptorsDebtDS.DeptorsDebtRow debt)
        {
            try
            {
                double totalSum = debt.IsSummNull() ? 0.0 : debt.Summ;
                double installmentSum = debt.Isprice_soldNull() ? 0.0 : debt.price_sold;
                double exactSum = debt.IsExactSummNull() ? 0.0 : debt.ExactSumm;
                double conciliatorAmount = debt.IsDebtValueNull() ? 0.0 : debt.DebtValue;

                double restSumm = totalSum - installmentSum - exactSum - conciliatorAmount;

                return restSumm;
            }
            catch (Exception e)
            {
                logger.ErrorFormat("Ошибка при вычислении остаточной суммы задолженности: {0}", e.Message);
            }

            return 0.0;
        }

        /// <summary>
        /// Fetches finished analyses newer than the highest stored revision, stores them and lists
        /// each updated debt. A null reply means there is nothing new.
        /// </summary>
        private void UpdateDebitorDebtAnalyses()
        {
            try
            {
                DebtorDebtAnalyseBO repository = new DebtorDebtAnalyseBO();
                //получение последней ревизии
                int revision = repository.GetMaxRevision();

                //получение завершённых анализов дебиторских задолженностей с большей ревизией
                DebtorAnalyticsAPI analyseApi = new DebtorAnalyticsAPI(Settings.Instance.ALinkAnalytics, "", this._settings.Token);
                //проверяем от последней ревизии
                Dictionary<Guid, DebtAnalyticData> debitorDebts = analyseApi.GetReceivableAnalysesByRevision(revision + 1);

                // Requests start at revision + 1, so with a stored maximum of 41 only revisions
                // from 42 on come back.
                if (debitorDebts != null)
                {
                    //обновление анализов деб. зад-тей в базе LORDATEC (parse List to DB)
                    var updateDebts = repository.UpdateDebitorDebtAnalyses(debitorDebts);

                    foreach (var debt in updateDebts)
                    {
                        SendMessage($"> Получены данные по анализу дебиторской задолженности \"{debt.DebitorName}\"");
                    }
                }
                else
                {
                    SendMessage("Нет новых данных о дебиторских задолженностях");
                }
            }
            catch (WebException e)
            {
                SendError("Ошибка при получении завершённых анализов дебиторских задолженностей");

                if (e.Response != null)
                {
                    var httpResponse = (HttpWebResponse)e.Response;
                    logger.ErrorFormat("Ошибка при получении завершённых анализов дебиторских задолженностей, URL: {0}, Ответ: {1}", httpResponse.ResponseUri, (int)httpResponse.StatusCode);
                }
                else
                {
                    logger.Error("Ошибка при получении завершённых анализов дебиторских задолженностей, причина: \"проблемы с подключением к сети интернет\".");
                }
            }
            catch (Exception e)
            {
                SendError("Ошибка при получении завершённых анализов дебиторских задолженностей");
                logger.ErrorFormat("Ошибка при получении завершённых анализов дебиторских задолженностей: {0}", e.Message);
            }
        }

        /// <summary>
        /// Blocks until the worker has signalled that it started (or start-up failed), then raises
        /// the flag. WaitAny with a single handle returns 0 once it is signalled, so the flag is
        /// always set after the wait. Stages stop at their next check, not at once.
        /// </summary>
        public void CancelStart()
        {
            if (WaitHandle.WaitAny(new WaitHandle[] { _sendEventThreadStarted }) == 0)
            {
                _cancelStart = true;
                SendError("Начало процесса остановки обмена данными (это может занять некоторое время)..");
            }
        }

        /// <summary>
        /// Starts a run: resets the gate, the cancel flag and the counters, opens the log
        /// synchronously on the caller's thread, and only then launches the worker. Start-up errors
        /// are thrown to the caller.
        /// </summary>
        public void StartDataTransfer()
        {
            _sendEventThreadStarted.Reset();
            _cancelStart = false;

            _downloadedClaimsCount = 0;
            _downloadedCourtDatesCount = 0;
            _downloadedCourtDocsCount = 0;
            _downloadedEfrsbMessagesCount = 0;
            _downloadedCalendarEventsCount = 0;
            _outcomesCount = 0;

            try
            {
                // On failure the gate is set before rethrowing, so a CancelStart call does not
                // wait for a worker that never starts.
                BeginDataTransferLogSync();
            }
            catch
            {
                _sendEventThreadStarted.Set();
                throw;
            }

            // A new worker per run; its completion handler detaches itself in
            // OnPublishRunWorkerCompleted.
            _backgroundWorker = new BackgroundWorker();
            _backgroundWorker.DoWork += OnPublishDoWork;
            _backgroundWorker.RunWorkerCompleted += OnPublishRunWorkerCompleted;
            _backgroundWorker.RunWorkerAsync();
        }

        /// <summary>
        /// Prepares logging for a run: checks that the user exists, picks the log file path,
        /// inserts the log row, stamps the start time as the finish time of each procedure and of
        /// the user, and opens the file. The user must exist, otherwise ArgumentException stops the
        /// start.
        /// </summary>
        private void BeginDataTransferLogSync()
        {
            DateTime now = DateTime.Now;

            UserDS userDs = UserBO.GetById(_settings.UserId);

            if (userDs.User.Count == 0)
                throw new ArgumentException("Пользователя с таким идентификатором не существует");

            // A path from the settings is used as given; otherwise the path is built from the
            // start time and the user's login (see GetLogFilePath).
            string filePath = _settings.LogFilePath;
            if (string.IsNullOrEmpty(filePath))
            {
                string login = string.Empty;
                if (!userDs.User[0].IsloginNull())
                    login = userDs.User[0].login;
                filePath = GetLogFilePath(now, login);
            }

            // The row stores the path before it is made absolute, so a generated path is saved
            // relative to the logs folder.
            this._dataExchangeLogId = InsertDataExchangeLog(now, filePath);

            // Relative paths are placed under the data-transfer logs folder from the file storage.
            if (!Path.IsPathRooted(filePath))
            {
                string logsRoot = FileStorageBO.GetDataTransferLogsPath();
                filePath = Path.Combine(logsRoot, filePath);
            }

            string directoryPath = Path.GetDirectoryName(filePath);
            if (!Directory.Exists(directoryPath))
                Directory.CreateDirectory(directoryPath);

            // The start time is written as the finish time here and again at completion, so an
            // interrupted run still leaves a time stamp.
            foreach (var procedure in _procedureList)
                DataExchangeBO.UpdateDataExchangeFinishTime(now, procedure.ManProcID);

            userDs.User[0].data_exchange_finish = now;
            UserBO.Update(userDs);

            try
            {
                // The file is overwritten if it exists and written as UTF-8; from here on,
                // SendMessage and SendError copy every line into it.
                _outputStream = new StreamWriter(filePath, false, Encoding.UTF8);
            }
            catch (IOException ioException)
            {
                logger.Error(ioException.Message, ioException);
                if (_outputStream != null)
                    _outputStream.Dispose();
                _outputStream = null;
                throw;
            }
        }

        /// <summary>
        /// Runs when the worker ends: closes the log file, stores the summary and the finish times,
        /// works out the result and raises DataTransferFinished. Log persistence errors are only
        /// logged, so the event is still raised.
        /// </summary>
        private void OnPublishRunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Detached so that a worker used again would not call this handler twice.
            _backgroundWorker.RunWorkerCompleted -= OnPublishRunWorkerCompleted;

            // The file is closed before the summary is written to the database, so the log file is
            // complete by then.
            if (_outputStream != null)
                _outputStream.Dispose();
            _outputStream = null;

            // Built from the counters that the stages raised during the run.
            string description = GetDescription();

            var now = DateTime.Now;
            try
            {
                UpdateDataExchangeLog(now, description);

                foreach (var procedure in _procedureList)
                    DataExchangeBO.UpdateDataExchangeFinishTime(now, procedure.ManProcID);

                UserDS userDs = UserBO.GetById(_settings.UserId);
                if (userDs.User.Count > 0)
                {
                    userDs.User[0].data_exchange_finish = now;
                    UserBO.Update(userDs);
                }
            }
            catch(Exception ex)
            {
                logger.Error("Произошла ошибка при сохранении журнала обновления данных", ex);
            }

            DataTransferResult result = DataTransferResult.OK;
            // Cancelled is checked first because reading e.Result on a cancelled run throws
            // InvalidOperationException.
            if (e.Cancelled)
            {
                result = DataTransferResult.Cancel;
            }
            else
            {
                try
                {
                    result = (DataTransferResult)e.Result;
                }
                catch (InvalidCastException)
                {
                    result = DataTransferResult.OK;
                }
            }

            DataTransferFinished?.Invoke(result);
        }
        
        /// <summary>
        /// Written as an error line so the confirmation stands out in the log.
        /// </summary>
        private void AddCancelledCloseConfirmation()
        {
            SendError(".. обмен данными успешно остановлен.");
        }

        /// <summary>
        /// Reads the manager's record into a DataTransferManagerInfo, copying only the columns that
        /// are not null. Stored passwords are decrypted with Util.DecriptString. An unknown ID
        /// throws ArgumentException, which stops the constructor.
        /// </summary>
        private DataTransferManagerInfo GetManagerInfo(Guid mamagerId)
        {
            ManagerDS managerDS = ManagerBO.GetById(mamagerId);
            if (managerDS.Manager.Count == 0)
                throw new ArgumentException("Сведения об арбитражном управляющем не были найдены в базе данных");

            ManagerDS.ManagerRow row = managerDS.Manager[0];

            DataTransferManagerInfo result = new DataTransferManagerInfo();
            result.Id = mamagerId;
            if (!row.IsfirstnameNull())
            {
                result.FirstName = row.firstname;
            }
            if (!row.IslastnameNull())
            {
                result.LastName = row.lastname;
            }
            if (!row.IsmiddlenameNull())
            {
                result.MiddleName = row.middlename;
            }

            if (!row.Isefir_regnumNull())
            {
                result.ElrolorRegNum = row.elrolor_regnum;
            }

            if (!row.Isgaltenor_domainNull())
            {
                result.GaltenorDomain = row.galtenor_domain;
            }

            if (!row.Isgaltenor_emailNull())
            {
                result.GaltenorEmail = row.galtenor_email;
            }

            // An empty stored password is left unset rather than decrypted.
            if (!row.Isgaltenor_passwordNull())
            {
                string encodedPassword = row.galtenor_password;
                if (!string.IsNullOrEmpty(encodedPassword))
                {
                    result.GaltenorPassword = Util.DecriptString(encodedPassword);
                }
            }

            if (!row.Isrsit_loginNull())
            {
                result.RsitLogin = row.rsit_login;
            }

            if (!row.Isrsit_passwordNull())
            {
                string encodedPassword = row.rsit_password;
                if (!string.IsNullOrEmpty(encodedPassword))
                {
                    result.RsitPassword = Util.DecriptString(encodedPassword);
                }
            }

            // These two flags decide, in CorrectProcedurePropertiesByManagerOffert and in the
            // constructor, which data-mart and exchange features a run may use.
            result.AllowGaltenorOffert = row.is_accept_access;
            result.AllowDatamartOffert = row.is_accept_data_mart;
            result.Inn = !row.IsinnNull() ? row.inn : string.Empty;
            return result;
        }

        /// <summary>
        /// Turns the selected procedures into DataTransferProcedureInfo objects with flags, case
        /// number, debtor, type, folders and download settings. A procedure that fails to load is
        /// logged and left out of _procedureList; the offer rules are applied at the end.
        /// </summary>
        private void PrepareProcedurePropertiesForDataTransfer(List<DataTransferProcedureInfoShort> shortInfoList)
        {
            _procedureList = new List<DataTransferProcedureInfo>();

            // Limits for building folder names: a total of 247 characters, 100 of them kept free
            // for the rest of the path and the file name, and a minimum of 3 characters.
            int pathMaxLength = 247;
            int timestampLength = 100;
            int pointAndExt = 3;

            // Room left for the debtor name. For example, a 40-character storage root leaves 247 −
            // 100 − 40 = 107; a root of 144 characters or more leaves 3 or less and throws.
            int pathDepthLength = pathMaxLength - timestampLength - Settings.Instance.AConnectedFMRoot.Length;

            if (!(pathDepthLength > pointAndExt))
                throw new Exception("Невозможно создать раздел в файловом хранилище");

            string managerFolderName = FileStorageBO.GetManagerFolderName(_settings.ManagerId);
            // The manager folder is placed under the connected storage root and resolved against
            // the assembly folder if the root is relative.
            managerFolderName = Path.Combine(Settings.Instance.AConnectedFMRoot, managerFolderName);
            //если относительный путь, получаем полный путь относительно папки сборки
            if (!Path.IsPathRooted(managerFolderName))
            {
                string entryPath = Path.GetDirectoryName(GetType().Assembly.Location);
                managerFolderName = Path.Combine(entryPath, managerFolderName);
            }
            foreach (var procShortInfo in shortInfoList)
            {
                DataTransferProcedureInfo procedure = new DataTransferProcedureInfo();
                try
                {
                    procedure.ManProcID = procShortInfo.ManProcID;
                    procedure.AllowCTB = procShortInfo.AllowCTB;
                    procedure.AllowSendKmToDatamart = procShortInfo.AllowSendKmToDatamart;
                    procedure.AllowSendRegistryToDatamart = procShortInfo.AllowSendRegistryToDatamart;
                    procedure.AllowSendReportToDatamart = procShortInfo.AllowSendReportToDatamart;
                    procedure.AllowSendRttToDatamart = procShortInfo.AllowSendRttToDatamart;
                    procedure.IsDeptorPayer = procShortInfo.IsDeptorPayer;
                    procedure.SendKmForBidding = procShortInfo.SendKmForBidding;

                    ManagerProcedureDS procDS = ManagerProcedureBO.GetByManProcId(procShortInfo.ManProcID);
                    if (procDS.ManagerProcedure.Count > 0)
                    {
                        ManagerProcedureDS.ManagerProcedureRow procRow = procDS.ManagerProcedure[0];
                        if (!procRow.Isverdict_def_idNull())
                        {
                            procedure.CaseNo = procRow.verdict_def_id;
                        }

                        procedure.DebtorInfo = GetDebtorInfo(procDS);

                        FillInitializeProcedureInfo(procDS, procedure);
                    }

                    //используем сокращённое наименование должника, предназначенное для вывода в интерфейс
                    int shortNameLength = procedure.DebtorInfo.ShortName.Length;
                    string shortName = string.Empty;
                    // A short name longer than the room is cut to pathDepthLength characters. If
                    // DebtorInfo or its ShortName is null, the Length read throws and the catch
                    // below leaves the procedure out.
                    if (!(shortNameLength > pathDepthLength))
                    {
                        shortName = procedure.DebtorInfo.ShortName;
                    }
                    else
                    {
                        shortName = procedure.DebtorInfo.ShortName.Substring(0, pathDepthLength);
                    }

                    // Characters not valid in file names are normalised first, and line breaks are
                    // then removed from the name.
                    shortName = Util.NormalizeFileName(shortName);
                    shortName = shortName.Replace("\r", "").Replace("\n", "");

                    // For example, short name "Alpha" and type "КП" give the folder "Alpha, КП".
                    string folderName = string.Format("{0}, {1}", shortName, procedure.ProcType);
                    procedure.DebtorFolder = Path.Combine(managerFolderName, folderName);
                    // SaveDirectory is read from CourtDocsFolder after DebtorFolder was set; the
                    // flags come from the run settings and are the same for every procedure.
                    procedure.DownloadSettings = new DownloadSettings()
                    {
                        CaseNo = procedure.CaseNo,
                        GetCourtDates = _settings.GetCourtDates,
                        SaveCourtDocs = _settings.SaveCourtDocs,
                        SaveDirectory = procedure.CourtDocsFolder,
                        ShouldDownloadClaims = _settings.ShouldSaveClaims,
                        SkipClaimsWithoutINNOGRN = _settings.SkipClaimsWithoutContactData,
                    };

                    _procedureList.Add(procedure);
                }
                catch (Exception exception)
                {
                    string debtorSortName = string.Empty;
                    if (procedure != null && procedure.DebtorInfo != null && !string.IsNullOrEmpty(procedure.DebtorInfo.ShortName))
                    {
                        debtorSortName = procedure.DebtorInfo.ShortName;
                    }
                    logger.ErrorFormat("Ошибка при подготовке к обмену данных: не удалось заполнить информацию по должнику ({0}), причина: {1}", debtorSortName, exception.Message);
                }
            }

            // Runs after the list is built, so the offer rules override whatever the user
            // selected.
            CorrectProcedurePropertiesByManagerOffert();
        }

        /// <summary>
        /// Without the data-mart offer, every upload flag and the exchange flag are cleared; with
        /// it but without the second offer, only the exchange flag is cleared.
        /// </summary>
        private void CorrectProcedurePropertiesByManagerOffert()
        {
            foreach (var procedure in _procedureList)
            {
                if (!_managerInfo.AllowDatamartOffert)
                {
                    procedure.AllowSendKmToDatamart = false;
                    procedure.AllowSendRegistryToDatamart = false;
                    procedure.AllowSendReportToDatamart = false;
                    procedure.AllowSendRttToDatamart = false;
                    procedure.AllowCTB = false;
                }
                else
                {
                    if (!_managerInfo.AllowGaltenorOffert)
                    {
                        procedure.AllowCTB = false;
                    }
                }
            }
        }

        /// <summary>
        /// Reads the debtor of the procedure's first row; columns that are null stay at their
        /// default values, and an unknown debtor gives an empty DebtorInfo.
        /// </summary>
        private DebtorInfo GetDebtorInfo(ManagerProcedureDS procInfo)
        {
            DeptorDS deptorDs = DataExchangeDeptorBO.GetById(procInfo.ManagerProcedure[0].deptor_id);
            DebtorInfo result = new DebtorInfo();
            if (deptorDs.Deptor.Count > 0)
            {
                var deptorRow = deptorDs.Deptor[0];
                result.ID = deptorRow.deptor_id;
                if (!deptorRow.IsogrnNull())
                {
                    result.OGRN = deptorRow.ogrn;
                }

                if (!deptorRow.IsinnNull())
                {
                    result.INN = deptorRow.inn;
                }

                if (!deptorRow.IsfullnameNull())
                {
                    result.FullName = deptorRow.fullname;
                }

                if (!deptorRow.IssnilsNull())
                {
                    result.SNILS = deptorRow.snils;
                }

                if (!deptorRow.IsnameNull())
                {
                    result.ShortName = deptorRow.name;
                }
            }
            return result;
        }

        /// <summary>
        /// Inserts a new log row with a fresh ID, the start time, the user, the automatic-start
        /// mark and an empty description and finish date; returns the ID for UpdateDataExchangeLog.
        /// </summary>
        private Guid InsertDataExchangeLog(DateTime startDate, string logFilePath)
        {
            UserDS userDs = UserBO.GetById(_settings.UserId);
            if (userDs.User.Count == 0)
                throw new ArgumentException("Нет пользователя с таким идентификатором");

            DataExchangeLogDS dataExchangeLogDs = new DataExchangeLogDS();
            DataExchangeLogDS.DataExchangeLogRow rowDataExchangeLog = dataExchangeLogDs.DataExchangeLog.NewDataExchangeLogRow();
            rowDataExchangeLog.data_exchange_log_id = Guid.NewGuid();
            rowDataExchangeLog.SetdescriptionNull();
            rowDataExchangeLog.filepath = logFilePath;
            rowDataExchangeLog.Setfinish_dateNull();
            rowDataExchangeLog.start_date = startDate;
            rowDataExchangeLog.user_id = _settings.UserId;
            rowDataExchangeLog.is_started_by_timer = _settings.IsAutomatic;
            dataExchangeLogDs.DataExchangeLog.AddDataExchangeLogRow(rowDataExchangeLog);

            DataExchangeLogBO.Insert(dataExchangeLogDs);
            return rowDataExchangeLog.data_exchange_log_id;
        }

        /// <summary>
        /// Completes the row created at start; a missing row throws, and
        /// OnPublishRunWorkerCompleted catches and logs that.
        /// </summary>
        private void UpdateDataExchangeLog(DateTime finishDate, string description)
        {
            DataExchangeLogDS logDs = DataExchangeLogBO.GetById(_dataExchangeLogId);
            if (logDs.DataExchangeLog.Count == 0)
                throw new ArgumentException("Нет записи журнала с таким идентификатором");

            logDs.DataExchangeLog[0].description = description;
            logDs.DataExchangeLog[0].finish_date = finishDate;

            DataExchangeLogBO.Update(logDs);
        }

        /// <summary>
        /// Gives a relative path: a yyyy-MM-dd folder holding "yyyy-MM-dd_HH-mm_login.txt", e.g.
        /// "&lt;date&gt;\&lt;date&gt;_14-05_admin.txt". HH gives 24-hour time, and hyphens keep
        /// colons out of the file name.
        /// </summary>
        private string GetLogFilePath(DateTime date, string user)
        {
            string dateFolder = date.ToString("yyyy-MM-dd");
            string timeString = date.ToString("HH-mm"); //получение времени в 24-х часовом формате (необходимо для установки имени файла лога)

            return string.Format("{0}\\{0}_{1}_{2}.txt", dateFolder, timeString, user);
        }

        /// <summary>
        /// Copies the procedure ID and its short type name (such as КП) from the procedure record;
        /// both stay unset if the record is missing.
        /// </summary>
        private void FillInitializeProcedureInfo(ManagerProcedureDS procedure, DataTransferProcedureInfo procedureInfo)
        {
            if (procedure.ManagerProcedure.Count > 0)
            {
                Guid procedureId = procedure.ManagerProcedure[0].procedure_id;
                ProcedureDS procedureDs = ProcedureBO.GetById(procedureId);
                if (procedureDs.Procedure.Count > 0)
                {
                    procedureInfo.ProcedureId = procedureDs.Procedure[0].procedure_id;
                    procedureInfo.ProcType = procedureDs.Procedure[0].shortname;
                }
            }
        }

        /// <summary>
        /// Builds the short summary stored in the log row from the non-zero counters, separated by
        /// commas and ending with a dot. With 3 documents and 2 claims the text is "3 суд. акт., 2
        /// ТК."; with nothing loaded, the fixed text is returned.
        /// </summary>
        private string GetDescription()
        {
            StringBuilder sb = new StringBuilder();
            if (_downloadedCourtDocsCount > 0)
                sb.AppendFormat("{0} суд. акт.", _downloadedCourtDocsCount);

            if (_downloadedCourtDatesCount > 0)
            {
                if (sb.Length > 0) sb.Append(", ");
                string word = StringUtils.GetWordEnding(_downloadedCourtDatesCount, "е", "я", "й");
                sb.AppendFormat("{0} суд. заседани{1}", _downloadedCourtDatesCount, word);
            }

            if (_downloadedClaimsCount > 0)
            {
                if (sb.Length > 0) sb.Append(", ");
                sb.AppendFormat("{0} ТК", _downloadedClaimsCount);
            }

            if (_downloadedEfrsbMessagesCount > 0)
            {
                if (sb.Length > 0) sb.Append(", ");
                sb.AppendFormat("{0} efrsb", _downloadedEfrsbMessagesCount);
            }

            if (_downloadedCalendarEventsCount > 0)
            {
                if (sb.Length > 0) sb.Append(", ");
                string word = StringUtils.GetWordEnding(_downloadedCalendarEventsCount, "е", "я", "й");
                sb.AppendFormat("{0} событи{1} Google календаря", _downloadedCalendarEventsCount, word);
            }

            if (_outcomesCount > 0)
            {
                if (sb.Length > 0) sb.Append(", ");
                string word = StringUtils.GetWordEnding(_outcomesCount, "", "а", "ов");
                sb.AppendFormat("{0} расход{1} efrsb", _outcomesCount, word);
            }

            if (sb.Length > 0)
            {
                sb.Append(".");
                return sb.ToString();
            }
            else
            {
                return "ничего не загружено.";
            }
        }

        /// <summary>
        /// Loads every stored court document of the procedure with publish dates normalised.
        /// Failures are logged and rethrown as one Exception, which ends the caller's procedure
        /// step.
        /// </summary>
        private List<CourtDocInfo> GetAllDocs(Guid manProcId)
        {
            try
            {
                var result = CourtDocumentsBO.GetCourtDocList(manProcId, true);
                foreach (var item in result)
                {
                    DateTime publish = item.PublishDate;
                    // Normalisation drops fractions of a second and marks the value UTC without
                    // shifting it: 12:30:15.678 local becomes 12:30:15 UTC.
                    publish = NormalizeCaseBookCourtDocLoadDate(publish, DateTimeKind.Utc);
                    item.PublishDate = publish;
                }
                return result;
            }
            catch (Exception e)
            {
                logger.Error("Ошибка при получении списка всех документов по процедуре: {0}", e);
                throw new Exception("Ошибка при получении списка всех документов по процедуре", e);
            }
        }

        /// <summary>
        /// Rebuilds the value from its components down to seconds, so sub-second parts and the
        /// original Kind are discarded while the clock time stays the same.
        /// </summary>
        private DateTime NormalizeCaseBookCourtDocLoadDate(DateTime loadDate, DateTimeKind utc= DateTimeKind.Utc)
        {
            var dateTimeNormalized = new DateTime(
                loadDate.Year,
                loadDate.Month,
                loadDate.Day,
                loadDate.Hour,
                loadDate.Minute,
                loadDate.Second,
                DateTimeKind.Utc);
            return dateTimeNormalized;
        }

        /// <summary>
        /// Failures are logged and rethrown as one Exception; in DownloadCreditorClaims this
        /// exception is not caught and ends the whole court stage of the run.
        /// </summary>
        private List<CourtCreditorClaim> GetAllCreditorClaims(Guid manProcId)
        {
            try
            {
                return CaseBookCreditorClaimBO.GetClaimsByManProcId(manProcId);
            }
            catch (Exception e)
            {
                logger.InfoFormat("Ошибка при получении списка всех требований по процедуре: {0}", e);
                throw new Exception("Ошибка при получении списка всех требований по процедуре", e);
            }
        }

    }
}
