/*
 * Wraps a registration-service client for a trial registration flow: start a trial with the
 * manager's data and a utm tag, send the verification code, save an email, resend the code, and
 * finish registration to get a contract number. Each public method creates a result with IsSuccess
 * false, calls one client method, and copies ok and message into the result, setting
 * OperationFailed when ok is false. When the client throws because the ok flag is not true, the
 * response body is deserialized into the same result. Other exceptions are logged through
 * HandleException and mapped to an error type by GetErrorTypeByException. The later steps take an
 * idTrial argument, which is the kind of identifier ContractStart returns in IdTrial.
 */
using System;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.IO;
using log4net;
using OBVEVO.Common;
using Newtonsoft.Json;

using gartaro.valvinia;
using static gartaro.valvinia.RestClient;
using gartaro.valvinia.ralt;

namespace GARTARO.ServerLicense.Ralt
{

    /// <summary>
    /// Класс для описания общей работы
    /// с сервисом регистрации LORDATEC и лицензий.
    /// </summary>
    public class RaltAPI
    {
        /// <summary>
        /// One static logger shared by every instance; all handlers below write through it.
        /// </summary>
        private static ILog log = LogManager.GetLogger(typeof(RaltAPI));

        /// <summary>
        /// Built once in the constructor and readonly, so the address and proxy settings chosen
        /// there apply to every call made through this instance.
        /// </summary>
        private readonly gartaro.valvinia.ralt.Client  raltInstance;

        public RaltAPI()
        {
            // The service address is read from the Settings singleton only here, so changing
            // Settings later does not affect an instance that already exists.
            var link = Settings.Instance.RaltLink;
            raltInstance = new gartaro.valvinia.ralt.Client(link);

            // The proxy host, port, login and password are copied only when AUseProxy is true;
            // otherwise the client keeps whatever proxy defaults it has.
            if (Settings.Instance.AUseProxy)
            {
                raltInstance.proxy_host     = Settings.Instance.AProxyServer;
                raltInstance.proxy_port     = Settings.Instance.AProxyPort;
                raltInstance.proxy_login    = Settings.Instance.AProxyLogin;
                raltInstance.proxy_password = Settings.Instance.AProxyPassword;
            }
        }

        /// <summary>
        /// Запрос регистрации пробной версии.
        /// </summary>
        /// <param name="amaVersion">Версия АМА.</param>
        /// <param name="raltManager">АУ.</param>
        /// <returns></returns>
        public RaltContractStartResult ContractStart(RaltManager raltManager, string amaVersion)
        {
            // входные параметры
            var manager     = GetManagerForTransmit(raltManager);
            // May be null when the installer-name file is missing, cannot be read or does not
            // match the pattern; the null is passed on to the service unchanged.
            var utm         = GetUTM();

            // выходные параметры
            gartaro.valvinia.ralt.На_запрос_регистрации  response = null;

            // описание метода, что выполняется в момент запроса 
            // в просьбе сообщения об ошибках
            var methodLable = "Начало регистрации триала";
            // Starting with IsSuccess false means that any exception path which never reaches a
            // server answer still reports failure.
            var contractResult = new RaltContractStartResult();
            contractResult.IsSuccess = false;

            // Only the service call is inside this try; GetManagerForTransmit above runs outside
            // it, so a null raltManager throws NullReferenceException to the caller instead of
            // producing a result.
            try
            {
                // запрос
                response = raltInstance.Запросить_регистрацию_пробной_версии_LORDATEC_для(amaVersion, manager, utm);
                // If the client returned null here, reading ok would throw NullReferenceException;
                // the general catch below would then map it to Unexpected.
                contractResult.IsSuccess    = response.ok;
                contractResult.Message      = response.message;

                if (response.ok)
                {
                    // IdTrial is filled only on success, and the log entry is written only when
                    // the identifier is non-empty.
                    contractResult.IdTrial  = response.id_Trial;
                    // личный код для LORDATEC
                    if (!string.IsNullOrEmpty(contractResult.IdTrial))
                    {
                        log.InfoFormat("Регистрация триала, присвоен идентификатор триала: {0}", contractResult.IdTrial);
                    }
                }
                else
                {
                    // Неуспешный статус ответа. 
                    // Задан тип ошибки.
                    contractResult.ErrorType = RaltAPIErrors.OperationFailed;
                    log.ErrorFormat("Не удаётся зарегистрировать триал. Причина: '{0}'.", response.message);
                }
            }
            catch (Flag_ok_of_parsed_response_is_not_true_Exception ex)
            {
                // The inner try is needed because the body may not parse as the expected response
                // type; in that case the original client exception is logged through the standard
                // handler instead.
                try
                {
                    // дисериализуем тело ответа
                    this.DeserializeRaltResult<gartaro.valvinia.ralt.На_запрос_регистрации>(ex.response_body, contractResult);
                    log.ErrorFormat("Не удаётся зарегистрировать триал. Причина: '{0}'.", contractResult.Message);
                }
                catch (Exception)
                {
                    // выводим стандартное сообщение об ошибке
                    HandleException(methodLable, ex);
                }
            }
            catch (System.Exception ex)
            {
                // HandleException only writes a log entry; the error type is chosen separately on
                // the next line from the same exception.
                HandleException(methodLable, ex);
                contractResult.ErrorType  = GetErrorTypeByException(ex);
            }

            return contractResult;
        }

