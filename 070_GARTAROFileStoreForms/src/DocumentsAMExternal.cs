/*
 * Connects script in the file-store page to the controller, reading and changing its
 * ManagerDocumentsCache. GetViewContent and DeleteDocument answer synchronously with the cache as
 * JSON. ShowAddDocumentDialog and ShowYesNo work asynchronously: they disable the form, start a
 * task, return an id at once, and later call window.externalObj.success or fail with that id. View
 * is given in the constructor and must be a Form for the dialogs to open.
 */
using System;
using System.Runtime.InteropServices;
using System.Security.Authentication;
using System.Security.Cryptography.X509Certificates;
using GARTARO.FileStore.Core.Interfaces;
using GARTARO.FileStore.Forms.Interfaces;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Domain.Manager;
using System.Windows.Forms;
using System.Threading.Tasks;

namespace GARTARO.FileStore.Forms
{
    /// <summary>
    /// Класс для связи FE и BE формы файлового хранилища
    /// </summary>
    [ComVisible(true)]
    public class DocumentsAMExternal : IDocumentsAMExternal
    {
        private ILog _log = LogManager.GetLogger(typeof(DocumentsAMExternal));

        private readonly IDocumentsAMController _controller;
        public IWebForm View { get; set; }
        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="owner">Форма html представления</param>
        /// <param name="controller">Контроллер модуля файлового хранилища</param>
        public DocumentsAMExternal(IWebForm owner, IDocumentsAMController controller)
        {
            View = owner;
            _controller = controller;
        }
  
        /// <summary>
        /// Метод отображает диалоговое окно добавления документа.
        /// </summary>
        /// <returns>Добавленные докуметы</returns>
        public string ShowAddDocumentDialog()
        {
            DisableForm();
            var owner = View as Form;
            var task = Task.Run(() =>
            {
                try
                {
                    // Once the dialog on the UI thread returns, the whole cache, not only the new
                    // documents, is serialized as the reply.
                    owner.Invoke(new Action(() =>
                    {
                        _controller.ShowAddDocumentDialog(owner);
                    }));
                    return JsonConvert.SerializeObject(_controller.ManagerDocumentsCache);
                }
                catch (Exception ex)
                {
                    // The error is logged and rethrown, so the task still faults and the page gets
                    // fail.
                    _log.Error($"Ошибка при добавлении документа на вкладке с документами АУ: {ex.Message}");
                    throw;
                }
            });
            task.ContinueWith(t =>
            {
                EnableForm();
                // IsFaulted is checked first, so Result is never read on a faulted task. An empty
                // reply also counts as failure and gets the fixed fallback message, since
                // t.Exception is then null.
                if (t.IsFaulted || string.IsNullOrWhiteSpace(t.Result))
                {
                    var error = t.Exception?.GetBaseException()?.Message ?? "Ошибка добавления документа";
                    View.InvokeScript("window.externalObj.fail", t.Id.ToString(), error);
                }
                else
                {
                    // Backslashes are doubled for the JavaScript string literal, because
                    // InvokeScript does not escape them.
                    View.InvokeScript("window.externalObj.success", t.Id.ToString(), t.Result.Replace(@"\", @"\\"));
                }
            });

            // The task's Id is the request id here instead of a GUID; t.Id in the continuation is
            // the same value.
            return task.Id.ToString();
        }

        /// <summary>
        /// Метод удаления документа
        /// </summary>
        /// <param name="documentJson">Удаляемый документ</param>
        /// <returns>Результат выполнения метода</returns>
        public string DeleteDocument(string documentJson)
        {
            // Runs synchronously on the calling thread without disabling the form, and returns the
            // cache as it stands after the deletion.
            var document = JsonConvert.DeserializeObject<ManagerDocument>(documentJson);
            var owner = View as Form;
            _controller.DeleteDocument(document, owner);
            return JsonConvert.SerializeObject(_controller.ManagerDocumentsCache);
        }

        public void OpenFolder()
        {
            _controller.OpenFolder();
        }
        /// <summary>
        /// Метод для получения документов из процедуры и формирования фронтовой части
        /// </summary>
        /// <returns>Представление таблицы с документами</returns>
        public string GetViewContent()
        {
            // Gives the page its document list as the serialized cache.
            return JsonConvert.SerializeObject(_controller.ManagerDocumentsCache);
        }

        private void DisableForm()
        {
            var form = View as Form;
            if (form != null)
            {
                form.Cursor = Cursors.WaitCursor;
                form.Enabled = false;
            }
        }

        private void EnableForm()
        {
            var form = View as Form;
            if (form != null)
            {
                // Called from the continuation's pool thread, so it re-enters itself on the UI
                // thread first.
                if (form.InvokeRequired)
                {
                    form.Invoke(new Action(EnableForm));
                    return;
                }
                form.Cursor = Cursors.Default;
                form.Enabled = true;
            }
        }

        /// <summary>
        /// Works like ShowYesNo in AddDocumentExternal: the reply is matched by GUID, and the bool
        /// arrives as True or False.
        /// </summary>
        public string ShowYesNo(string message)
        {
            DisableForm();
            var taskID = Guid.NewGuid();
            var owner = View as Form;
            var task = Task.Run(() =>
            {
                bool result = false;
                owner.Invoke(new Action(() =>
                {
                    result = _controller.ShowYesNo(message, owner);
                }));
                return result;
            });

            task.ContinueWith(
                t => {
                    EnableForm();
                    if (t.IsFaulted)
                        View.InvokeScript("window.externalObj.fail", taskID.ToString(), t.Exception.GetBaseException().Message);
                    else
                        View.InvokeScript("window.externalObj.success", taskID.ToString(), t.Result);
                });

            return taskID.ToString();
        }
    }
}
