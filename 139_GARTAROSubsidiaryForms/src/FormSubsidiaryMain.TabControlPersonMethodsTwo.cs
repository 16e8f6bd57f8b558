using GARTARO.Subsidiary.Data;
using GARTARO.Subsidiary.Data.Models;
using GARTARO.Subsidiary.Forms.Models;
using Interop.Datamart;
using Interop.Mimelio.Subsidiary;
using Interop.Mimelio.Subsidiary.Model;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.WebForms.Browsers;
using OBVEVO.WebForms.Model;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Windows.Forms;

namespace GARTARO.Subsidiary.Forms
{
    /// <summary>
    /// Вкладка "КДЛ"
    /// </summary>
    partial class FormSubsidiaryMain
    {
        #region КДЛ Document

        /// <summary>
        /// Аргументы запущенных выгрузок справки о КДЛ
        /// </summary>
        private readonly Dictionary<BackgroundWorker, BwArgs> _controlPersonDocumentArgs = new Dictionary<BackgroundWorker, BwArgs>();

        /// <summary>
        /// Метод, вызываемый из браузера. Выгружает справку о КДЛ
        /// </summary>
        /// <param name="docSettingsJson"></param>
        /// <returns></returns>
        public string DownloadControlPersonDocument(string docSettingsJson)
        {
            Guid callbackId = Guid.NewGuid();

            BackgroundWorker worker = new BackgroundWorker();
            worker.DoWork += DownloadControlPersonDocument_Work;
            worker.RunWorkerCompleted += DownloadControlPersonDocument_Completed;
            // Unlike the other workers, the page's settings JSON travels in Data and is returned
            // unchanged in both callbacks.
            BwArgs args = new BwArgs(callbackId, docSettingsJson);
            _controlPersonDocumentArgs[worker] = args;
            worker.RunWorkerAsync(args);

            return callbackId.ToString();
        }

