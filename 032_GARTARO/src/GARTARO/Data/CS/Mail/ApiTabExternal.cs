/*
 * Links a letter's tab view to its data. It exposes ApiTabModel as JSON, opens only files or
 * folders tied to the model's two document paths, and refreshes the tracking status in the
 * background. StartUpdate returns a correlation id at once; the background work then fills Model
 * and hands the id and fresh JSON back to the page script through _view.InvokeScript.
 */
using Newtonsoft.Json;
using System;
using System.Runtime.InteropServices;
using System.IO;
using log4net;
using System.Diagnostics;
using OBVEVO.Common;
using OBVEVO.Domain.Mail.RPSS;
using System.Threading.Tasks;

namespace GARTARO.Data.CS.Mail
{
    [ComVisible(true)]
    public class ApiTabExternal
    {
        private IApiTabBridge _bridge;
        private IApiTabView _view;
        private readonly ILog _log = LogManager.GetLogger(typeof(ApiTabExternal));
        public readonly ApiTabModel Model;

        public ApiTabExternal(IApiTabBridge bridge, IApiTabView view, ApiTabModel model = null)
        {
            _bridge = bridge;
            _view = view;
            Model = model ?? new ApiTabModel();
        }


        /// <summary>
        /// Вернуть данные о письме
        /// </summary>
        public string GetViewContent()
        {
            return JsonConvert.SerializeObject(Model);
        }

        /// <summary>
        /// Открыть папку по пути <paramref name="path"/> в проводнике
        /// </summary>
        /// <param name="path">Путь к папке</param>
        public void OpenFolder(string path)
        {
            // Only a path equal to a document path, or lying in the same folder as one, is acted
            // on; anything else is silently ignored. For example, with DocPath pointing to a file
            // in some folder, any other path in that folder passes, while a path in its parent
            // folder does not.
            if (!IsModelPath(path) && !IsModelDirectory(path))
            {
                return;
            }

            var directory = Path.GetDirectoryName(path);
            if (Directory.Exists(directory))
            {
                // An existing file is shown in Explorer with the file selected; otherwise its
                // parent folder is opened.
                if (File.Exists(path))
                {
                    Process.Start("explorer.exe", "/select, \"" + path + "\"");
                }
                else
                {
                    Process.Start(directory);
                }
            }
        }

        /// <summary>
        /// Открыть файл 
        /// </summary>
        /// <param name="path">Путь к файлу</param>
        public void OpenFile(string path)
        {
            // This needs an exact match with a document path, so sibling files that OpenFolder
            // accepts cannot be opened here.
            if (IsModelPath(path) && File.Exists(path))
            {
                Process.Start(path);
            }
        }

        /// <summary>
        /// Является ли путь одним из путей документов письма
        /// </summary>
        private bool IsModelPath(string path)
        {
            return SamePath(path, Model.DocPath) || SamePath(path, Model.TransportDocsPath);
        }

        /// <summary>
        /// Лежит ли путь в папке одного из документов письма
        /// </summary>
        private bool IsModelDirectory(string path)
        {
            try
            {
                var directory = Path.GetDirectoryName(path);
                // Compares parent folders; a path that GetDirectoryName rejects makes the method
                // return false rather than throw.
                return (!string.IsNullOrEmpty(Model.DocPath) && SamePath(directory, Path.GetDirectoryName(Model.DocPath)))
                    || (!string.IsNullOrEmpty(Model.TransportDocsPath) && SamePath(directory, Path.GetDirectoryName(Model.TransportDocsPath)));
            }
            catch (Exception)
            {
                return false;
            }
        }

        private static bool SamePath(string first, string second)
        {
            if (string.IsNullOrEmpty(first) || string.IsNullOrEmpty(second))
            {
                return false;
            }

            try
            {
                // GetFullPath resolves relative parts and . or .. segments against the current
                // directory before a case-insensitive ordinal compare, so differently written
                // forms of one path count as equal.
                return string.Equals(Path.GetFullPath(first), Path.GetFullPath(second), StringComparison.OrdinalIgnoreCase);
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Обновляет статус отправления
        /// </summary>
        /// <param name="rpssId">ID отправления</param>
        /// <returns>Guid синхронизации отправления</returns>
        public string StartUpdate(string rpssId)
        {
            // The id is returned before the update finishes and is passed back with the result, so
            // the page can match the callback to this call.
            var guid = Guid.NewGuid();

            Task.Run(() =>
            {
                // With no bridge the response is null, so the error branch runs.
                LetterTracking response = _bridge?.GetTrackingInfo(rpssId);
                if (response != null && response.IsOK)
                {
                    Model.Status = response.DeliveryStatus;
                    Model.TrackNumber = response.TrackNumber;
                    Model.UpdateDate = DateTime.Now;

                    if (response.RussianPostSended.HasValue)
                    {
                        Model.PostSendedDate = response.RussianPostSended.Value;
                    }
                }
                else
                {
                    string errorMessage;

                    // A failed or missing response marks the letter SendError, shows the message
                    // through the view and logs it.
                    Model.Status = LetterTracking.Status.SendError;

                    if (response == null || string.IsNullOrEmpty(response.Message))
                    {
                        errorMessage = "Ошибка по неуточнённой причине";
                    }
                    else
                    {
                        errorMessage = response.Message;
                    }

                    _view?.Invoke(() =>
                    {
                        Alert.Error(_view?.Owner, errorMessage);
                    });

                    _log.Error($"Обновление статуса завершилось с ошибкой: \"{errorMessage}\"");
                }

            }).ContinueWith((Task task) =>
            {
                var json = JsonConvert.SerializeObject(Model).Replace("\\", "\\\\");
                _view?.InvokeScript("window.externalObj.success", guid.ToString(), json);
            });

            return guid.ToString();
        }
    }
}
