/*
 * Runs one data-exchange session for one manager and a chosen set of procedures, on a background
 * worker. The constructor loads the manager and builds the per-procedure info. StartDataTransfer
 * opens a database log record and a log file, then starts TransferWorkerDoWork. That method runs a
 * fixed sequence of stages, each switched on by a setting and skipped once _cancelFlag is set.
 * Every stage reports through SendLogMessage and SendError, which write to the log file and raise
 * MessageSent or ErrorSent. TransferWorkerRunWorkerCompleted closes the file, stores a summary of
 * the counters and raises DataTransferFinished with OK, Cancel or Error.
 */
using gartaro.datamart;
using valvinia.mod.evrono.binded;
using GARTARO.Data.CS.FedresursMessages.LoadFedresursMessages;
using GARTARO.Domain;
using ClaimInclusionEstimates;
using ClaimReceiptEstimates;
using Exposure;
using Interop.Datamart;
using Interop.Mimelio.DebtorAnalytics;
using log4net;
using MeetingEstimates;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Common.CS;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.DataExchange.DataTransferForm.ContentSyncModel;
using OBVEVO.DataExchange.DatamartExport;
using OBVEVO.DataExchange.Events;
using OBVEVO.Domain.Debtor;
using OBVEVO.Interop.GoogleCalendarSync;
using OBVEVO.SharpUtils.FileHelper;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Net;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using AnalyticsModel = Interop.Mimelio.DebtorAnalytics.Model;

namespace OBVEVO.DataExchange
{
    /// <summary>
    /// One instance serves one manager. _procedureList is built once in the constructor.
    /// StartDataTransfer resets the counters and the cancel state each time it is called, so the
    /// same instance can run another session over the same procedures.
    /// </summary>
    public class DataTransfer
    {
        /// <summary>
        /// 1024 * 1024 * 1024 = 1073741824 still fits in an int. StringSizeRepresentation compares
        /// these three constants against long values, so they are widened there.
        /// </summary>
        private const int GB = 1024 * 1024 * 1024;

        private const int MB = 1024 * 1024;

        private const int KB = 1024;

        /// <summary>
        /// This log4net logger takes technical details such as stack traces, URLs and response
        /// bodies. The user-facing text goes through SendLogMessage and SendError instead.
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(typeof(DataTransfer));

        /// <summary>
        /// Размер порции для скачивания информации о кдл с ЕФРСБ
        /// </summary>
        public const int EFRSB_PROCEDURES_DEBTORS = 100;

        public List<CourtDocInfo> DownloadedDocumentList = new List<CourtDocInfo>();

        /// <summary>
        /// Created in the constructor from the DatamartAPILink setting. The same client is shared
        /// by authorization, UploadToDataMart, the bidding export and
        /// UpdateAfterSendingKmOnExposition, so a successful authorization stays in effect for the
        /// later datamart calls of the session.
        /// </summary>
        private gartaro.datamart.Client _dataMartClient;

        /// <summary>
        /// Filled by GetManagerInfo before SetProcedures runs, because CheckAllowedDatamartOfert
        /// reads AllowDatamartOffert while the procedure list is being built.
        /// </summary>
        private DataTransferManagerInfo _managerInfo;

        /// <summary>
        /// Holds only the procedures that SetProcedures could fill without an exception. Every
        /// stage iterates this list, or a filtered copy of it.
        /// </summary>
        private List<DataTransferProcedureInfo> _procedures;

        private DataTransferSettings _dataTransferSettings;

        /// <summary>
        /// A new BackgroundWorker is created on each StartDataTransfer. The completion handler
        /// unsubscribes itself from the worker.
        /// </summary>
        private BackgroundWorker _transferWorker;

        /// <summary>
        /// Primary key of the DataExchangeLog row inserted in OnStartStop. WriteLog uses it at
        /// completion to store the summary and the finish time.
        /// </summary>
        private Guid _userLogId;

        /// <summary>
        /// Open only between a successful OnStartStop and TransferWorkerRunWorkerCompleted. While
        /// it is null, messages still reach the MessageSent and ErrorSent subscribers but are not
        /// written to a file.
        /// </summary>
        private StreamWriter _logWriter;

        /// <summary>
        /// Written by CancelStart, usually on the caller's thread, and read on the worker thread.
        /// Volatile makes the new value visible to the worker without a lock.
        /// </summary>
        private volatile bool _cancelFlag = false;

        /// <summary>
        /// Set per procedure by SendKmForBiddingOfProcedure. The exposure event handlers
        /// DataExchange_DidSendObjectInfo and DataExchange_WillSendDeleteAttachmentList read it, so
        /// it must point at the procedure being sent while those events fire.
        /// </summary>
        private ProcedureExposureSource _attachedFilesInfoProvider;

        /// <summary>
        /// Обработчик сообщений о процессе обмена данными
        /// </summary>
        public event Action<string> MessageSent = delegate { };

        /// <summary>
        /// Обработчик ошибок возникающих во время обмена данными
        /// </summary>
        public event Action<string> ErrorSent = delegate { };

        /// <summary>
        /// Обработчик события о завершении обмена данными
        /// </summary>
        public event Action<DataTransferResult> DataTransferFinished = null;

        /// <summary>
        /// When false, the two background report stages (Word report and e-mail to creditors) are
        /// skipped even if their settings are on.
        /// </summary>
        public bool IsStartFromDataTransferConsole { get; set; }

        /// <summary>
        /// Sum of the values returned by FedresursMessageLoader.LoadMessages for every portion.
        /// FormBusinessProcessOperationResult reports it as the efrsb count.
        /// </summary>
        private int _addedEvents = 0;

        /// <summary>
        /// Incremented only in OnDownloaded, so only events raised through DownloadedFromGoogle are
        /// counted, not events sent to Google or updated there.
        /// </summary>
        private int _addedGEvents = 0;

        /// <summary>
        /// Incremented once per AddedOutcome event, so it counts outcomes that were actually added.
        /// Duplicates reported through SkippedDublicateOutcome are not counted.
        /// </summary>
        private int _addedElrolorOutcomes = 0;

        /// <summary>
        /// Unsignalled from StartDataTransfer until the worker enters TransferWorkerDoWork, or
        /// until OnStartStop fails. CancelStart waits on it, so a cancel request cannot set the
        /// flag before the worker starts, and then be wiped by the flag reset in StartDataTransfer.
        /// </summary>
        private ManualResetEvent _cancelSignalWaitHandle = new ManualResetEvent(false);

        /// <summary>
        /// Win32 CopyFile. Callers prefix the source with \\?\ so that paths longer than MAX_PATH
        /// are accepted. Because failIfExists is passed as true, an existing destination is left
        /// untouched and the call returns false. Callers check the destination with File.Exists
        /// instead of reading this result.
        /// </summary>
        [DllImport("kernel32.dll", EntryPoint = "CopyFile", CharSet = CharSet.Unicode, SetLastError = true)]
        private static extern bool CopyFile(string existingFileName, string newFileName, bool failIfExists);

        /// <summary>
        /// The order matters. GetManagerInfo throws ArgumentException when the manager row is
        /// missing, and it must run before SetProcedures, because SetProcedures ends with
        /// CheckAllowedDatamartOfert, which reads _managerInfo.
        /// </summary>
        public DataTransfer(DataTransferSettings dtSettings)
        {
            // Ensures the logs root exists before any session, because OnStartStop later combines
            // relative log paths with that root.
            OBVEVO.Data.BO.FileStorageBO.CreateDataTransferLogsFolder();
            string datamartLink = OBVEVO.Common.Settings.Instance.DatamartAPILink;
            DataMartClient = new gartaro.datamart.Client(datamartLink);

            _dataTransferSettings = dtSettings;
            _managerInfo = GetManagerInfo(_dataTransferSettings.ManagerId);
            SetProcedures(_dataTransferSettings.Procedures.ToList());
            // If the manager has not accepted the datamart offer, the settings-level bidding flag
            // is cleared. The bidding stage is then skipped entirely, just as
            // CheckAllowedDatamartOfert clears the per-procedure upload flags.
            if (!_managerInfo.AllowDatamartOffert)
            {
                _dataTransferSettings.SendKmForBidding = false;
            }
        }

        private gartaro.datamart.Client DataMartClient
        {
            get { return _dataMartClient; }
            set { _dataMartClient = value; }
        }

        private List<DataTransferProcedureInfo> _procedureList
        {
            get { return _procedures; }
            set { _procedures = value; }
        }

        private Guid _manProcId { get; set; }

        #region LogMessage
        /// <summary>
        /// With showMessage true the text gets a "dd.MM.yyyy HH:mm:ss" timestamp and a tab. With
        /// false it is passed as is, which suits continuation lines. The line goes to the file
        /// first, if one is open, and then to MessageSent. MessageSent starts with an empty
        /// delegate, so raising it with no subscribers does not throw.
        /// </summary>
        private void SendLogMessage(bool showMessage, string message)
        {
            DateTime now = DateTime.Now;
            string fullMessage = string.Empty;

            if (showMessage)
            {
                string time = now.ToString("dd.MM.yyyy") + " " + now.ToString("HH:mm:ss");
                fullMessage = string.Format("{0}\t{1}", time, message);
            }
            else
            {
                fullMessage = message;
            }

            if (_logWriter != null)
                _logWriter.WriteLine(fullMessage);

            MessageSent(fullMessage);
        }

        private void SendLogMessage(string message)
        {
            SendLogMessage(true, message);
        }

        /// <summary>
        /// The text is passed through string.Format, so a message containing literal braces must be
        /// escaped as {{ }} or it throws FormatException.
        /// </summary>
        private void SendLogMessage(string format, params object[] args)
        {
            SendLogMessage(string.Format(format, args));
        }
        #endregion

        #region ErrorSent
        /// <summary>
        /// Same formatting and file output as SendLogMessage, but raises ErrorSent. Info lines and
        /// error lines therefore end up interleaved in the same log file, in the order they were
        /// sent.
        /// </summary>
        private void SendErrorLogMessage(bool showMessage, string message)
        {
            DateTime now = DateTime.Now;
            string fullMessage = string.Empty;

            if (showMessage)
            {
                string time = now.ToString("dd.MM.yyyy") + " " + now.ToString("HH:mm:ss");
                fullMessage = string.Format("{0}\t{1}", time, message);
            }
            else
            {
                fullMessage = message;
            }

            if (_logWriter != null)
                _logWriter.WriteLine(fullMessage);

            ErrorSent(fullMessage);
        }

        /// <summary>
        /// Параметр showMessage всегда true, для публичного вызова метода
        /// </summary>
        /// <param name="error"></param>
        public void SendError(string error)
        {
            SendErrorLogMessage(true, error);
        }

        /// <summary>
        /// Параметр showMessage всегда true, для публичного вызова метода
        /// </summary>
        /// <param name="format"></param>
        /// <param name="args"></param>
        public void SendError(string format, params object[] args)
        {
            // The format overload lets callers pass arguments directly. SendErrorLogMessage is
            // private, so outside code always gets timestamped error lines.
            SendError(string.Format(format, args));
        }
        #endregion
        

        private void OnExportDataImportException(object sender, DataExchangeImportExceptionEventArgs e)
        {
            SendError(e.Error.Message);
        }

        private void OnBytesLoaded(object sender, BytesLoadedEventArgs e)
        {
            // LoadedCount is divided by 1024L using integer division, so 1536 bytes is shown as 1
            // КБ and anything under 1024 bytes as 0 КБ.
            SendLogMessage(string.Format("> {0} ({1} КБ)", e.Path, e.LoadedCount / 1024L));
        }

        private void OnFileLoadFailed(object sender, FileLoadFailedEventArgs e)
        {
            StringBuilder message = new StringBuilder();
            message
                .AppendFormat("Не удалось сохранить файл по пути: \"{0}\".", e.FilePath)
                .Append(" Возможно файл по указанному пути уже присутствует и он открыт.");

            SendError(message.ToString());
        }

        /// <summary>
        /// Turns the cancel flag into a DataTransferCancelledException. TransferWorkerDoWork
        /// catches it and reports Cancel. The method is also passed as a callback to the EFRSB
        /// processors and the report schedulers, so they can stop in the middle of their own loops.
        /// </summary>
        private void ThrowIfTransferCancelled()
        {
            if (_cancelFlag)
            {
                throw new DataTransferCancelledException();
            }
        }

        /// <summary>
        /// DatamartAuthHelper decides the method. If password login is possible for this manager, a
        /// password login is tried, whatever the account category. Otherwise the electronic-licence
        /// token from the settings is used.
        /// </summary>
        private bool AuthOnDataMart()
        {
            DatamartAuthHelper authHelper = new DatamartAuthHelper(DB.g_Connection);
            if (authHelper.CanAuthByPassword(_managerInfo.Id))
            {
                return AuthByPassword(authHelper);
            }
            else
            {
                return AuthByToken(authHelper);
            }
        }

        /// <summary>
        /// The handler is attached only for this attempt, so the URL and the masked credentials are
        /// written to the log just as the helper starts the password login. The method returns the
        /// helper's result unchanged, after reporting success or a wrong login or password.
        /// </summary>
        private bool AuthByPassword(DatamartAuthHelper authHelper)
        {
            authHelper.AuthByPasswordStarted += OnAuthByPasswordStarted;
            bool result = authHelper.TryAuthByPassword(DataMartClient, _managerInfo.Id);
            if (result)
            {
                SendLogMessage("..авторизовались успешно.");
            }
            else
            {
                SendError("Не удалось авторизоваться на витрине данных по причине: \"Неверный логин или пароль\".");
            }
            authHelper.AuthByPasswordStarted -= OnAuthByPasswordStarted;
            return result;
        }

        /// <summary>
        /// Logs the datamart URL and the contract number, then asks the helper to log in with the
        /// token and the manager data. The result goes to the caller unchanged after a success or
        /// error line.
        /// </summary>
        private bool AuthByToken(DatamartAuthHelper authHelper)
        {
            bool isEnterprise = _dataTransferSettings.ProductEdition == "Enterprise";
            string contractNumber = _dataTransferSettings.ContractNumber;
            SendLogMessage(string.Format("Авторизуемся на витрине по адресу: {0},", DataMartClient.base_url));
            SendLogMessage(string.Format("по договору {0} с помощью токена электронной лицензии..", contractNumber));
            bool res = authHelper.TryAuthByTokenWithManagerData(DataMartClient, _managerInfo.Id, _dataTransferSettings.Token, contractNumber);
            if (res)
            {
                SendLogMessage("..авторизовались успешно.");
            }
            else
            {
                SendError("Не удалось авторизоваться на витрине данных по токену электронной лицензии.");
            }
            return res;
        }

        /// <summary>
        /// The category "manager" is shown as АУ. Any other category is shown as a buyer login. The
        /// password is never printed: the third placeholder always gets a fixed run of asterisks.
        /// </summary>
        private void OnAuthByPasswordStarted(string login, string authCategory)
        {
            SendLogMessage(string.Format("Авторизуемся на витрине по адресу: {0},", DataMartClient.base_url));
            SendLogMessage(string.Format("как {0} по логину {1} и паролю {2} ..",
                authCategory.Equals("manager") ? "АУ" : "покупатель LORDATEC",
                login,
                "**********")
            );
        }

        /// <summary>
        /// Reads the process-wide ServicePointManager.SecurityProtocol flags and returns true when
        /// TLS 1.1 or TLS 1.2 is enabled.
        /// </summary>
        private bool CheckTlsVersion()
        {
            SecurityProtocolType Tls_1_1 = SecurityProtocolType.Tls11;
            SecurityProtocolType Tls_1_2 = SecurityProtocolType.Tls12;
            return ServicePointManager.SecurityProtocol.HasFlag(Tls_1_1) || ServicePointManager.SecurityProtocol.HasFlag(Tls_1_2);
        }

        /// <summary>
        /// Only 401 gets its own text. Every other status, including 500, is described as an
        /// internal datamart server error. The cause is sent with showMessage false, so it follows
        /// the timestamped line as a plain continuation line.
        /// </summary>
        private void DisplayErrorDescriptionByStatusCode(HttpStatusCode statusCode)
        {
            string errorText = string.Empty;
            switch (statusCode)
            {
                case HttpStatusCode.Unauthorized:
                    errorText = "Не пройдена авторизация";
                    break;
                case HttpStatusCode.InternalServerError:
                default:
                    errorText = "Внутренняя ошибка сервера витрины данных";
                    break;
            }
            SendError("Произошла ошибка при отправке данных на витрину по причине: ");
            SendErrorLogMessage(false, string.Format("\"{0}\"", errorText));
        }