        /// <summary>
        /// Завершение регистрации - отправка кода подтверждения.
        /// </summary>
        /// <param name="idTrial"></param>
        /// <param name="verifyCode"></param>
        public RaltResult ContractReg(string idTrial, string verifyCode)
        {
            // выходные параметры
            BaseResponse  response = null;

            // описание метода, что выполняется в момент запроса 
            // в просьбе сообщения об ошибках
            var methodLable     = "Подтверждение кода";
            // A RaltContractRegResult is built even though the declared return type is RaltResult;
            // its ContractNumber stays null here, because only ContractRegConfirm fills it.
            var ralResult       = new RaltContractRegResult();
            ralResult.IsSuccess = false;

            try
            {
                // запрос
                response                 = raltInstance.Сообщить_полученный_код_подтверждения(idTrial, verifyCode);
                ralResult.IsSuccess      = response.ok;
                ralResult.Message        = response.message;

                // A false ok gives OperationFailed, while the server's message is kept in Message
                // for the caller.
                if (! response.ok)
                {
                    // Неуспешный статус ответа. 
                    // Задан тип ошибки.
                    log.ErrorFormat("Не удаётся подтвердить код. Причина: '{0}'.", response.message);
                    ralResult.ErrorType  = RaltAPIErrors.OperationFailed;
                }
            }
            catch (Flag_ok_of_parsed_response_is_not_true_Exception ex)
            {
                try
                {
                    // дисериализуем тело ответа
                    this.DeserializeRaltResult<BaseResponse>(ex.response_body, ralResult);
                    log.ErrorFormat("Не удаётся подтвердить код. Причина: '{0}'.", ralResult.Message);
                }
                catch (Exception)
                {
                    // выводим стандартное сообщение об ошибке
                    HandleException(methodLable, ex);
                }
            }
            catch (System.Exception ex)
            {
                HandleException(methodLable, ex);
                ralResult.ErrorType  = GetErrorTypeByException(ex);
            }

            return ralResult;
        }