        /// <summary>
        /// Основной метод, выполняющийся асинхронно
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void DownloadControlPersonDocument_Work(object sender, DoWorkEventArgs e)
        {
            BackgroundWorker worker = sender as BackgroundWorker;

            BwArgs arguments = (BwArgs)e.Argument;

            /**
            Готовим данные на входе в API ControlPersonAPI:
            1. ControlPersonTaskId - идентификатор задачи, получаемый при успешном вызове метода начала сбора данных о КДЛ;
            2. ManagerName - информация о текущем арбитражном управляющем, используется при формировании итогового документа;
            3. CaseNumber - номер дела, используется при формировании итогового документа;
            4. Флаг, указывающий, скрывать ли в документе ФИО;
            5. Флаг, указывающий, скрывать ли в документе паспортные данные и адреса;
            6. Флаг, указывающий, нужно ли подписать PDF-файл электронной подписью;
             **/
            ControlPersonAPI cpDocumentDownloader = null;

            // Parsed before e.Result is set; on invalid settings JSON the completion handler
            // answers the page with the arguments stored at the start.
            var docSettings = JsonConvert.DeserializeObject<ControlPersonDocSettings>(arguments.Data);
            e.Result = arguments;

            #region Фиксирование операции

            try
            {
                if (!_subsidiaryBridge.HasMimelioSubscription())
                {
                    Alert.Warning(this, "Отсутствует подписка на Пробили.ру.");
                    return;
                }

                // The downloader is created before the other checks, so a token failure goes to
                // the generic catch.
                cpDocumentDownloader = new ControlPersonAPI(_subsidiaryBridge.GetLicenseToken());
                var dataAccessHelper = new Interop.Mimelio.Subsidiary.ControlPersonTaskDataHelper();
                
                ControlPersonTaskDataDB cpDocumentSavedTaskData = null;
                
                var mimelioDebtorData = _mimelioControlPersonDocumentBO.GetMimelioDebtorData(_manProcId);
                if (mimelioDebtorData == null)
                {
                    Alert.Warning(this,
                        "Для загрузки справки о КДЛ, в свойствах должника необходимо заполнить поля ИНН и ОГРН.");
                    return;
                }

                cpDocumentSavedTaskData = _mimelioControlPersonDocumentBO.GetMimelioControlPersonSavedTaskData(_manProcId);

                bool needToLoadDebtorData = false;
                bool isControlPersonsLoaded = cpDocumentSavedTaskData != null
                                                && cpDocumentSavedTaskData.TaskId.HasValue;

                if (isControlPersonsLoaded
                        && !String.IsNullOrEmpty(cpDocumentSavedTaskData.InnOgrnHash))
                {
                    needToLoadDebtorData = !_mimelioControlPersonDocumentBO.IsCurrentDebtorDataActual(
                                                                                cpDocumentSavedTaskData.InnOgrnHash,
                                                                                mimelioDebtorData);
                }
                
                // The document can be built only from a stored task whose debtor INN/OGRN still
                // match; otherwise the user must collect data first.
                if (!isControlPersonsLoaded || needToLoadDebtorData)
                {
                    Alert.Warning(this,
                        "Для загрузки справки о КДЛ, необходимо сначала провести сбор данных о КДЛ по кнопке \"Собрать информацию о КДЛ\".");
                    return;
                }

                ControlPersonDocumentProcedureData cpDocumentProcedureData = null;
                
                cpDocumentProcedureData = _mimelioControlPersonDocumentBO.GetMimelioDocumentProcedureData(_manProcId);

                var hideNames = docSettings.HideNames;
                
                bool hidePersonalData = docSettings.HidePersonalData;

                bool isSigned = docSettings.IsSigned;

                // The downloader returns a local file path; the file is then moved into the
                // procedure's file storage.
                string filepath = cpDocumentDownloader.GetControlPersonDocument(
                                                        cpDocumentSavedTaskData.TaskId.Value,
                                                        cpDocumentProcedureData.ManagerFullname,
                                                        cpDocumentProcedureData.CaseNumber,
                                                        hideNames, hidePersonalData,
                                                        isSigned
                                                        );

                string filename = Path.GetFileName(filepath);
                string newFilepath = this.GetFileStorageFilepath(filename);

                try
                {
                    // перенос нового документа в папку ФС-хранилища
                    File.Move(filepath, newFilepath);
                }
                catch(Exception ex)
                {
                    _log.Error("Ошибка при переносе справки КДЛ в файловое хранилище", ex);
                    // If the move fails, the downloaded file stays in place and its original path
                    // is used further on.
                    newFilepath = filepath;
                }

                this.Invoke(new Action(() =>
                {
                    // Clipboard needs the UI thread, so it is set through Invoke.
                    Clipboard.SetText(newFilepath);
                }));

                // Asked on the worker thread; each early return below still ends with the page's
                // success callback.
                if (ShowControlPersonDocumentDialog(newFilepath))
                {
                    try
                    {
                        // выделяем файл
                        string arg = $@"/select,""{newFilepath}""";
                        Process.Start("explorer.exe", arg);
                    }
                    catch(Exception ex)
                    {
                        _log.Error("Ошибка при открытии папки со справкой КДЛ", ex);

                        StringBuilder msgBuilder = new StringBuilder();
                        msgBuilder.Append("Произошла ошибка при открытии папки с загруженной справкой. ");
                        msgBuilder.Append("Поскольку путь до загруженного файла скопирован в буфер обмена, ");
                        msgBuilder.Append("попробуйте открыть папку вручную.");

                        Alert.Warning(this, msgBuilder.ToString());
                        return;
                    }
                }
            }
            catch (WebException ex)
            {
                // Any status other than ProtocolError is treated as no network; ProtocolError
                // means the server answered with an error.
                if (ex.Status != WebExceptionStatus.ProtocolError)
                {
                    Alert.Warning(this, "Удалённый ресурс недоступен или отсутствует подключение к сети \"Интернет\"");
                    return;
                }
                else
                {
                    Alert.Warning(this, "Ошибка во время сбора данных КДЛ.");
                    return;
                }

            }
            catch (ControlPersonTaskDataException ex)
            {
                Alert.Warning(this, ex.Message);
                return;
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при загрузке справки о КДЛ", ex);
                Alert.Warning(this, $"Непредвиденная ошибка при загрузке справки о КДЛ. Причина \"{ex.Message}\".");
                return;
            }

            #endregion
        }