        /// <summary>
        /// Writes only to the technical log; the user messages are sent by the callers. Trailing
        /// dots are trimmed from the title so that the appended "." leaves a single period. With a
        /// response, the URL, the numeric status and the body read by HTTPResponseReader are
        /// logged. Without a response, the cause is recorded as a network connection problem.
        /// </summary>
        private void HandleWebException(WebException e, string title)
        {
            if(title == null)
                throw new ArgumentNullException("title");

            string _title = title.TrimEnd('.');

            if (e.Response != null)
            {
                HttpWebResponse response = (HttpWebResponse)e.Response;
                string url = response.ResponseUri.ToString();
                int httpErrorCode = (int)response.StatusCode;
                StringBuilder message = new StringBuilder();
                message.AppendFormat("{0}.", _title);
                message.AppendFormat(" Ссылка: {0}", url);
                message.AppendFormat(", Код ответа: {0}", httpErrorCode);
                string resp = HTTPResponseReader.ReadResponse(response);
                message.AppendFormat(", Ответ: {0}", resp);
                message.Append(".");

                log.Error(message.ToString(), e);
                return;
            }
            else
            {
                string message = string.Format("{0}. Проблемы с подключением к сети \"Интернет\".", _title);
                log.Error(message, e);
            }
        }

        /// <summary>
        /// Sends the data of each procedure that has at least one datamart flag. Each procedure is
        /// handled on its own: an archive build error, a datamart error text, a deserialization
        /// failure or a WebException skips only that procedure. A null response is the exception.
        /// It throws a plain Exception that neither catch here handles, so it ends the whole
        /// session as Error in TransferWorkerDoWork.
        /// </summary>
        private void UploadToDataMart()
        {
            // Without a registry number that parses as a positive int, nothing is uploaded for any
            // procedure. Only the instruction message is shown.
            if (!IsAuthorCorrect(_managerInfo.ElrolorRegNum))
            {
                SendError("В свойствах АУ не указан Ваш номер в реестре АУ на ЕФРСБ. Обратитесь в Ваше СРО, чтобы узнать номер, а затем обратитесь в тех. поддержку LORDATEC, чтобы занести номер.");
                return;
            }

            // This is the same predicate TransferWorkerDoWork uses to decide whether to authorize
            // at all. If one changes, the other must change with it, or the session may authorize
            // with nothing to send, or skip authorization while there is data.
            List<DataTransferProcedureInfo> fileServerProcedures = _procedureList.Where(p => p.AllowSendRegistryToDatamart || p.AllowSendReportToDatamart || p.AllowSendKmToDatamart || p.AllowSendRttToDatamart).ToList();

            System.Web.Script.Serialization.JavaScriptSerializer jsSerializer = new System.Web.Script.Serialization.JavaScriptSerializer();
            SendLogMessage("Передаём данные по выбранным процедурам на витрину:");
            for (int i = 0; i < fileServerProcedures.Count; i++)
            {
                // Checked once per procedure. The exception leaves the loop and the whole method,
                // so the remaining procedures are not sent.
                ThrowIfTransferCancelled();
                DataTransferProcedureInfo procedureInfo = fileServerProcedures[i];
                DebtorInfo debtorInfo = procedureInfo.DebtorInfo;
                SendLogMessage(string.Format("{0}) Готовим данные {1} \"{2}\"..", i + 1, procedureInfo.ProcType, procedureInfo.DebtorInfo.FullName));

                byte[] archiveInBytes = null;

                try
                {
                    // A null result is a valid outcome. The following branches treat it as "the
                    // data already sent is still current", and then only a marking upload is made
                    // without an archive.
                    archiveInBytes = ExportDataPrepare.TryBuildDataMartArchieve(_managerInfo, procedureInfo, debtorInfo);
                }
                catch (Exception e)
                {
                    SendError(e.Message);
                    continue;
                }

                gartaro.datamart.Client.UploadResponce res = null;
                try
                {
                    if (archiveInBytes != null)
                    {
                        SendLogMessage(string.Format("Отправляем данные на витрину, {0}..", procedureInfo.AllowCTB ? "с обменом" : "без обмена"));
                    }
                    else
                    {
                        SendLogMessage("Переданное на витрину актуально, отмечаем это..");
                    }

                    // The upload info is built even when archiveInBytes is null, because the
                    // marking request still has to identify the manager, the debtor and the
                    // procedure.
                    gartaro.datamart.Client.UploadInfo uploadInfo = ExportDataPrepare.BuildDataMartUploadInfo(_dataTransferSettings.AMAVersion, _managerInfo, procedureInfo, archiveInBytes);
                    log.Debug("Начало Datamart Upload");
                    // Only when debug logging is on, the GalteNor login and password are replaced
                    // with asterisks for serialization and then restored. They must be restored
                    // before Upload, because the same uploadInfo object is sent right after.
                    if (log.IsDebugEnabled)
                    {
                        if (uploadInfo.manager.GalteNorAccount != null)
                        {
                            string secretLogin = uploadInfo.manager.GalteNorAccount.login;
                            string secretPassword = uploadInfo.manager.GalteNorAccount.password;
                            uploadInfo.manager.GalteNorAccount.login = "****";
                            uploadInfo.manager.GalteNorAccount.password = "****";
                            log.DebugFormat("АУ: {0}", jsSerializer.Serialize(uploadInfo.manager));
                            uploadInfo.manager.GalteNorAccount.login = secretLogin;
                            uploadInfo.manager.GalteNorAccount.password = secretPassword;
                        }
                        else
                        {
                            log.DebugFormat("АУ: {0}", jsSerializer.Serialize(uploadInfo.manager));
                        }
                        log.DebugFormat("Должник: {0}", jsSerializer.Serialize(uploadInfo.debtor));
                        log.DebugFormat("Данные о процедуре: {0}", jsSerializer.Serialize(uploadInfo.procedure));
                        log.DebugFormat("Версия LORDATEC: {0}", uploadInfo.GartaroVersion);
                        log.DebugFormat("Обмениваться с Bankro.TECH: {0}", uploadInfo.allow_ctb);
                    }
                    // The timestamp is taken after Upload returns, so the error log shows when the
                    // response arrived, not when the request started.
                    res = DataMartClient.Upload(uploadInfo);
                    DateTime uploadTime = DateTime.Now;
                    log.Debug("Окончание Datamart Upload");

                    // Four outcomes: a response with an archive checks error_text; a response
                    // without an archive only reports the marking; a null response throws. A
                    // response with an error_text is reported to the user and logged with the
                    // rebuilt request URL.
                    if (res != null && archiveInBytes != null)
                    {
                        if (!string.IsNullOrEmpty(res.error_text))
                        {
                            string fullUri = GetFullUrl(uploadInfo);
                            log.ErrorFormat("Произошла ошибка при отправке данных на витрину, \r\nпричина: {0}, \r\nссылка: {1}, \r\nдата-время запроса: {2}", res.error_text, fullUri, uploadTime.ToString("yyyy-MM-ddTHH:mm:sszzz"));
                            SendError("Произошла ошибка при отправке данных на витрину по причине: ");
                            SendError(string.Format("\"{0}\"", res.error_text));
                        }
                        else
                        {
                            SendLogMessage("..данные успешно отправлены на витрину.");
                        }
                    }
                    else
                    {
                        if (res != null && archiveInBytes == null)
                        {
                            SendLogMessage("..успешно отметили на витрине что данные актуальны.");
                        }
                        else
                        {
                            throw new Exception("Сервер витрины данных недоступен.");
                        }
                    }

                    // Login and password from the response, and the file hash, are kept only when
                    // the upload reports no error.
                    if (res != null && string.IsNullOrEmpty(res.error_text))
                    {
                        // Runs for both full uploads and marking uploads without error text. The
                        // stored hash and the ExportedToDataMart flag then match what the datamart
                        // has, and the login and password returned by the datamart are kept on the
                        // procedure info.
                        DataExchangeBO.UpdateDataMartFileHash(procedureInfo.DataMartFileHash, procedureInfo.ManProcID);
                        procedureInfo.ExportedToDataMart = true;
                        procedureInfo.Login = res.login;
                        procedureInfo.Password = res.password;
                    }
                }
                catch (gartaro.datamart.Client.Exception e)
                {
                    // This client exception is treated as a failure to read the response after
                    // sending, so the user is told the result could not be read rather than that
                    // the send failed.
                    log.Error("Витрина данных: Ошибка при десериализации полученного ответа, после отправки данных на витрину.", e);
                    SendError("Произошла ошибка при чтении данных о результатах отправки данных на витрину.");
                }
                catch (WebException e)
                {
                    // The user gets a short cause: the HTTP status description when the response
                    // is an HttpWebResponse, otherwise the generic server error, or a network
                    // problem when there is no response. HandleWebException then logs the full
                    // details.
                    if (e.Response != null)
                    {
                        if (e.Response is HttpWebResponse)
                        {
                            HttpWebResponse response = (HttpWebResponse)e.Response;
                            DisplayErrorDescriptionByStatusCode(response.StatusCode);
                        }
                        else
                        {
                            DisplayErrorDescriptionByStatusCode(HttpStatusCode.InternalServerError);
                        }
                    }
                    else
                    {
                        SendError("Произошла ошибка при отправке данных на витрину по причине: проблемы с подключением к сети \"Интернет\".");
                    }
                    HandleWebException(e, "Произошла ошибка при отправке данных на витрину");
                }
            }
        }

        /// <summary>
        /// Rebuilds the request URL only for the error log. The GalteNor account is masked, and
        /// values are appended without URL encoding.
        /// </summary>
        private string GetFullUrl(gartaro.datamart.Client.UploadInfo uploadInfo)
        {
            StringBuilder uploadInfoUrl = new StringBuilder();
            uploadInfoUrl.Append(DataMartClient.base_url.TrimEnd('/'));
            // TrimEnd('/') keeps a single slash before the method name when base_url ends with
            // one. The string is only for logging and is never requested.
            uploadInfoUrl.AppendFormat("/UploadProcedureInfo?ctb_allow={0}", uploadInfo.allow_ctb);
            if (!string.IsNullOrEmpty(uploadInfo.GartaroVersion))
                uploadInfoUrl.AppendFormat("&ama-version={0}", uploadInfo.GartaroVersion);
            uploadInfoUrl.AppendFormat("&manager[name]={0}", uploadInfo.manager.name);
            uploadInfoUrl.AppendFormat("&manager[surname]={0}", uploadInfo.manager.surname);
            uploadInfoUrl.Append("&manager[patronymic]=").Append(uploadInfo.manager.patronymic);
            uploadInfoUrl.Append("&manager[efrsb_number]=").Append(uploadInfo.manager.efrsb_number);
            if (!string.IsNullOrEmpty(uploadInfo.manager.inn))
                uploadInfoUrl.Append("&manager[inn]=").Append(uploadInfo.manager.inn);
            if (uploadInfo.manager.GalteNorAccount != null)
                uploadInfoUrl.Append("&manager[bt]=").Append("********");
            uploadInfoUrl.Append("&debtor[name]=").Append(uploadInfo.debtor.name);
            uploadInfoUrl.Append("&debtor[inn]=").Append(uploadInfo.debtor.inn);
            uploadInfoUrl.Append("&debtor[ogrn]=").Append(uploadInfo.debtor.ogrn);
            uploadInfoUrl.Append("&debtor[snils]=").Append(uploadInfo.debtor.snils);
            uploadInfoUrl.Append("&procedure[type]=").Append(uploadInfo.procedure.type);
            uploadInfoUrl.Append("&procedure[case_number]=").Append(uploadInfo.procedure.case_number);
            return uploadInfoUrl.ToString();
        }

        /// <summary>
        /// Only digits that parse to a positive Int32 pass. For example "123" passes, while "0",
        /// "-5", "12a", an empty string and numbers above Int32.MaxValue fail. TryParse leaves res
        /// at 0 on failure.
        /// </summary>
        private bool IsAuthorCorrect(string authorCode)
        {
            if (string.IsNullOrEmpty(authorCode))
                return false;

            int res = 0;
            Int32.TryParse(authorCode, out res);
            return res > 0;
        }

        /// <summary>
        /// Loads new EFRSB messages for every procedure whose debtor has a name and at least one of
        /// INN, OGRN or SNILS. Debtor IDs are sent to the loader in portions of
        /// EFRSB_PROCEDURES_DEBTORS (100). For example, 250 valid debtors are loaded as 100, 100
        /// and then 50. The finally block detaches all nine handlers, even when the loader throws.
        /// </summary>
        public void LoadNewEfrsbMessage()
        {
            FedresursMessageLoader messageLoader = null;
            try
            {
                messageLoader = new FedresursMessageLoader(OBVEVO.Data.DB.g_Connection);
                messageLoader.StartLoadMessagesByDebtors += OnStartLoadMessagesByDebtors;
                messageLoader.StartLoadMessages += OnStartLoadMessages;
                messageLoader.FinishedLoadMessages += OnFinishedLoadMessages;
                messageLoader.SavedMessages += OnSavedMessages;
                messageLoader.FinishedLoadMessagesByDebtors += OnFinishedLoadMessagesByDebtors;
                messageLoader.FailedLoadMessages += OnFailedLoadMessages;
                // Three different loader failures share OnFailedDebtorDataLoad, so the user sees
                // the same support message for an unexpected error, a debtor data failure and a
                // save failure.
                messageLoader.UnexpectedError += OnFailedDebtorDataLoad;
                messageLoader.FailedDebtorDataLoad += OnFailedDebtorDataLoad;
                messageLoader.FailedMessagesSave += OnFailedDebtorDataLoad;
                
                int portionSize = DataTransfer.EFRSB_PROCEDURES_DEBTORS;
                List<Guid> procIdList = new List<Guid>();
                List<DataTransferProcedureInfo> validProcs = new List<DataTransferProcedureInfo>();

                // Makes sure the "will be skipped for" header is printed once, before the first
                // skipped procedure, whether it was skipped for a missing name or for missing
                // identifiers.
                bool isAnyDebtorEmpty = false;

                foreach (DataTransferProcedureInfo proc in _procedureList)
                {
                    // A null name stays null and a whitespace-only name becomes empty. Either one
                    // counts as missing in the check below.
                    string shortNameDebtor = proc.DebtorInfo.ShortName?.Trim();
                    string fullNameDebtor = proc.DebtorInfo.FullName?.Trim();

                    if (string.IsNullOrEmpty(shortNameDebtor) && string.IsNullOrEmpty(fullNameDebtor))
                    {
                        if (!isAnyDebtorEmpty)
                        {
                            SendLogMessage("Загрузка сообщений ЕФРСБ будет пропущена для:");
                            isAnyDebtorEmpty = true;
                        }
                        SendLogMessage("  > процедура № \"{0}\" — заполните ФИО или название организации должника.", proc.CaseNo);
                        continue;
                    }

                    // Identifiers are not trimmed, so a value made only of spaces counts as
                    // present here.
                    string inn = proc.DebtorInfo.INN;
                    string ogrn = proc.DebtorInfo.OGRN;
                    string snils = proc.DebtorInfo.SNILS;

                    if (string.IsNullOrEmpty(inn) && string.IsNullOrEmpty(ogrn) && string.IsNullOrEmpty(snils))
                    {
                        if (!isAnyDebtorEmpty)
                        {
                            SendLogMessage("Загрузка сообщений ЕФРСБ будет пропущена для:");
                            isAnyDebtorEmpty = true;
                        }
                        // The short name is used, and the full name only when the short name is
                        // null.
                        SendLogMessage("  > процедура \"{0}\", {1} — заполните ИНН, ОГРН или СНИЛС.", shortNameDebtor ?? fullNameDebtor, proc.ProcType);
                        continue;
                    }

                    validProcs.Add(proc);
                }

                foreach (DataTransferProcedureInfo procInfo in validProcs)
                {
                    // The debtor ID is collected, not the procedure ID. Two procedures of the same
                    // debtor put the same ID into a portion twice.
                    procIdList.Add(procInfo.DebtorInfo.ID);
                    bool isLoadingNeeded = (procIdList.Count == portionSize);
                    if(isLoadingNeeded)
                    {
                        // The loader's return value is added to _addedEvents, which later becomes
                        // the efrsb count in the session summary. The list is cleared so the next
                        // portion starts empty.
                        _addedEvents += messageLoader.LoadMessages(procIdList, _dataTransferSettings.ManagerId, _dataTransferSettings.Token);
                        procIdList.Clear();
                    }
                }
                // Sends the final partial portion. When the valid count is an exact multiple of
                // 100, the list is already empty here and no extra call is made.
                bool isLastPortionExist = procIdList.Count > 0;
                if (isLastPortionExist)
                {
                    _addedEvents += messageLoader.LoadMessages(procIdList, _dataTransferSettings.ManagerId, _dataTransferSettings.Token);
                }
            }
            finally
            {
                if (messageLoader != null)
                {
                    messageLoader.StartLoadMessagesByDebtors -= OnStartLoadMessagesByDebtors;
                    messageLoader.StartLoadMessages -= OnStartLoadMessages;
                    messageLoader.FinishedLoadMessages -= OnFinishedLoadMessages;
                    messageLoader.SavedMessages -= OnSavedMessages;
                    messageLoader.FinishedLoadMessagesByDebtors -= OnFinishedLoadMessagesByDebtors;
                    messageLoader.FailedLoadMessages -= OnFailedLoadMessages;
                    messageLoader.UnexpectedError -= OnFailedDebtorDataLoad;
                    messageLoader.FailedDebtorDataLoad -= OnFailedDebtorDataLoad;
                    messageLoader.FailedMessagesSave -= OnFailedDebtorDataLoad;
                }
            }
        }