        /// <summary>
        /// Сохранение электронного адреса (email) пользователя.
        /// </summary>
        /// <param name="idTrial"></param>
        /// <param name="email"></param>
        public RaltResult ContractRegEmail(string idTrial, string email)
        {
            // описание метода, что выполняется в момент запроса 
            // в просьбе сообщения об ошибках
            var methodLable         = "Сохранение электронной почты";
            // The error-handling pattern is the same as in ContractReg, but email validation comes
            // first.
            var ralResult           = new RaltResult();
            ralResult.IsSuccess     = false;

            try
            {
                // Validation runs locally before any network call. For example, "user@host" fails
                // because the domain has no dot, so the service is never contacted: ErrorType
                // becomes NotValidClientRequest and Message stays null. A null email makes
                // Regex.IsMatch throw ArgumentNullException, which the general catch maps to
                // Unexpected.
                if (IsEmailValid(email))
                {
                    // запрос
                    BaseResponse response     = raltInstance.Сохранить_указанную_электронную_почту(idTrial, email);
                    ralResult.IsSuccess       = response.ok;
                    ralResult.Message         = response.message;

                    if (! response.ok)
                    {
                        ralResult.ErrorType  = RaltAPIErrors.OperationFailed;
                        log.ErrorFormat("Не удаётся сохранить email арбитражного управляющего. Причина: '{0}'.", response.message);
                    }
                }
                else
                {
                    // Невалидный адрес электронной почты.
                    ralResult.ErrorType  = RaltAPIErrors.NotValidClientRequest;
                }
            }
            catch (Flag_ok_of_parsed_response_is_not_true_Exception ex)
            {
                try
                {
                    // дисериализуем тело ответа
                    this.DeserializeRaltResult<BaseResponse>(ex.response_body, ralResult);
                    log.ErrorFormat("Не удаётся сохранить email арбитражного управляющего. Причина: '{0}'.", ralResult.Message);
                }
                catch (Exception)
                {
                    // выводим стандартное сообщение об ошибке
                    HandleException(methodLable, ex);
                }
            }
            catch (System.Exception ex)
            {
                HandleException(methodLable, ex);
                ralResult.ErrorType  = GetErrorTypeByException(ex);
            }

            return ralResult;
        }


        /// <summary>
        /// Запрос на повторную отправку кода подтверждения.
        /// </summary>
        /// <param name="idTrial"></param>
        /// <param name="raltManager"></param>
        public RaltResult ResendCode(string idTrial, RaltManager raltManager)
        {
            // описание метода, что выполняется в момент запроса 
            // в просьбе сообщения об ошибках
            var methodLable      = "Повторная отправка кода";
            // The conversion runs before the try, so a null raltManager throws out of ResendCode
            // instead of being turned into a failed result.
            var manager          = GetManagerForTransmit(raltManager);
            var result           = new RaltResult();
            result.IsSuccess     = false;

            try
            {
                BaseResponse response = raltInstance.Выслать_код_подтверждения_повторно(idTrial, manager);
                // On a normal response, IsSuccess and Message mirror the server's ok and message
                // fields.
                result.IsSuccess   = response.ok;
                result.Message     = response.message;
                
                if (! response.ok)
                {
                    // Неуспешный статус ответа. 
                    // Задан тип ошибки.
                    result.ErrorType   = RaltAPIErrors.OperationFailed;
                    log.ErrorFormat("Не удаётся повторить отправку кода. Причина: '{0}'.", response.message);
                }
            }
            catch (Flag_ok_of_parsed_response_is_not_true_Exception ex)
            {
                try
                {
                    // дисериализуем тело ответа
                    this.DeserializeRaltResult<BaseResponse>(ex.response_body, result);
                    log.ErrorFormat("Не удаётся повторить отправку кода. Причина: '{0}'.", result.Message);
                }
                catch (Exception)
                {
                    // выводим стандартное сообщение об ошибке
                    HandleException(methodLable, ex);
                }
            }
            catch (System.Exception ex)
            {
                HandleException(methodLable, ex);
                result.ErrorType = GetErrorTypeByException(ex);
            }

            return result;
        }

