/*
 * Connects a host to the EVRONO import, export and signing logic, and to a web session that the
 * host's page drives through JSON strings. Every EVRONO-based entry point first hooks EVRONO's
 * data event to the save method of Связь_с_LORDATEC, which is a Method with no-op members until
 * the host assigns its own. EVRONODataProcess runs file processing and then, if signing requests
 * are pending, shows the sign form on its own STA thread and waits for it to close. The web
 * methods share _webAjax: ВебСессияОткрыть creates it, ВебСессияОбновить loads it, ВебЗапрос
 * forwards requests to it and ВебСессияЗакрыть drops it, and the last three answer with an error
 * while it is null.
 */
using valvinia.evrono.Classes;
using valvinia.evrono.Classes.Services;
using valvinia.evrono.Models;
using valvinia.evrono.Classes.Actions;
using log4net;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using System.Threading;

namespace valvinia.mod.evrono
{
    public class Module : MarshalByRefObject, IModule
    {
        /// <summary>
        /// The calls below use ?. so that a host setting this to null gets no
        /// NullReferenceException.
        /// </summary>
        public IMethod Связь_с_LORDATEC { get; set; } = new Method();
        private static readonly ILog log;
        private ExtAjax _webAjax;

        /// <summary>
        /// Runs once, before any Module is used, so every instance logs through the same
        /// configuration; QuietMode silences log4net's own internal messages, and Configure reads
        /// the log4net section of the application configuration.
        /// </summary>
        static Module()
        {
            log = log4net.LogManager.GetLogger(typeof(valvinia.mod.evrono.Module));
            log4net.Util.LogLog.QuietMode = true;
            log4net.Config.XmlConfigurator.Configure();
        }

        #region IStandardModule implementation

        public bool FileCheck(string FilePath)
        {
            return EVRONO.FileCheck(FilePath);
        }

        public byte[] FilePreview(string FilePath)
        {
            return EVRONO.FilePreview(FilePath);
        }

        public Form Import(string FilePath, bool isLoad)
        {
            // With the default Method this logs an empty JSON object, {}.
            log.Debug("App config for module: " + JsonConvert.SerializeObject(Связь_с_LORDATEC?.AppSettings));
            EVRONO evrono = new EVRONO(isLoad);
            // The subscription is made before Import runs so that data elements raised during the
            // import reach the host.
            evrono.data += dataElement => Связь_с_LORDATEC?.Сохранение_полученых_данных(dataElement);
            return evrono.Import(FilePath, Связь_с_LORDATEC);
        }
        /// <summary>
        /// When StartProcess throws, the exception is swallowed, the messages collected so far are
        /// returned and signing is skipped; an exception from the sign form is rethrown instead.
        /// </summary>
        public List<string> EVRONODataProcess()
        {
            log.Debug("ABCSDataProcess");
            var CJProcess = new EVRONOFileProcess(Связь_с_LORDATEC);
            List<string> messages;
            try
            {
                messages = CJProcess.StartProcess();
            }
            catch
            {
                return CJProcess.GetMessages();
            }

            var signQueue = CJProcess.GetPendingSignRequests();
            // A null or empty queue returns the processing messages straight away.
            if (signQueue != null && signQueue.Count > 0)
            {
                log.Debug($"Открываем CMDSign для {signQueue.Count} запрос(ов) на подпись");
                
                // CMDSign запускается в STA-потоке
                Exception threadEx = null;
                // A WinForms form needs an STA thread with a message loop; Application.Run returns
                // when the form closes, and the using block then disposes the form.
                Thread staThread = new Thread(() =>
                {
                    // Устанавливаем синхронизационный контекст для STA-потока
                    SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
                    try
                    {
                        var evrono = new EVRONO(false);
                        evrono.data += (string dataElement) => Связь_с_LORDATEC?.Сохранение_полученых_данных(dataElement);
                        using (var signForm = evrono.Sign(Связь_с_LORDATEC, signQueue, null))
                            Application.Run(signForm);
                    }
                    catch (Exception ex)
                    {
                        // Captured here because an exception on this thread would not reach the
                        // caller; it is logged with its full stack trace and rethrown after Join.
                        threadEx = ex;
                        log.Error("Ошибка в STA потоке подписи", ex);
                    }
                });
                staThread.SetApartmentState(ApartmentState.STA);
                // Background, so an open sign form does not keep the process alive when the
                // application exits.
                staThread.IsBackground = true;
                staThread.Start();
                // Blocks the caller until the sign form is closed.
                staThread.Join();
                if (threadEx != null) throw threadEx;
            }

            return messages;
        }
        public Form Export(string FilePath, bool isLoad)
        {
            log.Debug("App config for module: " + JsonConvert.SerializeObject(Связь_с_LORDATEC?.AppSettings));
            EVRONO evrono = new EVRONO(false);
            evrono.data += dataElement => Связь_с_LORDATEC?.Сохранение_полученых_данных(dataElement);
            return evrono.Export(FilePath, Связь_с_LORDATEC);
        }