        private void OnStartLoadMessagesByDebtors(int count)
        {
            SendLogMessage("Загрузка и сохранение объявлений ЕФРСБ по должникам (количество должников {0})..", count);
        }

        private void OnStartLoadMessages(int count)
        {
            SendLogMessage("  Загрузка объявлений (количество объявлений {0})..", count);
        }

        private void OnFinishedLoadMessages()
        {
            SendLogMessage("  ..Объявления успешно загружены");
        }

        private void OnSavedMessages(int count, string debtor)
        {
            // StringUtils.GetWordEnding gets the three possible Russian endings for count and
            // returns the one that matches it.
            SendLogMessage("  Сохранено {0} объявлен{1} ЕФРСБ по должнику \"{2}\".", count, StringUtils.GetWordEnding(count, "ие", "ия", "ий"), debtor);
        }

        private void OnFinishedLoadMessagesByDebtors()
        {
            SendLogMessage("..Загрузка объявлений ЕФРСБ по должникам успешно завершена.");
        }

        /// <summary>
        /// The exception itself is neither shown nor logged. The user only gets the fixed text
        /// suggesting the service may be down and the exchange should be retried later.
        /// </summary>
        private void OnFailedLoadMessages(Exception e)
        {
            StringBuilder error = new StringBuilder();
            error.Append("..Произошла ошибка при получении объявлений с информационной системы mimelio.ru, ");
            error.Append("возможно сервис недоступен из-за технических работ. ");
            error.Append("Попробуйте провести обмен данными позже.");
            SendError(error.ToString());
        }

        private void OnFailedDebtorDataLoad(Exception e)
        {
            SendError("Произошла ошибка при загрузке объявлений ЕФРСБ, обратитесь в тех. поддержку.");
        }

        /// <summary>
        /// Unlike most stages, this loop returns quietly when cancel is set instead of throwing.
        /// TransferWorkerDoWork then skips the remaining stages through its own flag checks, and
        /// its final check reports Cancel.
        /// </summary>
        private void CreatePlanningTasks()
        {
            foreach (DataTransferProcedureInfo procedureInfo in _procedureList)
            {
                if (_cancelFlag) return;
                CreatePlanningTasksAsync(procedureInfo);
            }
        }

        /// <summary>
        /// Works synchronously on the worker thread. Any exception is logged and reported, and only
        /// this procedure's tasks are lost. The caller's loop goes on to the next procedure.
        /// </summary>
        private void CreatePlanningTasksAsync(DataTransferProcedureInfo procInfo)
        {
            try
            {
                Guid manProcID = procInfo.ManProcID;
                SendLogMessage("Добавляем задачи в разделе \"Планирование\" по объявлениям ЕФРСБ");
                SendLogMessage("для должника \"{0}\"..", procInfo.DebtorInfo.ShortName);
                //добавление задач от торгов
                List<Appointment> ta = ElrolorAppointmentsBO.AddTradeAppointments(manProcID, procInfo.DebtorInfo.ID);
                //добавление задач от собраний
                List<Appointment> ma = ElrolorAppointmentsBO.AddMeetingAppointments(manProcID, procInfo.DebtorInfo.ID);
                //вывод результата в лог

                int appCnt = ta.Count + ma.Count;
                if (appCnt > 0)
                {
                    // Trade appointments are listed first, then meeting appointments, each with
                    // its date formatted as dd.MM.yyyy.
                    foreach (Appointment app in ta.Concat(ma))
                    {
                        SendLogMessage("  > {0} {1}", app.ShortDescription, app.AppointmentDate.ToString("dd.MM.yyyy"));
                    }
                    SendLogMessage("..задачи успешно добавлены в раздел планирование.");
                }
                else
                {
                    SendLogMessage("..нет объявлений ЕФРСБ для создания задач.");
                }
            }
            catch (Exception e)
            {
                log.Error("Обмен данных: Произошла ошибка при создании задач по сообщениям ЕФРСБ в разделе планирование", e);
                SendError("Произошла ошибка при создании задач по сообщениям ЕФРСБ в разделе планирование.");
            }
        }

        /// <summary>
        /// processIdx numbers the procedures in the log and advances on every path: each early
        /// continue, the preparation catch and the finally after adding. Numbering therefore stays
        /// aligned with the list even when procedures are skipped.
        /// </summary>
        private void AddElrolorOutcomes()
        {
            int processIdx = 1;
            foreach (DataTransferProcedureInfo procedureInfo in _procedureList)
            {
                ThrowIfTransferCancelled();
                SendLogMessage(string.Format("{0}) Добавляем расходы по объявлениям ЕФРСБ для {1} \"{2}\"..", processIdx, procedureInfo.ProcType, procedureInfo.DebtorInfo.ShortName));
                ElrolorOutcomesBO elrolorOutcomesBO;
                try
                {
                    // The checks depend on who pays. Debtor payment needs the debtor account
                    // group, at least one debtor account and an account of type 1. Manager payment
                    // needs only the manager account group. Each missing condition logs its own
                    // reason and skips the procedure.
                    if (procedureInfo.IsDeptorPayer)
                    {
                        // Если выбраны средства должника - создаётся валютная орг операция на д/с должника.
                        // Необходимо наличие учётной группы "Средства должника",
                        // наличие открытого расчётного счета у должника
                        // и хотя бы один счет должника, отмеченный основным.
                        if (!HasDebtorPayerAccountGroup(procedureInfo.ManProcID))
                        {
                            // processIdx is passed as argument {0}, but the text uses only {1} and
                            // {2}. string.Format ignores the extra argument, so the index is not
                            // printed in these skip lines.
                            SendLogMessage(string.Format("..Поскольку учётная группа \"Средства должника\" отсутствует, расходы по объявлениям ЕФРСБ для {1} \"{2}\" добавлены не будут", processIdx, procedureInfo.ProcType, procedureInfo.DebtorInfo.ShortName));
                            processIdx++;
                            continue;
                        }
                        if (!IsDeptorHasSomeOpenedAccounts(procedureInfo.DebtorInfo.ID))
                        {
                            SendLogMessage(string.Format("..Поскольку не зарегистрирован ни один счет должника, расходы по объявлениям ЕФРСБ для {1} \"{2}\" добавлены не будут", processIdx, procedureInfo.ProcType, procedureInfo.DebtorInfo.ShortName));
                            processIdx++;
                            continue;
                        }
                        if (!HasDefaultAccountForPayments(procedureInfo.DebtorInfo.ID))
                        {
                            SendLogMessage(string.Format("..Поскольку ни один из счетов должника не назначен основным, расходы по объявлениям ЕФРСБ для {1} \"{2}\" добавлены не будут", processIdx, procedureInfo.ProcType, procedureInfo.DebtorInfo.ShortName));
                            processIdx++;
                            continue;
                        }
                    }
                    else
                    {
                        // Используем собственные средства АУ - создаются обычные расходы.
                        // Необходимо наличие учётной группы "Собственные средства АУ".
                        if (!HasArbitrManagerAccountGroup(procedureInfo.ManProcID))
                        {
                            SendLogMessage(string.Format("..Поскольку учётная группа \"Собственные средства АУ\" отсутствует, расходы по объявлениям ЕФРСБ для {1} \"{2}\" добавлены не будут", processIdx, procedureInfo.ProcType, procedureInfo.DebtorInfo.ShortName));
                            processIdx++;
                            continue;
                        }
                    }
                }
                catch (Exception e)
                {
                    SendError("Произошла ошибка во время подготовки к добавлению расходов по объявлениям ЕФРСБ");
                    log.Error("Произошла ошибка во время подготовки к добавлению расходов по объявлениям ЕФРСБ", e);
                    processIdx++;
                    continue;
                }
                
                // A new BO per procedure. The two handlers are attached in the try and detached in
                // the finally, so events from one procedure's BO never outlive it. The returned
                // count is not used: the session total comes from OnAddedOutcome.
                elrolorOutcomesBO = new ElrolorOutcomesBO();
                try
                {
                    elrolorOutcomesBO.AddedOutcome += OnAddedOutcome;
                    elrolorOutcomesBO.SkippedDublicateOutcome += OnSkippedDublicateOutcome;
                    //добавление расходов от сообщений efrsb
                    int outcomeCount = elrolorOutcomesBO.AddOutcomesOnElrolorMessages(
                        procedureInfo.ManProcID,
                        procedureInfo.IsDeptorPayer, 
                        _dataTransferSettings.UserId, 
                        _dataTransferSettings.IsConfirmedOutcomes);
                    SendLogMessage(string.Format("..Закончили добавление расходов по объявлениям ЕФРСБ для {0} \"{1}\"", procedureInfo.ProcType, procedureInfo.DebtorInfo.ShortName));
                }
                catch (Exception e)
                {
                    SendError("Произошла ошибка во время добавления расходов по объявлениям ЕФРСБ");
                    log.Error("Произошла ошибка во время добавления расходов по объявлениям ЕФРСБ", e);
                }
                finally
                {
                    elrolorOutcomesBO.AddedOutcome -= OnAddedOutcome;
                    elrolorOutcomesBO.SkippedDublicateOutcome -= OnSkippedDublicateOutcome;
                    processIdx++;
                }
            }
        }

        private void OnAddedOutcome(object sender, OutcomeAddedEventArgs e)
        {
            SendLogMessage(string.Format("> расход от {0} на сумму {1} руб.", e.PaymentDate.ToString("dd.MM.yyyy"), e.Sum));
            // This is the only place _addedElrolorOutcomes grows, so the summary counts
            // AddedOutcome events, not the values returned by AddOutcomesOnElrolorMessages.
            _addedElrolorOutcomes++;
        }

        private void OnSkippedDublicateOutcome(FedresursMsgNumberAccountTransactionInfo info)
        {
            SendLogMessage(string.Format("> пропущен расход по объявлению №{0}, поскольку такой уже зарегистрирован по должнику {1}", info.FedresursMessageNum, info.DebtorName));            
        }

        /// <summary>
        /// Loads every account of the manager procedure and returns true at the first row whose
        /// account_group is 0. Rows with a null group are skipped.
        /// </summary>
        private bool HasArbitrManagerAccountGroup(System.Guid manProcId)
        {
            AccountDS accDs = AccountBO.GetAll(manProcId, null, null);
            AccountDS.AccountRow arbitManagerAccRow = null;
            foreach (AccountDS.AccountRow accRow in accDs.Account)
            {
                if (!accRow.Isaccount_groupNull())
                {
                    if (accRow.account_group == 0)
                    {
                        arbitManagerAccRow = accRow;
                        break;
                    }
                }
            }
            return arbitManagerAccRow != null;
        }

        /// <summary>
        /// The same scan as HasArbitrManagerAccountGroup, but it looks for account_group 1.
        /// </summary>
        private bool HasDebtorPayerAccountGroup(Guid manProcId)
        {
            AccountDS accDs = AccountBO.GetAll(manProcId, null, null);
            AccountDS.AccountRow debtorPayerAccRow = null;
            foreach (AccountDS.AccountRow accRow in accDs.Account)
            {
                if (!accRow.Isaccount_groupNull())
                {
                    if (accRow.account_group == 1)
                    {
                        debtorPayerAccRow = accRow;
                        break;
                    }
                }
            }
            return debtorPayerAccRow != null;
        }

        /// <summary>
        /// True when the debtor has at least one row in DeptorAccount. The second argument of
        /// GetByDeptorId is passed as null.
        /// </summary>
        private bool IsDeptorHasSomeOpenedAccounts(Guid deptorId)
        {
            DeptorAccountDS deptorAccDs = DeptorAccountBO.GetByDeptorId(deptorId, null);
            return deptorAccDs.DeptorAccount.Count > 0;
        }

        /// <summary>
        /// True when the debtor has at least one account of account type 1.
        /// </summary>
        private bool HasDefaultAccountForPayments(Guid deptorId)
        {
            DeptorAccountDS deptorAccDs = DeptorAccountBO.GetByDeptorIdAndAccountType(deptorId, 1);
            return deptorAccDs.DeptorAccount.Count > 0;
        }

        /// <summary>
        /// Returns the shortname of the procedure row, or an empty string when the row is missing
        /// or its shortname is null.
        /// </summary>
        private string GetShortProcedureType(Guid prodecureId)
        {
            ProcedureDS procDs = ProcedureBO.GetById(prodecureId, null, null);
            string procType = string.Empty;
            if (procDs.Procedure.Count > 0)
            {
                procType = (!procDs.Procedure[0].IsshortnameNull() ? procDs.Procedure[0].shortname : string.Empty);
            }
            return procType;
        }

        /// <summary>
        /// Syncs with the Google Calendar of the settings' user. When the calendar is not
        /// authorized, the method returns after a log line. The finally block still runs, and
        /// removing handlers that were never attached has no effect. There is no catch here, so an
        /// exception from the constructor or DoSync reaches TransferWorkerDoWork and ends the
        /// session as Error.
        /// </summary>
        private void AddGoogleEvents()
        {
            GoogleCalendarSync googleCalendar = null;            
            try
            {
                googleCalendar = new GoogleCalendarSync(_dataTransferSettings.UserId);
                if (!googleCalendar.IsAuthorized())
                {
                    SendLogMessage("Поскольку Google календарь не привязан синхронизация с Google календарём проводиться не будет");
                    return;
                }
                googleCalendar.DownloadedFromGoogle += new GoogleCalendarSync.DownloadedFromGoogleEventHandler(OnDownloaded);
                googleCalendar.SentToGoogle += new GoogleCalendarSync.SentToGoogleEventHandler(OnUpdatedGoogleEvent);
                googleCalendar.DownloadStarted += new GoogleCalendarSync.DownloadStartedEventHandler(OnDownloadStarted);
                googleCalendar.DownloadEnded += new GoogleCalendarSync.DownloadEndedEventHandler(OnDownloadEnded);
                googleCalendar.SendingStarted += new GoogleCalendarSync.SendingStartedEventHandler(OnSendingStarted);
                googleCalendar.SendingEnded += new GoogleCalendarSync.SendingEndedEventHandler(OnSendingEnded);
                googleCalendar.SentToGoogleFailed += new GoogleCalendarSync.SentToGoogleFailedEventHandler(OnSendingFailed);
                googleCalendar.UpdateStarted += new GoogleCalendarSync.UpdateStartedEventHandler(OnUpdateStarted);
                googleCalendar.UpdateFinished += new GoogleCalendarSync.UpdateFinishedEventHandler(OnUpdateFinished);
                googleCalendar.UpdatedGoogleEvent += new GoogleCalendarSync.UpdatedGoogleEventEventHandler(OnUpdatedGoogleEvent);                  
                // OnDownloadStarted and OnSendingStarted call ThrowIfTransferCancelled, so a
                // cancel request is acted on when DoSync reaches one of those events.
                googleCalendar.DoSync(false);
            }
            finally
            {
                if (googleCalendar != null)
                {
                    googleCalendar.DownloadedFromGoogle -= this.OnUpdatedGoogleEvent;
                    googleCalendar.SentToGoogle -= this.OnUpdatedGoogleEvent;
                    googleCalendar.DownloadStarted -= this.OnDownloadStarted;
                    googleCalendar.DownloadEnded -= this.OnDownloadEnded;
                    googleCalendar.SendingStarted -= this.OnSendingStarted;
                    googleCalendar.SendingEnded -= this.OnSendingEnded;
                    googleCalendar.SentToGoogleFailed -= this.OnSendingFailed;
                    googleCalendar.UpdateStarted -= this.OnUpdateStarted;
                    googleCalendar.UpdateFinished -= this.OnUpdateFinished;
                    googleCalendar.UpdatedGoogleEvent -= this.OnUpdatedGoogleEvent;
                }
            }
        }