        /// <summary>
        /// Подтверждение кода и получения контракта.
        /// </summary>
        public RaltContractRegResult ContractRegConfirm(string idTrial)
        {
            // выходные параметры
            gartaro.valvinia.ralt.На_код_подтверждения  response = null;

            // описание метода, что выполняется в момент запроса 
            // в просьбе сообщения об ошибках
            var methodLable     = "Подтверждение регистрации договора";
            var ralResult       = new RaltContractRegResult();
            ralResult.IsSuccess = false;

            try
            {
                // запрос завершения регистрации
                response         = raltInstance.Завершить_регистрацию(idTrial);
                // ok and message are copied before the branch, so the caller sees the server's
                // message on success as well as on failure.
                ralResult.IsSuccess  = response.ok;
                ralResult.Message     = response.message;

                // ContractNumber is set only when ok is true; on failure it stays null.
                if (response.ok)
                {
                    // записываем полученный номер контракта со статусом успешно
                    ralResult.ContractNumber = response.Номер_договора;
                }
                else
                {
                    // Неуспешный статус ответа. 
                    // Задан тип ошибки.
                    log.ErrorFormat("Не удаётся подтвердить регистрацию триала. Причина: '{0}'.", response.message);
                    ralResult.ErrorType      = RaltAPIErrors.OperationFailed;
                }
            }
            catch (Flag_ok_of_parsed_response_is_not_true_Exception ex)
            {
                try
                {
                    // дисериализуем тело ответа
                    this.DeserializeRaltResult<gartaro.valvinia.ralt.На_код_подтверждения>(ex.response_body, ralResult);
                    log.ErrorFormat("Не удаётся подтвердить регистрацию триала. Причина: '{0}'.", ralResult.Message);
                }
                catch (Exception)
                {
                    // выводим стандартное сообщение об ошибке
                    HandleException(methodLable, ex);
                }
            }
            catch (System.Exception ex)
            {
                HandleException(methodLable, ex);
                ralResult.ErrorType      = GetErrorTypeByException(ex);
            }

            return ralResult;
        }

        /// <summary>
        /// Десериализация тела ответа
        /// в случае получения невалидного ответа.
        /// </summary>
        private void DeserializeRaltResult<TResponse>(string tx, RaltResult result) where TResponse : BaseResponse
        {
            // If the body is not JSON that fits TResponse, DeserializeObject throws; a body that
            // yields null makes response.ok throw. Either way the caller's inner catch takes over.
            var response         = JsonConvert.DeserializeObject<TResponse>(tx);
            result.IsSuccess     = response.ok;
            result.Message       = response.message;
            // OperationFailed is set unconditionally, even when the body's ok flag is true,
            // because this method is reached only from the not-ok exception path.
            result.ErrorType     = RaltAPIErrors.OperationFailed;
        }

        /// <summary>
        /// Валидация электронного адреса, переданного пользователем.
        /// </summary>
        private bool IsEmailValid(string email)
        {
            var patternEmail = 
                @"^(([^<>()\[\]\\.,;:\s@]+(\.[^<>()\[\]\\.,;:\s@]+)*)|(.+))@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\])|(([a-zA-Z\-0-9]+\.)+[a-zA-Z]{2,}))$";

            // The pattern is anchored at both ends, so the whole string must match.
            return Regex.IsMatch(email, patternEmail);
        }

        /// <summary>
        /// Определение типа ошибки по обнаруженному эксепшену.
        /// </summary>
        private RaltAPIErrors GetErrorTypeByException(System.Exception exception)
        {
            // A WebException whose status is anything other than ProtocolError (for example a
            // timeout or a failed name resolution) counts as a connection problem. ProtocolError
            // means the server answered with an HTTP error such as 500, so it maps to
            // RaltServiceProblems.
            var webEx = exception as System.Net.WebException;
            if (webEx != null)
            {
                if (IsWebExceptAboutConnectionProblems(webEx))
                {
                    return RaltAPIErrors.ConnectionProblems;
                }

                return RaltAPIErrors.RaltServiceProblems;
            }

            // An HttpResponseException is judged by its inner exception. If the inner exception is
            // null or is not a WebException, the check returns false and the result is
            // RaltServiceProblems.
            var httpResEx = exception as gartaro.valvinia.Client.HttpResponseException;
            if (httpResEx != null)
            {
                if (IsWebExceptAboutConnectionProblems(httpResEx.InnerException))
                {
                    return RaltAPIErrors.ConnectionProblems;
                }

                return RaltAPIErrors.RaltServiceProblems;
            }

            // Any other exception type, including the client's parse and validation exceptions
            // unless they derive from the two types above, is reported as Unexpected.
            return RaltAPIErrors.Unexpected;
        }