        /// <summary>
        /// Получает путь до файла с учетом файлового хранилища
        /// 1. Папка файлового хранилища "КДЛ" создается внутри папки процедуры (папка файлового хранилища процедуры)
        /// 2. Итоговый файл находится в папке "КДЛ"
        /// </summary>
        /// <param name="filename">Короткое имя файла "КДЛ_ДатаВремя_ИмяФайла.расширение"</param>
        /// <returns></returns>
        private string GetFileStorageFilepath(string filename)
        {
            // Путь к папке созданной процедуры
            var folderPath = _subsidiaryBridge.GetFSManProcDir(_manProcId);
            // Documents go into a "КДЛ" subfolder of the procedure folder, created when missing.
            folderPath = Path.Combine(folderPath,"КДЛ");

            // Если нет папки "КДЛ" - создаём её
            if (!Directory.Exists(folderPath))
                Directory.CreateDirectory(folderPath);

            // Путь до файла с учётом файлового хранилища
            string newFilepath = Path.Combine(folderPath, filename);
            if (File.Exists(newFilepath))
            {
                // An existing name is never overwritten; a numbered name is chosen instead.
                newFilepath = GetFilePathWithNumber(newFilepath);
            }

            return newFilepath;
        }

        /// <summary>
        /// Возвращает путь до файла в формате "ПолныйПуть_Порядок (НомерФайла).Расширение"
        /// Например, "документ (1)", "документ (2"
        /// </summary>
        private string GetFilePathWithNumber(string srcFilePath)
        {
            var filenameWithoutExt = Path.GetFileNameWithoutExtension(srcFilePath);
            var ext = Path.GetExtension(srcFilePath);
            var dir = Path.GetDirectoryName(srcFilePath);

            // Мы знаем, что текущий файл есть, по-этому сразу начинаем поиск со 2 файла
            int num = 1;
            // Numbering starts at 1, e.g. "doc.pdf" taken gives "doc (1).pdf", then "doc (2).pdf".
            var newFilepath = Path.Combine(dir, $"{filenameWithoutExt} ({num}){ext}");

            while (File.Exists(newFilepath))
            {
                num++;

                newFilepath = Path.Combine(dir, $"{filenameWithoutExt} ({num}){ext}");
            }

            return newFilepath;
        }

        /// <summary>
        /// Метод, показывающий окно с вопросом о необходимости открытия папки после сохранения справки о КДЛ
        /// </summary>
        /// <param name="filePath"></param>
        private bool ShowControlPersonDocumentDialog(string filePath)
        {
            var msgBuilder = new StringBuilder();
            msgBuilder.AppendLine("Файл успешно сохранён в: ");
            msgBuilder.AppendLine(filePath);
            msgBuilder.AppendLine("Путь скопирован в буфер обмена.");
            msgBuilder.AppendLine();
            msgBuilder.AppendLine("Открыть папку с файлом?");

            return Alert.YesNo(this, msgBuilder.ToString());
        }

        /// <summary>
        /// Метод, вызываемый асинхронным методром выгрузки справки о КДЛ
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void DownloadControlPersonDocument_Completed(object sender, RunWorkerCompletedEventArgs e)
        {
            BackgroundWorker worker = sender as BackgroundWorker;

            BwArgs startArgs;
            _controlPersonDocumentArgs.TryGetValue(worker, out startArgs);
            _controlPersonDocumentArgs.Remove(worker);

            if (e.Error != null)
            {
                string errorMessage = e.Error.Message;

                var arguments = startArgs;

                Alert.Warning(this, $"Необработанная ошибка во время загрузки справки о КДЛ. Причина: \"{errorMessage}\".");
                BrowserExtension.InvokeScript(WebBrowser, "window.externalObj.fail", arguments.CallbackId, arguments.Data);
            }
            else
            {
                var arguments = (BwArgs)e.Result;
                BrowserExtension.InvokeScript(WebBrowser, "window.externalObj.success", arguments.CallbackId, arguments.Data);

                // The statistic is sent whenever the worker ends without an exception, including
                // early returns where no document was saved.
                _subsidiaryBridge.SendDatamartStatistic(DMStatisticSections.DownloadControlPersonDocument); // Сохранение справки КДЛ.
            }

            worker.DoWork -= DownloadControlPersonDocument_Work;
            worker.RunWorkerCompleted -= DownloadControlPersonDocument_Completed;
            worker.Dispose();
        }
        #endregion
    }
}