        /// <summary>
        /// Counts the event for the summary, then logs it in the same format as sent and updated
        /// events.
        /// </summary>
        private void OnDownloaded(Appointment appointment)
        {
            _addedGEvents++;
            OnUpdatedGoogleEvent(appointment);
        }

        /// <summary>
        /// Shared by the SentToGoogle and UpdatedGoogleEvent events, and called from OnDownloaded.
        /// Each logs one "&gt; description - date time" line.
        /// </summary>
        private void OnUpdatedGoogleEvent(Appointment appointment)
        {
            SendLogMessage("> {0} - {1}", appointment.ShortDescription, appointment.AppointmentDate.ToString("dd.MM.yyyy HH:mm"));
        }

        /// <summary>
        /// Reports a failed send as three error lines: a header, the appointment with its date and
        /// time, and the exception message. The sync itself is not stopped here.
        /// </summary>
        private void OnSendingFailed(Appointment appointment, Exception exception)
        {
            SendError("Произошла ошибка при отправке мероприятия:");
            string dateTime = appointment.AppointmentDate.ToString("dd.MM.yyyy HH:mm");
            SendError(string.Format("{0} - {1}", appointment.ShortDescription, dateTime));
            SendError(string.Format("Причина: {0}", exception.Message));
        }

        private void OnDownloadStarted()
        {
            ThrowIfTransferCancelled();
            SendLogMessage("Загружаем события из Google календаря..");
        }

        private void OnDownloadEnded()
        {
            SendLogMessage("..закончили загрузку событий из Google календаря");
        }

        private void OnSendingStarted()
        {
            ThrowIfTransferCancelled();
            SendLogMessage("Отправляем события в Google календарь..");
        }

        private void OnSendingEnded()
        {
            SendLogMessage("..закончили отправку событий в Google календарь");
        }

        private void OnUpdateStarted()
        {
            SendLogMessage("Начало обновления событий Google календаря..");
        }

        private void OnUpdateFinished()
        {
            SendLogMessage("..окончание обновления событий Google календаря");
        }