        /// <summary>
        /// Преобразовывает RaltManager 
        /// под структуру клиента АУ для передачи.
        /// </summary>
        private gartaro.valvinia.ralt.АУ GetManagerForTransmit(
             RaltManager raltManager)
        {
            // A plain field-by-field copy with no checks; null or empty strings are passed through
            // to the service as they are.
            return new gartaro.valvinia.ralt.АУ
            {
                Имя                                             = raltManager.Firstname,
                Фамилия                                         = raltManager.Lastname,
                Отчество                                        = raltManager.Middlename,
                Регистрационный_номер_в_ЕФРСБ                   = raltManager.EFRSB_Number,
                Указан_как                                      = GetManagerRegType(raltManager.ManagerRegType),
                Номер_мобильного_телефона_для_кода_подтверждения = raltManager.Phone,
                ИНН                                             = raltManager.INN
            };

        }

        /// <summary>
        /// Преобразовывает данные перечисления регистрации АУ.
        /// </summary>
        private gartaro.valvinia.ralt.АУ.Вариант_указания GetManagerRegType(
            RaltManagerRegType регистрация)
        {
            // An unknown registration type is sent as 0 (not specified) instead of failing locally.
            switch (регистрация)
            {
                case RaltManagerRegType.ByEfrsb:
                    return gartaro.valvinia.ralt.АУ.Вариант_указания.Из_ефсрб;
                case RaltManagerRegType.TestManager:
                    return gartaro.valvinia.ralt.АУ.Вариант_указания.Стандартный_тестовый;
                case RaltManagerRegType.NewManager:
                    return gartaro.valvinia.ralt.АУ.Вариант_указания.Новый;
                default:
                    return default(gartaro.valvinia.ralt.АУ.Вариант_указания);
            }
        }

        /// <summary>
        /// Получение utm-метки из установочного имени файла программы.
        /// </summary>
        private string GetUTM()
        {
            // The file is looked up under the current user's roaming application data folder, with
            // the subfolder joined using a Windows backslash.
            var fileInstallerName   = System.IO.Path.
                                      Combine(
                                      System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "EvvoTo\\AMA"), 
                                      "installerfilename.txt");

            // Stays null unless a tag is actually extracted below.
            string result = null;

            // An empty string rather than null, so that when the file is missing the regex runs on
            // "", finds no match and the method returns null.
            string installerName = "";
            try
            {
                if (File.Exists(fileInstallerName))
                {
                    installerName = File.ReadAllText(fileInstallerName);
                }
            }
            catch (Exception ex)
            {
                // A read failure is logged and null is returned, so registration goes ahead
                // without a utm tag instead of failing.
                log.Error("Произошла ошибка при чтении utm метки из файла.", ex);
                return null;
            }

            var utmPattern = @"(?:ama-\d+\.\d+\.\d+\.\d+-pro-install)(.+)(?:.exe)";
            var utmMatch   = Regex.Match(installerName, utmPattern);
            // On a failed match Groups still contains two groups with empty values, so the
            // empty-value check is what rejects a name that does not match.
            if (utmMatch.Groups.Count > 1 && !string.IsNullOrEmpty(utmMatch.Groups[1].Value))
            {
                var utmStr = utmMatch.Groups[1].Value.Trim();
                // A remainder that does not start with "_utm", such as "-trial", leaves the result
                // null. Replace removes every "_utm" occurrence, not only the leading one.
                if (utmStr.StartsWith("_utm")) 
                {
                    result = utmStr.Replace("_utm", "");
                }
            }