        public Form Sign()
        {
            log.Debug("App config for module: " + JsonConvert.SerializeObject(Связь_с_LORDATEC?.AppSettings));
            EVRONO evrono = new EVRONO(false);
            return evrono.Sign(Связь_с_LORDATEC);
        }

        public string ПутьКВебРесурсам()
        {
            // Resolved against the current application domain's base directory, which can differ
            // from the folder holding this assembly.
            return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "phtml");
        }

        public string ВебСессияОткрыть()
        {
            try
            {
                // A second call replaces any earlier session object; a constructor exception turns
                // into a success=false answer carrying its message.
                _webAjax = new ExtAjax(null, Связь_с_LORDATEC);
                log.Debug("Веб-сессия АБЭДО открыта");
                return JsonConvert.SerializeObject(new { success = true });
            }
            catch (Exception ex)
            {
                log.Error("Не удалось открыть веб-сессию АБЭДО", ex);
                return JsonConvert.SerializeObject(new { success = false, message = ex.Message });
            }
        }

        public string ВебСессияОбновить(string managersJson)
        {
            // Before a session is opened this returns failure with an empty message.
            if (_webAjax == null)
                return JsonConvert.SerializeObject(new { success = false, message = "" });

            try
            {
                // The scan result is narrowed by ТолькоЭтогоПау using the host link before it
                // replaces the session's sign queue.
                var signQueue = ManagerPackageScanner.ТолькоЭтогоПау(Связь_с_LORDATEC, ManagerPackageScanner.ScanForSign());
                _webAjax.SetSignQueue(signQueue);

                var managers = string.IsNullOrEmpty(managersJson)
                    ? new List<ManagerSignInfo>()
                    : JsonConvert.DeserializeObject<List<ManagerSignInfo>>(managersJson);
                _webAjax.SetManagers(managers);

                log.Debug($"Веб-сессия АБЭДО обновлена: запросов на подпись {signQueue.Count}, управляющих {managers.Count}");
                // The answer includes how many sign requests the session now holds.
                return JsonConvert.SerializeObject(new { success = true, signQueueCount = signQueue.Count });
            }
            catch (Exception ex)
            {
                log.Error("Не удалось обновить данные веб-сессии АБЭДО", ex);
                return JsonConvert.SerializeObject(new { success = false, message = ex.Message });
            }
        }

        // Ошибка внутри модуля (отсутствует сессия, исключение) → JSON-ответ с нужным statusCode.
        public string ВебЗапрос(string httpMethod, string url, string postData)
        {
            // 409 tells the page to open a session first.
            if (_webAjax == null)
                return WebAnswer(409, "Session Required", "Веб-сессия модуля не открыта.");

            // Kept so the finally block can give the calling thread its own context back.
            var previousContext = SynchronizationContext.Current;
            try
            {
                // Снимаем контекст в этом потоке, чтобы continuation шли через ThreadPool.
                SynchronizationContext.SetSynchronizationContext(null);
                // Blocking here with a context that posts back to this thread would leave the
                // continuations waiting for the blocked thread; GetResult also rethrows the
                // original exception rather than an AggregateException, so the catch below sees
                // its real message.
                var result = _webAjax.browser_external_ajax(httpMethod, url, postData).GetAwaiter().GetResult();
                return JsonConvert.SerializeObject(result);
            }
            catch (Exception ex)
            {
                log.Error($"Ошибка обработки веб-запроса '{url}'", ex);
                // Any failure inside the request maps to status 500 with the exception message.
                return WebAnswer(500, "Internal Server Error", ex.Message);
            }
            finally
            {
                SynchronizationContext.SetSynchronizationContext(previousContext);
            }
        }

        public void ВебСессияЗакрыть()
        {
            // Later update calls and web requests return failure answers until a session is opened
            // again.
            _webAjax = null;
            log.Debug("Веб-сессия АБЭДО закрыта");
        }

        // Тело ошибки (статус ≥ 400 или модуль недоступен).
        private static string WebAnswer(int statusCode, string statusText, string error) =>
            JsonConvert.SerializeObject(new BrowserAjaxResult
            {
                Success = false,
                StatusCode = statusCode,
                StatusText = statusText,
                ContentType = "application/json",
                Content = JsonConvert.SerializeObject(new { success = false, message = error })
            });

        /// <summary>
        /// These host lifecycle hooks do nothing in this module.
        /// </summary>
        public void use_db(string connection_string) { }
        public void on_Процедура(Корневое_событие произошло, IПроцедура с_процедурой) { }
        public void on_АУ(Корневое_событие произошло, IАУ с_АУ) { }
        public void актуализировать_процедуры(IEnumerable<IПроцедура> активные_процедуры) { }
        public void актуализировать_схему_данных(string версия) { }
        public void выполнить_еженочные_действия() { }

        public void Dispose() { }

        /// <summary>
        /// Null gives this remoted object an unlimited lease, as in Method.
        /// </summary>
        public override object InitializeLifetimeService()
        {
            return null;
        }

        #endregion IStandardModule implementation
    }
}