        private void TransferWorkerDoWork(object sender, DoWorkEventArgs e)
        {
            _cancelSignalWaitHandle.Set();
            DataTransferResult transferResult = DataTransferResult.OK;
            //получаем число процедур с включённой выгрузкой в витрину
            int exportedProceduresCount = _procedureList.Where(procInfo => procInfo.AllowSendRegistryToDatamart || procInfo.AllowSendReportToDatamart || procInfo.AllowSendKmToDatamart || procInfo.AllowSendRttToDatamart).Count();
            string line = "-------------------------------------------";
            int processCounter = 1;

            SendLogMessage("Обновляем данные:");
            SendLogMessage(line);

            try
            {
                SendLogMessage(string.Format("{0} Передаём данные на Витрину:", ToRomanNumber(processCounter)));
                bool isAuthSuccess = true;
                // With no procedure flagged for the datamart, authorization is skipped. A failed
                // authorization only skips the upload: the later stages still run and the session
                // result stays OK.
                if (exportedProceduresCount > 0)
                {
                    isAuthSuccess = AuthOnDataMart();
                    if (!_cancelFlag && isAuthSuccess)
                    {
                        UploadToDataMart();
                        SendLogMessage("Закончили передачу данных на витрину.");
                    }
                }
                else
                {
                    SendLogMessage("...нет данных для отправки на витрину");
                    SendLogMessage("Закончили передачу данных на витрину.");
                }
                SendLogMessage(line);
                processCounter++;

                if (!_cancelFlag && _dataTransferSettings.ShouldSyncWithGoogleCalendar)
                {
                    SendLogMessage(string.Format("{0} Синхронизация с Google календарём:", ToRomanNumber(processCounter)));
                    AddGoogleEvents();
                    SendLogMessage(string.Format("Завершили синхронизацию с Google календарём."));
                    SendLogMessage(line);
                    processCounter++;
                }

                // DownloadEfrsbMessage switches on two stages: loading messages and then creating
                // planning tasks from them. Tasks are created only after the load, so new messages
                // are included.
                if (!_cancelFlag && _dataTransferSettings.DownloadEfrsbMessage)
                {
                    SendLogMessage(string.Format("{0} Получение новых сообщений с сайта ЕФРСБ:", ToRomanNumber(processCounter)));
                    LoadNewEfrsbMessage();
                    SendLogMessage("Завершили получение новых сообщений с сайта ЕФРСБ.");
                    SendLogMessage(line);
                    processCounter++;
                }

                if (!_cancelFlag && _dataTransferSettings.DownloadEfrsbMessage)
                {
                    SendLogMessage(string.Format("{0} Создание задач по объявлениям ЕФРСБ в разделе планирование:", ToRomanNumber(processCounter)));
                    CreatePlanningTasks();
                    SendLogMessage("Завершили создание задач по объявлениям ЕФРСБ в разделе планирование.");
                    SendLogMessage(line);
                    processCounter++;
                }
                
                if (!_cancelFlag && _dataTransferSettings.AddElrolorOutcomes)
                {
                    SendLogMessage(string.Format("{0} Учёт расходов на объявления ЕФРСБ", ToRomanNumber(processCounter)));
                    AddElrolorOutcomes();
                    SendLogMessage("Завершили учёт расходов на объявления ЕФРСБ.");
                    SendLogMessage(line);
                    processCounter++;
                }

                //Используя номера из профиля автоматизируем загрузку информации по событиям по процедурам
                if (!_cancelFlag && _dataTransferSettings.AutomationEfrsbMessageInManagerProcedureProps)
                {
                    SendLogMessage(string.Format("{0} {1}", ToRomanNumber(processCounter), "Проверка объявлений ЕФРСБ о введении процедуры"));
                    // ThrowIfTransferCancelled, SendLogMessage and SendError are passed as
                    // delegates, so the processor can stop on cancel and write into the same log
                    // and event streams as the other stages.
                    EfrsbMessageSync.ApplyProcedureStartMessages(_procedureList, ThrowIfTransferCancelled, SendLogMessage, SendError);
                    SendLogMessage("Завершили проверку объявлений ЕФРСБ о введении процедуры");
                    SendLogMessage(line);
                    processCounter++;

                    SendLogMessage(string.Format("{0} {1}", ToRomanNumber(processCounter), "Проверка объявлений ЕФРСБ о завершении процедуры"));
                    // Procedure-end messages are checked only for procedures of individuals, as
                    // decided by DBCommon.ProcedureForPhysical.
                    EfrsbMessageSync.ApplyProcedureEndMessages(_procedureList.Where(procInfo => DBCommon.ProcedureForPhysical(procInfo.ProcedureId)).ToList(), ThrowIfTransferCancelled, SendLogMessage, SendError);
                    SendLogMessage("Завершили проверку объявлений ЕФРСБ о завершении процедуры");
                    SendLogMessage(line);
                    processCounter++;                    
                }

                //Используя номера из профиля автоматизируем загрузку информации по событиям по процедурам
                if (!_cancelFlag && _dataTransferSettings.AutomationEfrsbMessageInMeetingProps)
                {
                    SendLogMessage(string.Format("{0} {1}", ToRomanNumber(processCounter), "Проверка объявлений ЕФРСБ о собраниях"));
                    EfrsbMessageSync.ApplyMeetingMessages(_procedureList, ThrowIfTransferCancelled, SendLogMessage, SendError);
                    SendLogMessage("Завершили проверку объявлений ЕФРСБ о собраниях");
                    SendLogMessage(line);
                    processCounter++;
                }                

                if (!_cancelFlag && _dataTransferSettings.AutomationEfrsbMessageInCreditorClaimAboutReceiving)
                {
                    SendLogMessage(string.Format("{0} {1}", ToRomanNumber(processCounter), "Проверка объявлений ЕФРСБ о получении требований кредитора"));
                    ReceivingDemandProcessor.ProcessReceivingDemands(_procedureList, ThrowIfTransferCancelled, SendLogMessage, SendError);
                    SendLogMessage("Завершили проверку объявлений ЕФРСБ о получении требований кредитора");
                    SendLogMessage(line);
                    processCounter++;
                }

                if (!_cancelFlag && _dataTransferSettings.AutomationEfrsbMessageInCreditorClaimAboutInclusion)
                {
                    SendLogMessage(string.Format("{0} {1}", ToRomanNumber(processCounter), "Проверка объявлений ЕФРСБ о включении заявленных требований в реестр"));
                    DemandMessageLinker.Run(_procedureList, ThrowIfTransferCancelled, SendLogMessage, SendError);
                    SendLogMessage("Завершили проверку объявлений ЕФРСБ о включении заявленных требований в реестр");
                    SendLogMessage(line);
                    processCounter++;
                }

                // IsSendDebtorsDebt switches on both sending unsent debts and fetching the
                // analyses. Sending comes first, so debts sent in this session can be matched with
                // analyses that are already available.
                if (!_cancelFlag && _dataTransferSettings.IsSendDebtorsDebt)
                {
                    SendLogMessage(string.Concat(ToRomanNumber(processCounter), " Отправляем данные о дебиторских задолженностях:"));
                    SendDebtorsDebts();
                    SendLogMessage("Завершили отправку данных о дебиторских задолженностях.");
                    SendLogMessage(line);
                    processCounter++;
                }

                if (!_cancelFlag && _dataTransferSettings.IsSendDebtorsDebt)
                {
                    SendLogMessage(string.Concat(ToRomanNumber(processCounter), " Получаем данные об анализе дебиторских задолженностей:"));
                    GetDebtorsDebtAnalyse();
                    SendLogMessage("Завершили отправку данных о дебиторских задолженностях.");
                    SendLogMessage(line);
                    processCounter++;
                }

                // Both checks exclude an empty string and null. The same condition switches on the
                // content sync and then the pinned-file update, so files copied by the sync are
                // already on disk when the flags are rebuilt.
                if (!_cancelFlag && (_dataTransferSettings.ContentSyncPath != string.Empty && !(_dataTransferSettings.ContentSyncPath is null)))
                {
                    SendLogMessage(string.Format("{0} Синхронизируем директорию LORDATEC с Я.Диском, загружаем:", ToRomanNumber(processCounter)));
                    SyncContent();
                    SendLogMessage(line);
                    processCounter++;
                }

                if (!_cancelFlag && (_dataTransferSettings.ContentSyncPath != string.Empty && !(_dataTransferSettings.ContentSyncPath is null)))
                {
                    SendLogMessage(string.Format("{0} Обновляем сведения о приложенных файлах:", ToRomanNumber(processCounter)));
                    UpdateHasPinnedFile();
                    SendLogMessage("Завершили обновление сведений о приложенных файлах.");
                    SendLogMessage(line);
                    processCounter++;
                }

                if (!_cancelFlag && _dataTransferSettings.SendKmForBidding)
                {
                    SendLogMessage(string.Concat(ToRomanNumber(processCounter), " Отправка объектов на витрину данных с целью подготовки к торгам:"));
                    SendObjectsForBidding();
                    SendLogMessage("Завершили отправку объектов на витрину данных с целью подготовки к торгам.");
                    SendLogMessage(line);
                    processCounter++;
                }

                if (!_cancelFlag && _dataTransferSettings.LoadControlPersons)
                {
                    SendLogMessage(string.Concat(ToRomanNumber(processCounter), " Загрузка информации о КДЛ:"));
                    bool res = LoadControlPersons();
                    // Apart from an unhandled exception, this is the only stage that changes the
                    // session result. LoadControlPersons also returns false when no procedure has
                    // one of its accepted types, so the session then ends as Error.
                    if (!res) transferResult = DataTransferResult.Error;
                    SendLogMessage("Завершение загрузки информации о КДЛ.");
                    SendLogMessage(line);
                    processCounter++;
                }

                // Needs three things: a start from the console, a non-null BackgroundTasksSettings
                // (the ?? turns null into false) and IsSaveReportInWord set.
                if (!_cancelFlag && IsStartFromDataTransferConsole && (_dataTransferSettings.BackgroundTasksSettings?.IsSaveReportInWord ?? false))
                {
                    SendLogMessage(string.Concat(ToRomanNumber(processCounter), " Фоновое сохранение отчета АУ в Word"));
                    SendLogMessage("Создаем задачу на сохранение отчета АУ в Word");
                    WordReportTaskScheduler.CreateWordReportTask(_dataTransferSettings, ThrowIfTransferCancelled, SendLogMessage, SendError);
                    SendLogMessage("Завершили создание задачи на сохранение отчета АУ в Word");
                    SendLogMessage(line);
                    processCounter++;
                }

                if (!_cancelFlag && IsStartFromDataTransferConsole && (_dataTransferSettings.BackgroundTasksSettings?.IsAutomaticSendingReportsToCreditorsByEmail ?? false))
                {
                    SendLogMessage(string.Concat(ToRomanNumber(processCounter), " Автоматическая отправка отчета АУ на эл.почту кредиторов"));
                    SendLogMessage("Создаем задачу на отправку отчета на эл.почту кредиторов");
                    EmailReportTaskScheduler.CreateEmailReportTask(_dataTransferSettings, ThrowIfTransferCancelled, SendLogMessage, SendError);
                    SendLogMessage("Завершили создание задачи по отправке отчета на эл.почту кредиторов");
                    SendLogMessage(line);
                    processCounter++;
                }

                // The module returns plain strings. Those starting with "msg:" go to the log
                // without the prefix, and those starting with "err:" go to the errors. For example
                // "err:x" becomes SendError("x"). Strings with neither prefix are dropped.
                // Exceptions are caught here, so this stage cannot end the session as Error.
                if (!_cancelFlag && OBVEVO.Common.Settings.Instance.EVRONO)
                {
                    SendLogMessage(string.Concat(ToRomanNumber(processCounter), " Загрузка данных из АБЭДО"));

                    try
                    {
                        List<string> result = Module.EVRONODataProcessPackage(DB.g_Connection.ConnectionString);
                        string messagePrefix = "msg:";
                        string errorPrefix = "err:";
                        foreach (string msg in result)
                        {
                            if (msg.StartsWith(messagePrefix))
                            {
                                SendLogMessage(msg.Substring(messagePrefix.Length));
                            }
                            if (msg.StartsWith(errorPrefix))
                            {
                                SendError(msg.Substring(errorPrefix.Length));
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        string errorMessage = $"Ошибка формы модуля evrono: {ex.Message}";
                        log.Error(errorMessage, ex);
                        SendError("Ошибка модуля АБЭДО");
                    }

                    SendLogMessage("Завершили загрузку");
                    SendLogMessage(line);
                    processCounter++;
                }

                // Catches a cancel that was seen only through the flag checks between stages, not
                // through the exception. The result is the same as in the
                // DataTransferCancelledException catch.
                if (_cancelFlag)
                {
                    // Setting e.Cancel makes RunWorkerCompletedEventArgs.Cancelled true. The
                    // completion handler therefore reports Cancel without reading e.Result, and
                    // reading e.Result would throw for a cancelled run.
                    e.Cancel = true;
                    transferResult = DataTransferResult.Cancel;
                    OnCancelStop();
                }
            }
            catch (DataTransferCancelledException)
            {
                e.Cancel = true;
                transferResult = DataTransferResult.Cancel;
                OnCancelStop();
            }
            catch (Exception ex)
            {
                // Any exception not handled inside a stage lands here and ends all remaining
                // stages. The user gets a generic message, and the message and stack trace go to
                // the technical log.
                transferResult = DataTransferResult.Error;
                string transferError = string.Format("Непредвиденная ошибка обмена данных: {0}", ex.Message);
                log.ErrorFormat(transferError, ex);
                log.Error(ex.StackTrace);
                SendError("Произошла непредвиденная ошибка во время обмена данными.");
            }
            e.Result = transferResult;
        }

        /// <summary>
        /// Помощник по переходу к римскому эквиваленту числа
        /// </summary>
        public static string ToRomanNumber(int number)
        {
            return StringUtils.ToRomanNumber(number);
        }

        /// <summary>
        /// Обновление признака наличия приложенных файлов у дебиторских задолженностей,
        /// объектов конкурсной массы и денежных операций
        /// </summary>
        private void UpdateHasPinnedFile()
        {
            // Loads all managers, not just the session's manager, so the folders of every manager
            // are scanned.
            ManagerDS managerDs = ManagerBO.GetAll(null);

            try
            {
                DeptorDebtsBO.UpdateHasPinnedFileAllToFalse();
                // The debt pass and the item pass walk the same Фотографии folders, so every
                // object folder ID found there is offered to both DeptorDebtsBO and ItemListBO.
                foreach (string procedureFolder in GetProcedureFolders(managerDs))
                {
                    string photosFolder = Path.Combine(procedureFolder, "Фотографии");
                    if (!Directory.Exists(photosFolder))
                        continue;

                    foreach (string objectFolder in Directory.GetDirectories(photosFolder))
                    {
                        if (HasPinnedFiles(objectFolder))
                            MarkPinnedFile(objectFolder, id => DeptorDebtsBO.UpdateHasPinnedFile(id, true, null));
                    }
                }
            }
            catch (ArgumentNullException ex)
            {
                log.Error("Ошибка при обновлении данных дебиторской задолженности во время планового сканирования приложенных файлов, входная строка равна null", ex);
            }
            catch (FormatException ex)
            {
                log.Error("Ошибка при обновлении данных дебиторской задолженности во время планового сканирования приложенных файлов, входная строка имеет неверный формат", ex);
            }
            catch (Exception ex)
            {
                log.Error("Ошибка при обновлении данных дебиторской задолженности во время планового сканирования приложенных файлов", ex);
            }

            try
            {
                ItemListBO.UpdateHasPinnedFileAllToFalse();
                foreach (string procedureFolder in GetProcedureFolders(managerDs))
                {
                    string photosFolder = Path.Combine(procedureFolder, "Фотографии");
                    if (!Directory.Exists(photosFolder))
                        continue;

                    foreach (string objectFolder in Directory.GetDirectories(photosFolder))
                    {
                        if (HasPinnedFiles(objectFolder))
                            MarkPinnedFile(objectFolder, id => ItemListBO.UpdateHasPinnedFile(id, true, null));
                    }
                }
            }
            catch (ArgumentNullException ex)
            {
                log.Error("Ошибка при обновлении данных таблицы конкурсной массы во время планового сканирования приложенных файлов, входная строка равна null", ex);
            }
            catch (FormatException ex)
            {
                log.Error("Ошибка при обновлении данных таблицы конкурсной массы во время планового сканирования приложенных файлов, входная строка имеет неверный формат", ex);
            }
            catch (Exception ex)
            {
                log.Error("Ошибка при обновлении данных таблицы конкурсной массы во время планового сканирования приложенных файлов", ex);
            }

            try
            {
                AccountTransactionBO.UpdateHasPinnedFileAllToFalse();
                foreach (string procedureFolder in GetProcedureFolders(managerDs))
                {
                    string transactionsFolder = Path.Combine(procedureFolder, "Денежные операции");
                    if (!Directory.Exists(transactionsFolder))
                        continue;

                    // Transactions sit one level deeper: Денежные операции, then a group folder,
                    // then a folder named by the transaction ID. Only that third level is checked.
                    foreach (string groupFolder in Directory.GetDirectories(transactionsFolder))
                    {
                        foreach (string transactionFolder in Directory.GetDirectories(groupFolder))
                        {
                            if (HasPinnedFiles(transactionFolder))
                                MarkPinnedFile(transactionFolder, id => AccountTransactionBO.UpdateHasPinnedFile(id, true, null));
                        }
                    }
                }
            }
            catch (ArgumentNullException ex)
            {
                log.Error("Ошибка при обновлении данных движения денежных средств во время планового сканирования приложенных файлов, входная строка равна null", ex);
            }
            catch (FormatException ex)
            {
                log.Error("Ошибка при обновлении данных движения денежных средствво время планового сканирования приложенных файлов, входная строка имеет неверный формат", ex);
            }
            catch (Exception ex)
            {
                log.Error("Ошибка при обновлении данных движения денежных средств во время планового сканирования приложенных файлов", ex);
            }
        }

        /// <summary>
        /// Returns the immediate subfolders of each manager's folder, treating each one as a
        /// procedure folder. Managers whose folder does not exist add nothing. UpdateHasPinnedFile
        /// calls this once per pass, so the disk is listed three times.
        /// </summary>
        private static List<string> GetProcedureFolders(ManagerDS managerDs)
        {
            List<string> managerFolders = new List<string>();
            foreach (ManagerDS.ManagerRow managerRow in managerDs.Manager)
            {
                managerFolders.Add(FileStorageBO.GetManagerFolderPath(managerRow.manager_id, null));
            }

            List<string> procedureFolders = new List<string>();
            foreach (string managerFolder in managerFolders)
            {
                if (Directory.Exists(managerFolder))
                    procedureFolders.AddRange(Directory.GetDirectories(managerFolder));
            }
            return procedureFolders;
        }

        private static bool HasPinnedFiles(string folder)
        {
            // Checks only the folder's own files, not subfolders. Any name not ending in ".bnd"
            // counts. For example, a folder with only "a.jpg.bnd" gives false, and one with
            // "a.jpg" and "a.jpg.bnd" gives true. EndsWith here is case-sensitive, so ".BND"
            // counts as a pinned file.
            return Directory.GetFiles(folder, "*.*", SearchOption.TopDirectoryOnly).Any(f => !f.EndsWith(".bnd"));
        }

        private static void MarkPinnedFile(string folder, Action<Guid> updateHasPinnedFile)
        {
            try
            {
                // The folder name must be a Guid string. A name such as "misc" throws
                // FormatException, which is logged, and the folder is skipped. Every exception,
                // including one from the update delegate, is caught here, so the outer catches in
                // UpdateHasPinnedFile see only enumeration and reset errors.
                Guid id = new Guid(Path.GetFileName(folder));
                updateHasPinnedFile(id);
            }
            catch (ArgumentNullException ex)
            {
                log.Error("Входная строка равна null", ex);
            }
            catch (FormatException ex)
            {
                log.Error("Входная строка имеет неверный формат", ex);
            }
            catch (Exception ex)
            {
                log.Error(ex);
            }
        }

        /// <summary>
        /// Синхронизация папки LORDATEC с Я.Диск, в случае добавления за прошлый бекап новых файлов, 
        /// копирует в файловое хранилище
        /// </summary>
        private void SyncContent()
        {
            var afmRoot = OBVEVO.Common.Settings.Instance.AFMRoot;
            var contentSyncPath = _dataTransferSettings.ContentSyncPath;
            log.DebugFormat("Путь до файлового хранилища LORDATEC: {0}", afmRoot);
            log.DebugFormat("Путь до Я.Диска: {0}", contentSyncPath);
            int downloaded = 0;
            // Recursively enumerates the *.bnd files under the sync path. Each .bnd is a JSON
            // sidecar. Its data file has the same path without ".bnd", so "X\photo.jpg.bnd"
            // describes "X\photo.jpg".
            using (var finder = new FindFiles.FileSystemEnumerator(contentSyncPath, "*.bnd", true))
            {
                foreach (object[] match in finder.Matches())
                {
                    string fileName = string.Empty;
                    string filePath = string.Empty;

                    try
                    {
                        // match[0] holds the full path of the .bnd file. zipFileName is the data
                        // file's name, built by removing ".bnd" from the .bnd name.
                        var bndFileName = Path.GetFileName(match[0].ToString());
                        var zipFileName = Path.GetFileName(bndFileName.Replace(".bnd", ""));
                        var bndFilePath = match[0].ToString();
                        fileName = zipFileName;
                        var zipFilePath = bndFilePath.Replace(".bnd", "");
                        filePath = zipFilePath;
                        // Compared below with Размер_связанного_файла. A copy goes ahead only when
                        // the two sizes are equal, so a data file not yet synced is left for later.
                        var zipFile = new FileInfo(zipFilePath);
                        var zipLength = zipFile.Exists ? zipFile.Length : -1;
                        BndFileModel bndModel;
                        string bndModelnameRawText = string.Empty;

                        try
                        {
                            bndModelnameRawText = File.ReadAllText(bndFilePath, Encoding.UTF8);
                            bndModel = JsonConvert.DeserializeObject<BndFileModel>(bndModelnameRawText);

                        }
                        catch
                        {
                            // A failed read leaves the text empty. In that case the .bnd is copied
                            // through the \\?\ long-path form into AFMRoot, read from there and
                            // deleted again. If text was read but the JSON failed to parse, the
                            // exception is rethrown and the outer catch reports this one file.
                            if (string.IsNullOrEmpty(bndModelnameRawText)) //текст моделей bnd-файлов пустой
                            {
                                CopyFile(@"\\?\" + bndFilePath, Path.Combine(afmRoot, bndFileName), true);
                                var rawText = File.ReadAllText(Path.Combine(afmRoot, bndFileName), Encoding.UTF8);
                                File.Delete(Path.Combine(afmRoot, bndFileName));

                                bndModel = JsonConvert.DeserializeObject<BndFileModel>(rawText);
                            }
                            else
                                throw;
                        }

                        // Every procedure is checked against each .bnd, so a .bnd matching several
                        // procedures is copied into each of them. Identifiers are compared in
                        // priority order: INN when both sides have it, else OGRN, else the full
                        // name. The bndModelInn and procedureModelInn variables may therefore hold
                        // an OGRN or a name.
                        foreach (var procedure in _procedureList)
                        {
                            var bndModelInn = string.Empty;
                            var procedureModelInn = string.Empty;
                            if (!string.IsNullOrEmpty(bndModel.Должник.ИНН) && !string.IsNullOrEmpty(procedure.DebtorInfo.INN))
                            {
                                bndModelInn = bndModel.Должник.ИНН;
                                procedureModelInn = procedure.DebtorInfo.INN;
                            }
                            else if (!string.IsNullOrEmpty(bndModel.Должник.ОГРН) && !string.IsNullOrEmpty(procedure.DebtorInfo.OGRN))
                            {
                                bndModelInn = bndModel.Должник.ОГРН;
                                procedureModelInn = procedure.DebtorInfo.OGRN;
                            }
                            else if (!string.IsNullOrEmpty(bndModel.Должник.Наименование) && !string.IsNullOrEmpty(procedure.DebtorInfo.FullName))
                            {
                                bndModelInn = bndModel.Должник.Наименование;
                                procedureModelInn = procedure.DebtorInfo.FullName;
                            }

                            // The comparison is exact and ordinal, so a difference in case or
                            // spacing prevents a match. For example, an INN of "7701" on both
                            // sides matches, while "7701 " against "7701" does not.
                            if (!string.IsNullOrEmpty(bndModelInn) && !string.IsNullOrEmpty(procedureModelInn) && bndModelInn == procedureModelInn)
                            {
                                // Besides the debtor, the procedure type must match. The .bnd type
                                // is converted to the short form used in ProcType.
                                if (procedure.ProcType == StringUtil.GetShortProcedureType(bndModel.Тип_процедуры))
                                {
                                    var diskPath = string.Empty;
                                    FileOperation.CreateIfNotExist(procedure.PhotosFolder);
                                    // The target folder is chosen from the object block. With a
                                    // non-empty ID_Объекта the file goes into a subfolder named by
                                    // it, otherwise into one named by Идентификатор_Задолженности.
                                    // With no object block it goes directly into PhotosFolder.
                                    if (bndModel.Объект_конкурсной_массы != null)
                                    {
                                        if (bndModel.Объект_конкурсной_массы.ID_Объекта != Guid.Empty)
                                        {
                                            diskPath = Path.Combine(procedure.PhotosFolder, bndModel.Объект_конкурсной_массы.ID_Объекта.ToString());
                                            FileOperation.CreateIfNotExist(diskPath.ToString());
                                        }
                                        else
                                        {
                                            diskPath = Path.Combine(procedure.PhotosFolder, bndModel.Объект_конкурсной_массы.Идентификатор_Задолженности.ToString());
                                            FileOperation.CreateIfNotExist(diskPath.ToString());
                                        }
                                    }
                                    else
                                    {
                                        diskPath = procedure.PhotosFolder;
                                    }

                                    // The names are crossed. afmPathZip is the destination of the
                                    // .bnd file, because it is built from bndFileName, and
                                    // afmPathBnd is the destination of the data file.
                                    var afmPathZip = Path.Combine(diskPath, bndFileName);
                                    var afmPathBnd = Path.Combine(diskPath, zipFileName);
                                    diskPath = string.Empty;
                                    if (zipLength == bndModel.Размер_связанного_файла)
                                    {
                                        // The .bnd copy is made only after the data file has
                                        // arrived at the destination. A .bnd present at the
                                        // destination marks a finished import, and if the data
                                        // copy failed the file is tried again on the next sync.
                                        if (!File.Exists(afmPathZip))
                                        {
                                            // With failIfExists true, a data file already at the
                                            // destination is not overwritten. CopyFile then
                                            // returns false, but File.Exists still succeeds, so
                                            // the file is counted and its .bnd is copied.
                                            CopyFile(@"\\?\" + zipFilePath, afmPathBnd, true);
                                            if (File.Exists(afmPathBnd))
                                            {
                                                downloaded++;
                                                SendLogMessage($"> {zipFileName} для {bndModel.Должник.Наименование}, {StringUtil.GetShortProcedureType(bndModel.Тип_процедуры)}");
                                                CopyFile(@"\\?\" + bndFilePath, afmPathZip, true);
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        // The error covers only this .bnd and its data file. Enumeration continues
                        // with the next match.
                        SendError($"Не удалось скопировать файл {filePath}");
                        log.ErrorFormat($"Ошибка при копировании файла {filePath} из Я.Диска: {ex}");
                    }
                }
            }

            if (downloaded == 0)
            {
                SendLogMessage($"...нет новых файлов для загрузки");
            }
            SendLogMessage($"Завершили синхронизацию с Я.Диском.");
        }

        /// <summary>
        /// Stricter than AuthOnDataMart. Password login is allowed only for the "manager" category.
        /// Any other category gets instructions to switch the login mode, and false is returned
        /// without trying to log in. Without password login, the token is used.
        /// </summary>
        private bool AuthOnDataMartBids()
        {
            bool isAuthSuccess = false;
            DatamartAuthHelper authHelper = new DatamartAuthHelper(DB.g_Connection);
            if (authHelper.CanAuthByPassword(_dataTransferSettings.ManagerId))
            {
                string authCategory = authHelper.GetManagerAuthCategory(_dataTransferSettings.ManagerId);
                if (authCategory == "manager")
                {
                    isAuthSuccess = AuthByPassword(authHelper);
                }
                else
                {
                    SendLogMessage("Авторизуемся на витрине по адресу: {0},", DataMartClient.base_url);
                    SendError("Авторизация с помощью учётных данных покупателя LORDATEC не поддерживается.");
                    SendError("Для отправки объектов с целью подготовки к торгам, ");
                    SendError("на форме свойств арбитражного управляющего выберите пункт ");
                    SendError("\"Войти как АУ с паролем, выданным на Витрине данных LORDATEC\" и заполните поле \"Email\".");
                    return false;
                }
            }
            else
            {
                isAuthSuccess = AuthByToken(authHelper);
            }
            return isAuthSuccess;
        }

        /// <summary>
        /// Authorizes once, then sends the bidding objects of each procedure flagged
        /// SendKmForBidding, numbered by procCounter. SendKmForBiddingOfProcedure rethrows a
        /// WebException only when there was no response. This catch then ends the loop for all
        /// remaining procedures. Errors that come with a response are handled per procedure, and
        /// the loop goes on.
        /// </summary>
        private void SendObjectsForBidding()
        {
            if (!AuthOnDataMartBids())
                return;
            int procCounter = 0;
            try
            {
                foreach (DataTransferProcedureInfo proc in _procedureList)
                {
                    if (_cancelFlag)
                        return;

                    if (!proc.SendKmForBidding)
                        continue;

                    procCounter += 1;

                    SendKmForBiddingOfProcedure(proc, procCounter);
                }
            }
            catch (WebException)
            {
            }
            _attachedFilesInfoProvider = null;
        }

        private void SendKmForBiddingOfProcedure(DataTransferProcedureInfo proc, int procCounter)
        {
            // The provider must be assigned to the field before sending, because the exposure
            // events read _attachedFilesInfoProvider while
            // Синхронизировать_объекты_КМ_на_экспозицию runs.
            _attachedFilesInfoProvider = new ProcedureExposureSource(proc);
            Обмен_данных_экспозиции_КМ expClient = new Обмен_данных_экспозиции_КМ(_attachedFilesInfoProvider, DataMartClient);
            try
            {
                SubscribeTo_Exp_PROPS(_attachedFilesInfoProvider);
                SubscribeTo_Exp_PROPS(expClient);

                SendLogMessage("{0}) Передаём данные по процедуре \"{1}\"..", procCounter, proc.DebtorInfo.ShortName);
                expClient.Синхронизировать_объекты_КМ_на_экспозицию(_attachedFilesInfoProvider.Procedure);
                // Runs only when the sync did not throw. It reconciles the local bidding flags
                // with what the datamart now lists, and its own errors are only logged.
                UpdateAtDatamartForBidding(_attachedFilesInfoProvider.Procedure, proc.ManProcID);
                SendLogMessage("..Отправка прошла успешно.");
            }
            catch (gartaro.datamart.Client.Exception de)
            {
                HandleDataMartException(de);
            }
            catch (WebException we)
            {
                HandleWebExceptionWhenBidsSendProcess(we);
                // An error with an HTTP response is already reported, and the loop continues.
                // Without a response, a network problem is assumed and the exception goes to
                // SendObjectsForBidding, which stops sending the remaining procedures.
                if (we.Response == null)
                    throw we;
            }
            catch (BOException boe)
            {
                log.Error("Отправка объектов на витрину для подготовки к торгам - ошибка при работе с базой данных LORDATEC.", boe);
                SendError("..Ошибка при работе с базой данных. Обратитесь в тех. поддержку.");
            }
            catch (Exception ex)
            {
                log.Error("Ошибка при отправке объектов на витрину данных с целью подготовки к торгам. Непредвиденная ошибка.", ex);
                SendError("..Ошибка при отправке объектов на витрину данных с целью подготовки к торгам. Причина: \"Непредвиденная ошибка\". Обратитесь в тех. поддержку.");
            }
            finally
            {
                UnsubscribeFrom_Exp_PROPS(_attachedFilesInfoProvider);
                UnsubscribeFrom_Exp_PROPS(expClient);
            }
        }

        private void UpdateAtDatamartForBidding(Процедура_над_должником procedure, Guid manProcID)
        {
            try
            {
                UpdateAfterSendingKmOnExposition(procedure, manProcID);
            }
            catch (Exception ex)
            {
                log.Error("Ошибка при сохранении признака \"отправлен на витрину для подготовки к торгам\".", ex);
            }
        }

        /// <summary>
        /// Reconciles the local "at datamart for bidding" flags with the datamart. Digests are read
        /// in pages of 100, ordered by ID_Object. Objects listed on the datamart whose local flag
        /// is false are set to true. Objects whose flag is true but which are not listed are set to
        /// false. For example, debt A with false that is listed becomes true, and item B with true
        /// that is absent becomes false.
        /// </summary>
        private void UpdateAfterSendingKmOnExposition(Процедура_над_должником procedure, Guid manProcID)
        {
            string searchIdObject = null;
            Имущество_для_экспозиции_digest result = null;

            // Both dictionaries map an object ID to its current local flag for this manager
            // procedure. Only IDs present here can change.
            Dictionary<Guid, bool> procDebtsStatusForExposition = DeptorDebtsBO.GetDMItemsForBiddingIdsAndStatus(manProcID);
            Dictionary<Guid, bool> procAssetsStatusForExposition = ItemListBO.GetDMItemsForBiddingIdsAndStatus(manProcID);

            Dictionary<Guid, bool> datamartKMForExposition = new Dictionary<Guid, bool>();

            List<Guid> atDatamartKmID = new List<Guid>();
            List<Guid> atDatamartDebtID = new List<Guid>();
            List<Guid> notAtDatamartKmID = new List<Guid>();
            List<Guid> notAtDatamartDebtID = new List<Guid>();

            do
            {
                try
                {
                    // searchIdObject is the last ID of the previous page, null for the first page.
                    // Any exception ends paging, and the IDs not yet seen then count as absent in
                    // the comparison below.
                    result = DataMartClient.GetExposureAssetDigestsOrderedBy_ID_Object(procedure, searchIdObject, EFRSB_PROCEDURES_DEBTORS);
                }
                catch
                {
                    result = null;
                    break;
                }

                if (result.portion == null)
                    break;

                foreach (ОбъектКМ_для_экспозиции_digest km in result.portion)
                {
                    // A non-Guid ID_Object throws FormatException, and Add throws if the same ID
                    // comes back on two pages. Both reach UpdateAtDatamartForBidding, which only
                    // logs them, so no flag is changed in that case.
                    Guid objectId = new Guid(km.ID_Object);
                    if (procDebtsStatusForExposition.ContainsKey(objectId) && !procDebtsStatusForExposition[objectId])
                    {
                        atDatamartDebtID.Add(objectId);
                    }
                    if (procAssetsStatusForExposition.ContainsKey(objectId) && !procAssetsStatusForExposition[objectId])
                    {
                        atDatamartKmID.Add(objectId);
                    }
                    datamartKMForExposition.Add(objectId, true);
                }

                if (result.portion != null && result.portion.Count > 0)
                {
                    // Moves the cursor forward. The loop ends when a page is null or empty.
                    searchIdObject = result.portion.Last().ID_Object;
                }
            }
            while (result.portion != null && result.portion.Count > 0);

            foreach (Guid item in procDebtsStatusForExposition.Keys)
            {
                if (!datamartKMForExposition.ContainsKey(item) && procDebtsStatusForExposition[item])
                    notAtDatamartDebtID.Add(item);
            }

            foreach (Guid item in procAssetsStatusForExposition.Keys)
            {
                if (!datamartKMForExposition.ContainsKey(item) && procAssetsStatusForExposition[item])
                    notAtDatamartKmID.Add(item);
            }

            // Each of the four updates runs only when its list is not empty, so an empty list
            // makes no database call.
            if (atDatamartKmID.Count > 0)
                ItemListBO.UpdateAtDMForBiddingByItemId(atDatamartKmID, true);

            if (notAtDatamartKmID.Count > 0)
                ItemListBO.UpdateAtDMForBiddingByItemId(notAtDatamartKmID, false);

            if (atDatamartDebtID.Count > 0)
                DeptorDebtsBO.UpdateAtDMForBiddingByItemId(atDatamartDebtID, true);

            if (notAtDatamartDebtID.Count > 0)
                DeptorDebtsBO.UpdateAtDMForBiddingByItemId(notAtDatamartDebtID, false);
        }

        /// <summary>
        /// The datamart status and response body go to the technical log only. The user sees a
        /// generic internal server error.
        /// </summary>
        private void HandleDataMartException(gartaro.datamart.Client.Exception e)
        {
            StringBuilder message = new StringBuilder();
            message.Append("Ошибка при отправке объектов на витрину данных с целью подготовки к торгам.");
            message.AppendFormat(" Код ответа: {0}", e.status);
            message.AppendFormat(", Ответ: {0}", e.response_body);
            message.Append(".");
            log.Error(message.ToString(), e);
            SendError("..Ошибка при отправке объектов на витрину данных с целью подготовки к торгам. Внутренняя ошибка сервера.");
        }

        /// <summary>
        /// Logs the details through HandleWebException, then gives the user a short cause: 401
        /// means an authorization error, any other status means an internal server error, and no
        /// response means a network problem.
        /// </summary>
        private void HandleWebExceptionWhenBidsSendProcess(WebException e)
        {
            HandleWebException(e, "Ошибка при отправке объектов на витрину данных с целью подготовки к торгам");
            if (e.Response != null)
            {
                HttpWebResponse response = (HttpWebResponse)e.Response;
                int errorCode = (int)response.StatusCode;
                string errorDescription = string.Empty;
                if (errorCode == 401)
                {
                    errorDescription = "Ошибка авторизации";
                }
                else
                {
                    errorDescription = "Внутренняя ошибка сервера";
                }
                SendError("..Ошибка при отправке объектов на витрину данных с целью подготовки к торгам. {0}.", errorDescription);
            }
            else
            {
                SendError("..Ошибка при отправке объектов на витрину данных с целью подготовки к торгам. Проблемы с соединением сети интернет.");
            }
        }

        /// <summary>
        /// A null provider is ignored. This overload subscribes the skip notices: the
        /// large-attachment notice is logged as information, and the skipped-object notice is
        /// reported as an error.
        /// </summary>
        private void SubscribeTo_Exp_PROPS(ProcedureExposureSource provider)
        {
            if (provider == null)
                return;

            provider.SkipLargeAttachment += AtExp_SkipLargeAttachment;
            provider.SkipObject += AtExp_SkipKMObject;
        }

        /// <summary>
        /// There is no null check. The caller always constructs expClient before calling this.
        /// </summary>
        private void SubscribeTo_Exp_PROPS(Обмен_данных_экспозиции_КМ expClient)
        {
            expClient.on_Запрос_объектов_с_витрины += DataExchange_DidAttachmentsRequest;
            expClient.on_Получены_объекты_с_витрины += DataExchange_DidLoadAttachments;
            expClient.on_Отправка_информация_об_объектах_на_витрину += DataExchange_WillSendObjectInfo;
            expClient.on_Отправлена_информация_об_объектах_на_витрину += DataExchange_DidSendObjectInfo;
            expClient.on_Отправка_документа_на_витрину += DataExchange_WillSendAttachment;
            expClient.on_Отправлен_документ_на_витрину += DataExchange_DidSendAttachment;
            expClient.on_Отправка_списка_документов_для_удаления_с_витрины += DataExchange_WillSendDeleteAttachmentList;
            expClient.on_Отправлен_список_документов_для_удаления_с_витрины += DataExchange_DidSendDeleteAttachmentList;
        }

        /// <summary>
        /// Errors during unsubscription are swallowed, because this runs in a finally block, where
        /// a new exception would replace the one being handled.
        /// </summary>
        private void UnsubscribeFrom_Exp_PROPS(ProcedureExposureSource provider)
        {
            try
            {
                if (provider != null)
                {
                    provider.SkipLargeAttachment -= AtExp_SkipLargeAttachment;
                    provider.SkipObject -= AtExp_SkipKMObject;
                }
            }
            catch { }
        }

        private void UnsubscribeFrom_Exp_PROPS(Обмен_данных_экспозиции_КМ expClient)
        {
            try
            {
                if (expClient != null)
                {
                    expClient.on_Запрос_объектов_с_витрины -= DataExchange_DidAttachmentsRequest;
                    expClient.on_Получены_объекты_с_витрины -= DataExchange_DidLoadAttachments;
                    expClient.on_Отправка_информация_об_объектах_на_витрину -= DataExchange_WillSendObjectInfo;
                    expClient.on_Отправлена_информация_об_объектах_на_витрину -= DataExchange_DidSendObjectInfo;
                    expClient.on_Отправка_документа_на_витрину -= DataExchange_WillSendAttachment;
                    expClient.on_Отправлен_документ_на_витрину -= DataExchange_DidSendAttachment;
                    expClient.on_Отправка_списка_документов_для_удаления_с_витрины -= DataExchange_WillSendDeleteAttachmentList;
                    expClient.on_Отправлен_список_документов_для_удаления_с_витрины -= DataExchange_DidSendDeleteAttachmentList;
                }
            }
            catch { }
        }

        private void DataExchange_DidAttachmentsRequest(int portionSize)
        {
            SendLogMessage("  Загрузка объектов конкурсной массы с витрины данных (порция {0} штук)..", portionSize);
        }

        private void DataExchange_DidLoadAttachments(int totalCountKMObjects, int notLoadedCountKMObjects)
        {
            SendLogMessage(" ..Загрузка объектов прошла успешно.");
        }

        private void DataExchange_WillSendObjectInfo(int count, int countDeleted)
        {
            SendLogMessage("  Отправка объектов на витрину данных..");
        }

        /// <summary>
        /// Sent objects get their bidding flag set to true and deleted objects set to false,
        /// through the current procedure's provider. Empty IDs are skipped for the flags, but the
        /// counts in the log use the full lists, so they include entries with empty IDs.
        /// </summary>
        private void DataExchange_DidSendObjectInfo(List<ОбъектКМ_для_экспозиции> updatedKMObjects, List<string> deletedKMObjectsId)
        {
            IEnumerable<Guid> sentObjectsGuids = updatedKMObjects.Where(o => !string.IsNullOrEmpty(o.ID_Object)).Select(o => new Guid(o.ID_Object));
            _attachedFilesInfoProvider.UpdateBiddingFlags(sentObjectsGuids, true);
            IEnumerable<Guid> deletedObjectsGuids = deletedKMObjectsId.Where(o => !string.IsNullOrEmpty(o)).Select(o => new Guid(o));
            _attachedFilesInfoProvider.UpdateBiddingFlags(deletedObjectsGuids, false);
            SendLogMessage("  .. Отправка объектов прошла успешно.");
            SendLogMessage("  Отправлено объектов: {0}, удалено объектов {1}.", updatedKMObjects.Count, deletedKMObjectsId.Count);
        }

        private void DataExchange_WillSendAttachment(Документ_для_экспозиции_на_загрузку attachment)
        {
            string fileName = Path.GetFileName(attachment.filename);
            // The length of the content array is taken as the file size and formatted by
            // StringSizeRepresentation.
            int fileSize = attachment.content.Length;
            SendLogMessage("  Отправка приложенного файла:");
            SendLogMessage("  > {0} {1}", fileName, StringSizeRepresentation(fileSize));
        }

        private void DataExchange_DidSendAttachment()
        {
            SendLogMessage("  ..Приложенный файл успешно отправлен.");
        }

        /// <summary>
        /// When the object cannot be found through the provider, nothing is logged. Distinct keeps
        /// each file name only once.
        /// </summary>
        private void DataExchange_WillSendDeleteAttachmentList(string idkm, List<string> filenameList)
        {
            ОбъектКМ_для_экспозиции debtObject = _attachedFilesInfoProvider.Получить_объект_КМ(_attachedFilesInfoProvider.Procedure, idkm);
            if (debtObject != null)
            {
                SendLogMessage("  Удаление приложенных файлов объекта \"{0}\" ..", debtObject.Краткое_наименование);
                foreach (string fileName in filenameList.Distinct())
                    SendLogMessage("  > {0}", fileName);
            }
        }

        private void DataExchange_DidSendDeleteAttachmentList()
        {
            SendLogMessage("  ..Удаление приложенных файлов объекта прошло успешно.");
        }

        private void AtExp_SkipLargeAttachment(string filename, long size)
        {
            SendLogMessage("  Пропущен приложенный файл большого размера:");
            string sizeRepresentation = StringSizeRepresentation(size);
            SendLogMessage("  > {0} {1}", filename, sizeRepresentation);
        }

        /// <summary>
        /// Lists the required fields that are empty: stage, category, EFRSB classification and
        /// location. They are comma-separated, and singular or plural wording follows the count.
        /// For example, an empty stage and location give "не заполнены поля" with two names. With
        /// none empty the count is 0, so the singular line is printed with an empty list.
        /// </summary>
        private void AtExp_SkipKMObject(ОбъектКМ_для_экспозиции item)
        {
            int countEmptyFields = 0;
            StringBuilder emptyRequiredFields = new StringBuilder();
            if (string.IsNullOrEmpty(item.Стадия))
            {
                emptyRequiredFields.Append("\"Стадия работы с имуществом\"");
                countEmptyFields++;
            }
            if (string.IsNullOrEmpty(item.Категория))
            {
                if (emptyRequiredFields.Length > 0)
                    emptyRequiredFields.Append(", ");
                emptyRequiredFields.Append("\"Категория имущества\"");
                countEmptyFields++;
            }
            if (item.КлассификацияЕФРСБ == null || item.КлассификацияЕФРСБ.Count == 0)
            {
                if (emptyRequiredFields.Length > 0)
                    emptyRequiredFields.Append(", ");
                emptyRequiredFields.Append("\"Классификация имущества в соответствии с ЕФРСБ\"");
                countEmptyFields++;
            }
            if (string.IsNullOrEmpty(item.ОКАТО))
            {
                if (emptyRequiredFields.Length > 0)
                    emptyRequiredFields.Append(", ");
                emptyRequiredFields.Append("\"Местоположение объекта\"");
                countEmptyFields++;
            }
            SendError("  Пропущен объект конкурсной массы: \"{0}\". Причина:", item.Краткое_наименование);
            if (countEmptyFields > 1)
            {
                SendError("  не заполнены поля: {0}.", emptyRequiredFields.ToString());
            }
            else
            {
                SendError("  не заполнено поле: {0}.", emptyRequiredFields.ToString());
            }
        }

        public bool LoadControlPersons()
        {
            // Only procedures whose ProcType is one of these four short codes take part in the
            // control-person exchange.
            List<string> correctProcedures = new[]
            {
                "Н", "КП", "ВУ", "ОД"
            }.ToList();

            var procedures = _procedureList.Where(p => correctProcedures.Contains(p.ProcType)).ToList();
            var cpLoadController = new MimelioControlPersonStage();

            // With no matching procedure, false is returned. TransferWorkerDoWork then marks the
            // whole session as Error. The two handlers are attached only for the duration of the
            // exchange.
            if (procedures.Any())
            {
                try
                {
                    cpLoadController.MessageSent += OnControlPersonMessageSent;
                    cpLoadController.ErrorSent += OnControlPersonErrorSent;
                    return cpLoadController.ExchangeControlPersons(procedures, _dataTransferSettings.Token);
                }
                finally
                {
                    cpLoadController.MessageSent -= OnControlPersonMessageSent;
                    cpLoadController.ErrorSent -= OnControlPersonErrorSent;
                }
            }
            else
            {
                return false;
            }           
        }

        private void OnControlPersonMessageSent(string message)
        {
            SendLogMessage(message);
        }

        private void OnControlPersonErrorSent(string error)
        {
            SendError(error);
        }

        /// <summary>
        /// Для вывода сообщений в log пользователя.
        /// </summary>        
        private string StringSizeRepresentation(int length)
        {
            return StringSizeRepresentation((long)length);
        }

        /// <summary>
        /// Picks the largest unit that fits and uses integer division, so values are truncated. For
        /// example, 1572864 bytes gives "1 МБ", 1023 gives "1023 Б" and 2048 gives "2 КБ".
        /// </summary>
        private string StringSizeRepresentation(long length)
        {
            string size = string.Empty;
            if (length >= GB)
            {
                size = string.Format("{0} ГБ", length / GB);
            }
            else if (length >= MB)
            {
                size = string.Format("{0} МБ", length / MB);
            }
            else if (length >= KB)
            {
                size = string.Format("{0} КБ", length / KB);
            }
            else
            {
                size = string.Format("{0} Б", length);
            }
            return size;
        }

        /// <summary>
        /// Отправка пробили данных о дебиторских задалженностях
        /// </summary>
        private void SendDebtorsDebts()
        {
            // One WebException or other exception while handling any procedure ends the loop, so
            // later procedures are not sent in this session.
            try
            {
                DebtorDebtAnalyseBO debts = new DebtorDebtAnalyseBO();
                DebtorAnalyticsAPI service = new DebtorAnalyticsAPI(OBVEVO.Common.Settings.Instance.ALinkAnalytics, "", _dataTransferSettings.Token, null);
           
                foreach (DataTransferProcedureInfo procedure in _procedureList)
                {
                    DeptorsDebtDS deptorsDebts = debts.GetUnsendedDebtsByManProcId(procedure.ManProcID);
                    log.DebugFormat("ID: {0}", procedure.ManProcID);
                    log.DebugFormat("Count: {0}", deptorsDebts.DeptorsDebt.Count());
                    // Procedures with no unsent debts are skipped without a log line.
                    if (deptorsDebts.DeptorsDebt.Count > 0)
                    {
                        AnalyticsModel.DebitorAnalyticsRequest request = GetDebitorAnalyticsRequest(deptorsDebts, procedure.DebtorInfo);
                        if (request != null)
                        {
                            // The request is sent only when the debtor has an OGRN. The bool
                            // result of SendReceivableAnalyseRequest is not checked, so the "sent"
                            // line is printed whenever the call returns.
                            if (request.Debtor != null && !string.IsNullOrEmpty(request.Debtor.Ogrn))
                            {
                                bool res = service.SendReceivableAnalyseRequest(request);
                                SendLogMessage(string.Format("  Данные о дебиторских задолженностях по {0} отправлены.", procedure.DebtorInfo.ShortName));
                            }
                            else
                            {
                                SendLogMessage(string.Format("  Данные о дебиторских задолженностях по {0} не отправлены, т.к. не заполнен ОГРН должника.", procedure.DebtorInfo.ShortName));
                            }
                        }
                        else
                        {
                            SendError(string.Format("  Данные о дебиторских задолженностях по {0} не отправлены.", procedure.DebtorInfo.ShortName));
                        }
                    }
                }
            }
            catch (WebException we)
            {
                SendError("Ошибка при отправке данных о дебиторских задолженностях");
                if (we.Response != null)
                {
                    HttpWebResponse response = (HttpWebResponse)we.Response;
                    log.ErrorFormat("Ошибка при отправке данных о дебиторских задолженностях, URL: {0}, Ответ: {1}", response.ResponseUri, (int)response.StatusCode);
                }
                else
                {
                    log.Error($"Ошибка при отправке данных о дебиторских задолженностях, причина: \"проблемы с подключением к сети интернет\".");
                }
            }
            catch (Exception ex)
            {
                SendError("Ошибка при отправке данных о дебиторских задолженностях");
                log.Error("Ошибка при отправке данных о дебиторских задолженностях", ex);
            }
        }

        /// <summary>
        /// Builds one request per procedure. DebtList is keyed by the debt row ID, so each debt
        /// appears once. Any exception is logged and null is returned, which SendDebtorsDebts
        /// reports as not sent.
        /// </summary>
        private AnalyticsModel.DebitorAnalyticsRequest GetDebitorAnalyticsRequest(DeptorsDebtDS deptorsDebts, DebtorInfo debtorInfo)
        {
            try
            {
                AnalyticsModel.DebitorAnalyticsRequest request = new AnalyticsModel.DebitorAnalyticsRequest()
                {
                    Debtor = new AnalyticsModel.Debtor()
                    {
                        FullName = debtorInfo.FullName,
                        Inn = debtorInfo.INN,
                        Ogrn = debtorInfo.OGRN,
                        Snils = debtorInfo.SNILS
                    },
                    DebtList = new Dictionary<Guid, AnalyticsModel.DebtData>()
                };

                foreach (DeptorsDebtDS.DeptorsDebtRow debtorsDebt in deptorsDebts.DeptorsDebt)
                {
                    // Amounts are turned into text with ToString(), which uses the current
                    // culture, so the decimal separator follows the machine settings. A null date
                    // becomes "", and a null Summ gives a StartAmount of "0".
                    request.DebtList.Add(
                        debtorsDebt.ID,
                        new AnalyticsModel.DebtData()
                        {
                            DateOfCreation = debtorsDebt.IsDebtDateNull() ? "" : debtorsDebt.DebtDate.ToString("yyyy-MM-dd"),
                            Debitor = new AnalyticsModel.Debitor {
                                Inn = debtorsDebt.inn,
                                Ogrn = debtorsDebt.debitor_ogrn,
                                Snils = "",
                                Title = debtorsDebt.DebitorName
                            },
                            RestAmount = GetDebtRestValue(debtorsDebt).ToString(),
                            StartAmount = debtorsDebt.IsSummNull() ? "0": debtorsDebt.Summ.ToString()
                        }
                        );
                }

                return request;
            }
            catch(Exception ex)
            {
                log.ErrorFormat("Ошибка при подготовке запроса для отправки данных о дебиторских задолженностях: {0}", ex.Message);
            }
            return null;
        }

        /// <summary>
        /// Remaining amount = Summ − price_sold − ExactSumm − DebtValue, with each null counted as
        /// 0. For example, 1000 − 200 − 300 − 0 = 500. The result can be negative, and any
        /// exception gives 0.
        /// </summary>
        private static double GetDebtRestValue(DeptorsDebtDS.DeptorsDebtRow debtorsDebt)
        {
            try
            {
                double summ = debtorsDebt.IsSummNull() ? 0 : debtorsDebt.Summ;
                double priceSolid = debtorsDebt.Isprice_soldNull() ? 0 : (double)debtorsDebt.price_sold;
                double exactSumm = debtorsDebt.IsExactSummNull() ? 0 : debtorsDebt.ExactSumm;
                double debtValue = debtorsDebt.IsDebtValueNull() ? 0 : debtorsDebt.DebtValue;
                double result = summ - priceSolid - exactSumm - debtValue;
                return result;
            }
            catch(Exception ex)
            {
                log.ErrorFormat("Ошибка при вычислении остаточной суммы задолженности: {0}", ex.Message);                
            }
            return 0;
        }

        /// <summary>
        /// Получение данных по анализу дебиторских задолженностей
        /// </summary>
        private void GetDebtorsDebtAnalyse()
        {
            try
            {
                DebtorDebtAnalyseBO debts = new DebtorDebtAnalyseBO();
                // The next request asks for maxRevision + 1. For example, a stored maximum of 41
                // makes the request use revision 42.
                int maxRevision = debts.GetMaxRevision();
                DebtorAnalyticsAPI service = new DebtorAnalyticsAPI(OBVEVO.Common.Settings.Instance.ALinkAnalytics, "", _dataTransferSettings.Token, null);
                Dictionary<Guid, AnalyticsModel.DebtAnalyticData> analyticses = service.GetReceivableAnalysesByRevision(maxRevision + 1);
                // A null dictionary means nothing new. Otherwise the analyses are stored and each
                // updated debt row is logged by debitor name.
                if (analyticses != null)
                {
                    IEnumerable<DeptorsDebtDS.DeptorsDebtRow> items = debts.UpdateDebitorDebtAnalyses(analyticses);
                    foreach (DeptorsDebtDS.DeptorsDebtRow item in items)
                    {
                        SendLogMessage(string.Format("> Получены данные по анализу дебиторской задолженности \"{0}\"", item.DebitorName));
                    }
                }
                else
                {
                    SendLogMessage("Нет новых данных о дебиторских задолженностях");
                }
            }
            catch (WebException we)
            {
                SendError("Ошибка при получении завершённых анализов дебиторских задолженностей");
                if (we.Response != null)
                {
                    HttpWebResponse response = (HttpWebResponse)we.Response;
                    log.ErrorFormat("Ошибка при получении завершённых анализов дебиторских задолженностей, URL: {0}, Ответ: {1}", response.ResponseUri, (int)response.StatusCode);
                }
                else
                {
                    log.Error($"Ошибка при получении завершённых анализов дебиторских задолженностей, причина: \"проблемы с подключением к сети интернет\".");
                }
            }
            catch (Exception ex)
            {
                SendError("Ошибка при получении завершённых анализов дебиторских задолженностей");
                log.ErrorFormat("Ошибка при получении завершённых анализов дебиторских задолженностей: {0}", ex.Message);
            }
        }

        /// <summary>
        /// Blocks the caller until the worker has started (or until the start failed), then sets
        /// the flag. The handle stays set after a session ends, so a later call returns at once.
        /// The flag it sets is cleared by the next StartDataTransfer.
        /// </summary>
        public void CancelStart()
        {
            if (WaitHandle.WaitAny(new WaitHandle[] { _cancelSignalWaitHandle }) == 0)
            {
                _cancelFlag = true;
                SendError("Начало процесса остановки обмена данными (это может занять некоторое время)..");
            }
        }

        public void StartDataTransfer()
        {
            // Resetting the handle before anything else makes a CancelStart issued from now on
            // wait for the new worker.
            _cancelSignalWaitHandle.Reset();
            _cancelFlag = false;
            _addedEvents = 0;
            _addedGEvents = 0;
            _addedElrolorOutcomes = 0;            
            //логируем начало обмена данными в БД
            try
            {
                OnStartStop();
            }
            catch
            {
                // If the log setup throws, the handle is released so a waiting CancelStart does
                // not block forever. The exception then goes to the caller, and no worker is
                // started.
                _cancelSignalWaitHandle.Set();
                throw;
            }

            _transferWorker = new BackgroundWorker();
            _transferWorker.DoWork += TransferWorkerDoWork;
            _transferWorker.RunWorkerCompleted += TransferWorkerRunWorkerCompleted;
            // DoWork runs on a thread-pool thread. RunWorkerCompleted is raised through the
            // synchronization context of the thread that called RunWorkerAsync, which is the UI
            // thread when the call comes from one.
            _transferWorker.RunWorkerAsync();
        }

        /// <summary>
        /// Needs an existing user, or ArgumentException is thrown. Without a LogFilePath in the
        /// settings, a relative path is generated from the start time and the login. The log row
        /// keeps the path as given, before it is made absolute. The finish times of the user and of
        /// each procedure are set to the start time here, and are set again at completion.
        /// </summary>
        private void OnStartStop()
        {
            DateTime operationDateTime = DateTime.Now;
            UserDS userDs = UserBO.GetById(_dataTransferSettings.UserId);
            if (userDs.User.Count == 0)
                throw new ArgumentException("Пользователя с таким идентификатором не существует");
            string logFilePath = _dataTransferSettings.LogFilePath;
            if (string.IsNullOrEmpty(logFilePath))
            {
                string login = string.Empty;
                if (!userDs.User[0].IsloginNull())
                    login = userDs.User[0].login;
                logFilePath = GenerateLogFilePath(operationDateTime, login);
            }
            // The relative form is stored in the log record. Only the file actually opened is
            // combined with the logs root.
            _userLogId = InsertUserLog(operationDateTime, logFilePath);
            if (!Path.IsPathRooted(logFilePath))
            {
                string dataTransferLogsRootPath = FileStorageBO.GetDataTransferLogsPath();
                logFilePath = Path.Combine(dataTransferLogsRootPath, logFilePath);
            }
            
            string directoryLogFilePath = Path.GetDirectoryName(logFilePath);
            if (!Directory.Exists(directoryLogFilePath))
                Directory.CreateDirectory(directoryLogFilePath);

            foreach (DataTransferProcedureInfo procedure in _procedureList)
                DataExchangeBO.UpdateDataExchangeFinishTime(operationDateTime, procedure.ManProcID);
            userDs.User[0].data_exchange_finish = operationDateTime;
            UserBO.Update(userDs, null);
            try
            {
                // append is false, so an existing file with the same path is overwritten. If
                // opening fails, the database log row and the finish times written above remain.
                _logWriter = new StreamWriter(logFilePath, false, Encoding.UTF8);
            }
            catch(IOException e)
            {
                log.Error(e.Message, e);
                if(_logWriter != null)
                    _logWriter.Dispose();
                _logWriter = null;
                throw;
            }
        }        

        /// <summary>
        /// Detaches itself, closes the file, then writes the summary and the finish time to the log
        /// row and updates the finish times again. Any database error is only logged, so
        /// DataTransferFinished is still raised.
        /// </summary>
        private void TransferWorkerRunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            _transferWorker.RunWorkerCompleted -= TransferWorkerRunWorkerCompleted;
            if (_logWriter != null)
                _logWriter.Dispose();
            _logWriter = null;
            // Closing the writer first means messages sent from here on reach only the MessageSent
            // and ErrorSent subscribers, not the file.
            string operationResult = FormBusinessProcessOperationResult(); 
            DateTime operationDateTime = DateTime.Now;
            try
            {
                WriteLog(operationDateTime, operationResult);
                
                //обновление данных пользователя
                foreach (DataTransferProcedureInfo procedure in _procedureList)
                    DataExchangeBO.UpdateDataExchangeFinishTime(operationDateTime, procedure.ManProcID);
                UserDS userDs = UserBO.GetById(_dataTransferSettings.UserId);
                if (userDs.User.Count > 0)
                {
                    userDs.User[0].data_exchange_finish = operationDateTime;
                    UserBO.Update(userDs, null);
                }
            }
            catch (Exception ex)
            {
                log.Error("Произошла ошибка при сохранении журнала обновления данных", ex);
            }

            DataTransferResult result = DataTransferResult.OK;
            // Cancelled is checked before e.Result, because reading Result after a cancelled run
            // throws InvalidOperationException. An InvalidCastException while reading the result
            // is treated as OK.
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
            if (DataTransferFinished != null)
                DataTransferFinished(result);
        }

        private void OnCancelStop()
        {
            SendError(".. обмен данными успешно остановлен.");
        }

        /// <summary>
        /// Throws ArgumentException when the manager row is missing. Nullable columns are copied
        /// only when set. The password is decrypted only when it is non-empty, and a null INN
        /// becomes an empty string.
        /// </summary>
        private DataTransferManagerInfo GetManagerInfo(Guid managerId)
        {
            ManagerDS managerDs = ManagerBO.GetById(managerId);
            if (managerDs.Manager.Count == 0)
                throw new ArgumentException("Сведения об арбитражном управляющем не были найдены в базе данных");

            ManagerDS.ManagerRow managerRow = managerDs.Manager[0];
            DataTransferManagerInfo managerInfo = new DataTransferManagerInfo();
            managerInfo.Id = managerId;
            if (!managerRow.IsfirstnameNull())
            {
                managerInfo.FirstName = managerRow.firstname;
            }
            if (!managerRow.IslastnameNull())
            {
                managerInfo.LastName = managerRow.lastname;
            }
            if (!managerRow.IsmiddlenameNull())
            {
                managerInfo.MiddleName = managerRow.middlename;
            }
            if (!managerRow.Iselrolor_regnumNull())
            {
                managerInfo.ElrolorRegNum = managerRow.elrolor_regnum;
            }
            if (!managerRow.Isrsit_loginNull())
            {
                managerInfo.RsitLogin = managerRow.rsit_login;
            }
            if (!managerRow.Isrsit_passwordNull())
            {
                string encriptedpassword = managerRow.rsit_password;
                if (!string.IsNullOrEmpty(encriptedpassword))
                {
                    managerInfo.RsitPassword = Util.DecriptString(encriptedpassword);
                }
            }

            managerInfo.AllowDatamartOffert = managerRow.is_accept_data_mart;
            managerInfo.Inn = !managerRow.IsinnNull() ? managerRow.inn : string.Empty;
            return managerInfo;
        }

        /// <summary>
        /// Builds the full procedure info from the short records. The debtor folder name gets a
        /// length budget of 247 − 100 − the length of the AConnectedFMRoot setting. For example, a
        /// root of 8 characters gives 139, and a 150-character short name is cut to 139. A
        /// procedure whose filling throws is logged and left out of the list.
        /// </summary>
        private void SetProcedures(List<DataTransferProcedureInfoShort> proceduresShort)
        {
            _procedureList = new List<DataTransferProcedureInfo>();
            int SHELL_PATH_MAX      = 247;  // максимальная длина пути
            int debtorNameMaxLength = EFRSB_PROCEDURES_DEBTORS; // максимальная длина имени должника
            int pointsForTail       = 3;    // количество символов для хвоста в конце имени
            int diskRootLen         = OBVEVO.Common.Settings.Instance.AConnectedFMRoot.Length;
            int maxFolderNameLen    = SHELL_PATH_MAX - debtorNameMaxLength - diskRootLen;

            // если максимальная длина имени папки с процедурой меньше или равна количеству символов
            // для хвоста в конце имени папки, значит файловая система не сможет создать папку с процедурой
            if (maxFolderNameLen <= pointsForTail)
                throw new Exception("Невозможно создать раздел в файловом хранилище");

            // A relative manager folder is resolved against the directory of this assembly, so
            // DebtorFolder always holds a rooted path.
            string managerDebtorsFolder = Data.BO.FileStorageBO.GetManagerFolderName(_dataTransferSettings.ManagerId, null);            
            managerDebtorsFolder = Path.Combine(OBVEVO.Common.Settings.Instance.AConnectedFMRoot, managerDebtorsFolder);
            if (!Path.IsPathRooted(managerDebtorsFolder))
            {
                string currentPath = Path.GetDirectoryName(GetType().Assembly.Location);
                managerDebtorsFolder = Path.Combine(currentPath, managerDebtorsFolder);
            }

            foreach (DataTransferProcedureInfoShort shortInfo in proceduresShort)
            {
                DataTransferProcedureInfo procInfo = new DataTransferProcedureInfo();
                try
                {
                    procInfo.ManProcID = shortInfo.ManProcID;
                    procInfo.AllowCTB = shortInfo.AllowCTB;
                    procInfo.AllowSendKmToDatamart = shortInfo.AllowSendKmToDatamart;
                    procInfo.AllowSendRegistryToDatamart = shortInfo.AllowSendRegistryToDatamart;
                    procInfo.AllowSendReportToDatamart = shortInfo.AllowSendReportToDatamart;
                    procInfo.AllowSendRttToDatamart = shortInfo.AllowSendRttToDatamart;
                    procInfo.IsDeptorPayer = shortInfo.IsDeptorPayer;
                    procInfo.SendKmForBidding = shortInfo.SendKmForBidding;
                    ManagerProcedureDS manProcDs = ManagerProcedureBO.GetByManProcId(shortInfo.ManProcID);
                    if (manProcDs.ManagerProcedure.Count > 0)
                    {
                        ManagerProcedureDS.ManagerProcedureRow manProcRow = manProcDs.ManagerProcedure[0];
                        if (!manProcRow.Isverdict_def_idNull())
                        {
                            procInfo.CaseNo = manProcRow.verdict_def_id;
                        }
                        procInfo.DebtorInfo = GetDebtorInfo(manProcDs);
                        SetProcAndProcType(manProcDs, procInfo);
                    }
                    // ShortName has to be set at this point. An exception here is caught below,
                    // and the procedure is dropped from the session.
                    int debtorNameLength = procInfo.DebtorInfo.ShortName.Length;
                    string debtorNameForFolder = string.Empty;
                    if (debtorNameLength <= maxFolderNameLen)
                    {
                        debtorNameForFolder = procInfo.DebtorInfo.ShortName;
                    }
                    else
                    {
                        debtorNameForFolder = procInfo.DebtorInfo.ShortName.Substring(0, maxFolderNameLen);
                    }
                    // NormalizeFileName is applied to the name, then CR and LF are removed. The
                    // folder becomes "<name>, <ProcType>" under the manager folder.
                    debtorNameForFolder = Util.NormalizeFileName(debtorNameForFolder);
                    debtorNameForFolder = debtorNameForFolder.Replace("\r", "").Replace("\n", "");
                    string debtorFolder = string.Format("{0}, {1}", debtorNameForFolder, procInfo.ProcType);
                    procInfo.DebtorFolder = Path.Combine(managerDebtorsFolder, debtorFolder);
                    _procedureList.Add(procInfo);
                }
                catch (Exception ex)
                {
                    string dName = string.Empty;
                    if (procInfo != null && procInfo.DebtorInfo != null && !string.IsNullOrEmpty(procInfo.DebtorInfo.ShortName))
                    {
                        dName = procInfo.DebtorInfo.ShortName;
                    }
                    log.ErrorFormat("Ошибка при подготовке к обмену данных: не удалось заполнить информацию по должнику ({0}), причина: {1}", dName, ex.Message);
                    continue;
                }
            }
     
            // Runs after the list is complete, so the datamart flags of every kept procedure are
            // cleared when the manager has not accepted the offer.
            CheckAllowedDatamartOfert();
        }

        private void CheckAllowedDatamartOfert()
        {
            foreach (DataTransferProcedureInfo procInfo in _procedureList)
            {
                // With the offer not accepted, all four datamart flags and AllowCTB are cleared.
                // The UploadToDataMart filter then finds nothing, and the first stage only reports
                // that there is no data to send.
                if (!_managerInfo.AllowDatamartOffert)
                {
                    procInfo.AllowSendKmToDatamart = false;
                    procInfo.AllowSendRegistryToDatamart = false;
                    procInfo.AllowSendReportToDatamart = false;
                    procInfo.AllowSendRttToDatamart = false;
                    procInfo.AllowCTB = false;
                }
            }
        }

        private DebtorInfo GetDebtorInfo(ManagerProcedureDS manProcDs)
        {

            // Uses the deptor_id of the first ManagerProcedure row. Without a deptor row, an empty
            // DebtorInfo is returned, and its ID keeps its default value.
            DeptorDS deptorDs = DataExchangeDeptorBO.GetById(manProcDs.ManagerProcedure[0].deptor_id);
            DebtorInfo debtorInfo = new DebtorInfo();

            if (deptorDs.Deptor.Count > 0)
            {
                DeptorDS.DeptorRow deptorRow = deptorDs.Deptor[0];

                debtorInfo.ID = deptorRow.deptor_id;

                if (!deptorRow.IsogrnNull())
                {
                    debtorInfo.OGRN = deptorRow.ogrn;
                }

                if (!deptorRow.IsinnNull())
                {
                    debtorInfo.INN = deptorRow.inn;
                }

                if (!deptorRow.IsfullnameNull())
                {
                    debtorInfo.FullName = deptorRow.fullname;
                }

                if (!deptorRow.IssnilsNull())
                {
                    debtorInfo.SNILS = deptorRow.snils;
                }

                if (!deptorRow.IsnameNull())
                {
                    debtorInfo.ShortName = deptorRow.name;
                }
            }
            return debtorInfo;
        }

        private Guid InsertUserLog(DateTime startExportDate, string filePath)
        {
            UserDS userDs = UserBO.GetById(_dataTransferSettings.UserId);
            if (userDs.User.Count == 0)
                throw new ArgumentException("Нет пользователя с таким идентификатором");

            DataExchangeLogDS logDs = new DataExchangeLogDS();
            DataExchangeLogDS.DataExchangeLogRow logRow = logDs.DataExchangeLog.NewDataExchangeLogRow();
            // A new Guid identifies the session's log row, and _userLogId keeps it. The finish
            // date and description stay null until WriteLog fills them at completion.
            logRow.data_exchange_log_id = Guid.NewGuid();
            logRow.SetdescriptionNull();
            logRow.filepath = filePath;
            logRow.Setfinish_dateNull();
            logRow.start_date = startExportDate;
            logRow.user_id = _dataTransferSettings.UserId;
            // Marks whether the session was started by the timer, taken from IsAutomatic in the
            // settings.
            logRow.is_started_by_timer = _dataTransferSettings.IsAutomatic;
            logDs.DataExchangeLog.AddDataExchangeLogRow(logRow);

            DataExchangeLogBO.Insert(logDs, null);
            return logRow.data_exchange_log_id;
        }

        private void WriteLog(DateTime endExportDate, string message)
        {
            DataExchangeLogDS logDs = DataExchangeLogBO.GetById(_userLogId);
            // A missing row throws ArgumentException, which the completion handler catches and
            // logs.
            if (logDs.DataExchangeLog.Count == 0)
                throw new ArgumentException("Нет записи журнала с таким идентификатором");
            logDs.DataExchangeLog[0].description = message;
            logDs.DataExchangeLog[0].finish_date = endExportDate;
            DataExchangeLogBO.Update(logDs);
        }

        private string GenerateLogFilePath(DateTime dt, string userName)
        {
            string logfileName = dt.ToString("yyyy-MM-dd");
            string fileLogName = dt.ToString("HH-mm");
            // Gives the relative path "<yyyy-MM-dd>\<yyyy-MM-dd>_<HH-mm>_<login>.txt". An empty
            // login leaves "_.txt" at the end. Two sessions of the same user in the same minute
            // get the same path, and the second overwrites the first.
            return string.Format("{0}\\{0}_{1}_{2}.txt", logfileName, fileLogName, userName);
        }

        /// <summary>
        /// ProcedureId and ProcType stay unset when either row is missing. A procedure without
        /// ProcType cannot match the type filters used by the control-person stage or the content
        /// sync.
        /// </summary>
        private void SetProcAndProcType(ManagerProcedureDS manProcDs, DataTransferProcedureInfo procInfo)
        {
            if (manProcDs.ManagerProcedure.Count > 0)
            {
                Guid procedureId = manProcDs.ManagerProcedure[0].procedure_id;
                ProcedureDS procDs = ProcedureBO.GetById(procedureId, null, null);
                if (procDs.Procedure.Count > 0)
                {
                    procInfo.ProcedureId = procDs.Procedure[0].procedure_id;
                    procInfo.ProcType = procDs.Procedure[0].shortname;
                }
            }
        }

        /// <summary>
        /// Joins the non-zero counters with ", " and ends with a period. For example, 3 messages
        /// and 2 outcomes give "3 efrsb, 2 расход&lt;ending&gt; efrsb.", with the ending from
        /// GetWordEnding. When all three counters are 0, the fixed text for "nothing loaded" is
        /// returned.
        /// </summary>
        private string FormBusinessProcessOperationResult()
        {
            StringBuilder sb = new StringBuilder();
            if (_addedEvents > 0)
            {
                if (sb.Length > 0) sb.Append(", ");
                sb.AppendFormat("{0} efrsb", _addedEvents);
            }
            if (_addedGEvents > 0)
            {
                if (sb.Length > 0) sb.Append(", ");
                string eventsEnding = StringUtils.GetWordEnding(_addedGEvents, "е", "я", "й");
                sb.AppendFormat("{0} событи{1} Google календаря", _addedGEvents, eventsEnding);
            }
            if (_addedElrolorOutcomes > 0)
            {
                if (sb.Length > 0) sb.Append(", ");
                string endingOutcomes = StringUtils.GetWordEnding(_addedElrolorOutcomes, string.Empty, "а", "ов");
                sb.AppendFormat("{0} расход{1} efrsb", _addedElrolorOutcomes, endingOutcomes);
            }
            if (sb.Length > 0)
            {
                sb.Append(".");
                return sb.ToString();
            }
            return "ничего не загружено.";
        }

        private List<CourtDocInfo> GetAllDocList(Guid manprocid)
        {
            try
            {
                // The publish date of each document is relabelled as UTC through
                // ConvertDateTimeKind. Any exception is logged and rethrown wrapped in a new
                // Exception.
                List<CourtDocInfo> allDocList = CourtDocumentsBO.GetCourtDocList(manprocid, true);
                foreach (CourtDocInfo cdinfo in allDocList)
                {
                    DateTime tmpDate = cdinfo.PublishDate;
                    tmpDate = ConvertDateTimeKind(tmpDate, DateTimeKind.Utc);
                    cdinfo.PublishDate = tmpDate;
                }
                return allDocList;
            }
            catch(Exception ex)
            {
                log.Error("Ошибка при получении списка всех документов по процедуре: {0}", ex);
                throw new Exception("Ошибка при получении списка всех документов по процедуре", ex);
            }
            
        }

        private DateTime ConvertDateTimeKind(DateTime inputDate, DateTimeKind kind = DateTimeKind.Utc)
        {
            DateTime _dt = inputDate;
            // Builds a new value from year through second, so milliseconds and smaller ticks are
            // dropped. The clock time is not shifted: only its Kind becomes Utc.
            return new DateTime(_dt.Year, _dt.Month, _dt.Day, _dt.Hour, _dt.Minute, _dt.Second, DateTimeKind.Utc);
        }
    }
}