            return result;
        }

        /// <summary>
        /// Работа с входными исключениями, в случае возникновения ошибок.
        /// </summary>
        private void HandleException(string methodName, System.Exception ex)
        {
            // Dispatches on the exception's runtime type, and the first matching check wins. Each
            // branch only logs, and anything unrecognised goes to the generic handler.
            if (ex is System.Net.WebException) {
                GetHandle_WebException_WhenPerforming_Request(methodName, (WebException)ex);
                return;
            }

            if (ex is gartaro.valvinia.Client.Can_not_parse_response_Exception) {
                GetHandle_Can_not_parse_response_Exception(methodName, (gartaro.valvinia.Client.Can_not_parse_response_Exception)ex);
                return;
            }

            if (ex is gartaro.valvinia.Client.Parsed_response_is_not_valid_Exception) {
                GetHandle_Parsed_response_is_not_valid_Exception(methodName, (gartaro.valvinia.Client.Parsed_response_is_not_valid_Exception)ex);
                return;
            }

            if (ex is gartaro.valvinia.Client.HttpResponseException)
            {
                GetHandle_HttpResponseException(methodName, (gartaro.valvinia.Client.HttpResponseException)ex);
                return;
            }

            GetHandleUnexpectedException(methodName, ex);
        }

        /// <summary>
        /// Определяет тип ошибки - связан ли он с ошибкой сетевого подключения.
        /// true - ошибка связана с подключением.
        /// </summary>
        private bool IsWebExceptAboutConnectionProblems(System.Exception ex)
        {
            // A null argument or any type other than WebException gives false, because the is
            // check fails.
            if (ex is WebException)
            {
                var webEx = (WebException)ex;
                return webEx.Status != WebExceptionStatus.ProtocolError;
            }

            return false;
        }

        /// <summary>
        /// Стандартная обработка ошибки HttpResponseException.
        /// </summary>
        private void GetHandle_HttpResponseException(string methodName, gartaro.valvinia.Client.HttpResponseException httpResponseException)
        {
            // Only an inner WebException gets the detailed web handling, together with the URL
            // that the client stored; every other HttpResponseException is logged as unexpected.
            if (httpResponseException.InnerException != null &&
                httpResponseException.InnerException is System.Net.WebException) 
            {
                var webEx = (WebException)httpResponseException.InnerException;
                GetHandle_WebException_WhenPerforming_Request(
                    methodName, 
                    httpResponseException.url,  
                    webEx);

                return;
            }
            
            GetHandleUnexpectedException(methodName, httpResponseException);
            return;
        }

        /// <summary>
        /// Стандартная обработка ошибки WebException.
        /// </summary>
        private void GetHandle_WebException_WhenPerforming_Request(
            string methodName, WebException ex)
        {
            // определяем проблему
            var httpResponce = ex.Response as HttpWebResponse;
            // The URL comes from the response when the server answered; for failures with no
            // response, such as DNS or connect errors, it is an empty string.
            var url          = httpResponce == null ? "" : httpResponce.ResponseUri.OriginalString;
            
            this.GetHandle_WebException_WhenPerforming_Request(methodName, url, ex);
        }

        /// <summary>
        /// Стандартная обработка ошибки WebException.
        /// </summary>
        private void GetHandle_WebException_WhenPerforming_Request(
            string methodName, string url, WebException ex)
        {
            StringBuilder sb     = new StringBuilder();

            // определяем проблему
            var httpResponce = ex.Response as HttpWebResponse;

            // With an HTTP response, the log shows the status code; without one, a generic
            // connection-problem message is written along with the exception.
            if (httpResponce != null) {

                var statusCode    = httpResponce.StatusCode;
         
                var body = "";

                this.GetHandler_HttpWebResponse(methodName, url, statusCode, body);
                return;
            }

            GetHandlerUnexpectedWebException(methodName, url, ex);
        }

        /// <summary>
        /// Стандартная обработка ошибки HttpWebResponse.
        /// </summary>
        private void GetHandler_HttpWebResponse(
            string methodName, string url, HttpStatusCode statusCode, string body)
        {
            StringBuilder sb     = new StringBuilder();

            // записываем в лог сообщение об ошибке
            sb.Append("Произошла ошибка при обращении к сервису регистрации триала.");
            sb.AppendFormat(" В момент: '{0}'", methodName).AppendLine();
            // Writes both the numeric code and the enum name; for example, a 404 response is
            // logged as '404 NotFound'.
            sb.AppendFormat(", код ответа: '{0} {1}'", (int)statusCode, statusCode.ToString()).AppendLine();
            sb.Append(".").AppendLine();

            log.Error(sb.ToString());
        }

        /// <summary>
        /// Стандартная обработка ошибки для прочих ошибок.
        /// </summary>
        private void GetHandlerUnexpectedWebException(
            string methodName, string url, WebException exception)
        {
            StringBuilder sb = new StringBuilder();

            // записываем в лог сообщение об ошибке
            sb.Append("Проблемы с подключением к сети \"Интернет\" " +
                "или проблемы с подключением к сервису регистрации триала.").AppendLine();
            sb.AppendFormat(" В момент: '{0}'", methodName);
            sb.Append(".").AppendLine();

            // The exception object is passed to log4net, so its type and stack trace are recorded
            // alongside the message.
            log.Error(sb.ToString(), exception);
        }

        /// <summary>
        /// Стандартная обработка для ошибки Can_not_parse_response_Exception.
        /// </summary>
        private void GetHandle_Can_not_parse_response_Exception(
            string methodName, gartaro.valvinia.Client.Can_not_parse_response_Exception ex)
        {
            var url  = ex.url;
            var body = ex.response_body;

            var str  = "Произошла ошибка при десериализации ответа сервиса регистрации триала.";

            // The parse and validation handlers share one formatter and differ only in the leading
            // sentence they pass in.
            this.GetHandler_Can_not_parse_response_Exception(str, methodName, url, body);
        }

        /// <summary>
        /// Стандартная обработка для ошибки Parsed_response_is_not_valid_Exception.
        /// </summary>
        private void GetHandle_Parsed_response_is_not_valid_Exception(
            string methodName, gartaro.valvinia.Client.Parsed_response_is_not_valid_Exception ex)
        {
            var url  = ex.url;
            var body = ex.response_body;

            var str  = "Произошла ошибка при валидации ответа сервиса регистрации триала.";

            this.GetHandler_Can_not_parse_response_Exception(str, methodName, url, body);
        }

        /// <summary>
        /// Ошибка для эксепшенов Can_not_parse_response_Exception и
        /// Parsed_response_is_not_valid_Exception
        /// </summary>
        private void GetHandler_Can_not_parse_response_Exception(
            string parsedError, string methodName, string url, string body)
        {
            StringBuilder sb = new StringBuilder();

            sb.Append(parsedError);
            sb.AppendFormat(" В момент: '{0}'", methodName).AppendLine();
            sb.Append(".");

            // Logged without the exception object, so the entry has no stack trace; only the
            // sentence and the method label are recorded.
            log.Error(sb.ToString());
        }

        /// <summary>
        /// Стандартная обработка для ошибки System.Exception.
        /// </summary>
        private void GetHandleUnexpectedException(
            string methodName, System.Exception ex)
        {
            // The method label lets entries from different registration steps be told apart, and
            // the exception is attached so its details are recorded.
            var str  = string.Format("Произошла ошибка непредвиденная ошибка при обращении к сервису регистрации триала. В момент: '{0}'.", methodName);
            log.Error(str, ex);
        }
    }
}
