/*
 * Connects script in the document-adding web page to the file-store controller. The page calls
 * these COM-visible methods, and each long-running one disables the form, starts a task and
 * returns a GUID string at once. When the task ends, a continuation re-enables the form and calls
 * window.externalObj.success or window.externalObj.fail on View. It passes that same GUID plus the
 * result or the base exception message, so the page can match each reply to its request. View must
 * be set, and be a Form, before these methods run; AddDocumentForm sets it in its constructor.
 */
using GARTARO.FileStore.Core.Interfaces;
using GARTARO.FileStore.Forms.Interfaces;
using Newtonsoft.Json;
using OBVEVO.Domain.Manager;
using System;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;


namespace GARTARO.FileStore.Forms
{
    /// <summary>
    /// Класс для связи FE и BE на форме добавления документа
    /// </summary>
    [ComVisible(true)]
    public class AddDocumentExternal : IAddDocumentExternal
    {
        private readonly IDocumentsAMController _controller;
        public IWebForm View { get; set; }
        /// <summary>
        /// Legal document type given to the constructor; it stays null when the caller omits it, so
        /// GetDocumentType then returns null.
        /// </summary>
        private readonly string _type = string.Empty;

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="controller">Контроллер модуля файлового хранилища</param>
        /// <param name="type">Тип документа. Если null - не устанавливается</param>
        public AddDocumentExternal(IDocumentsAMController controller, string type = null)
        {
            _controller = controller;
            _type = type;
        }

        /// <summary>
        /// Метод возвращает юридический тип документа
        /// </summary>
        /// <returns>Юридический тип документа</returns>
        public string GetDocumentType()
        {
            return _type;
        }

        /// <summary>
        /// Метод отображает стандартное диалоговое окно запроса
        /// Да/Нет
        /// </summary>
        /// <param name="message">Сообщение диалогового окна запроса</param>
        /// <returns>Результат выбора пользователя</returns>
        public string ShowYesNo(string message)
        {
            // The form stays disabled with a wait cursor until the continuation calls EnableForm,
            // which blocks further clicks while the dialog is pending.
            DisableForm();
            var taskID = Guid.NewGuid();
            var owner = View as Form;
            var task = Task.Run(() =>
            {
                bool result = false;
                // The dialog runs on the UI thread through Invoke, because WinForms controls must
                // be used from the thread that created them, and the pool thread waits for it. If
                // View is not a Form, owner is null here, the task faults, and the page gets fail.
                owner.Invoke(new Action(() =>
                {
                    result = _controller.ShowYesNo(message, owner);
                }));
                return result;
            });

            task.ContinueWith(
                t => {
                    EnableForm();
                    // A bool result reaches the page as the text True or False, since InvokeScript
                    // turns every argument into a string with ToString.
                    if (t.IsFaulted)
                        View.InvokeScript("window.externalObj.fail", taskID.ToString(), t.Exception.GetBaseException().Message);
                    else
                        View.InvokeScript("window.externalObj.success", taskID.ToString(), t.Result);
                });

            return taskID.ToString();
        }

        /// <summary>
        /// Метод выбора файла документа
        /// </summary>
        /// <returns>Путь к выбранному файлу или string.Empty в случае, если файл не выбран</returns>
        public string SelectDocument()
        {
            DisableForm();
            var taskID = Guid.NewGuid();
            var owner = View as Form;
            var task = Task.Run(() =>
            {
                string result = string.Empty;
                owner.Invoke(new Action(() =>
                {
                    result = _controller.SelectDocument();
                }));
                return result;
            });
            task.ContinueWith(
                t => {
                    EnableForm();
                    // On success, backslashes are doubled because InvokeScript escapes quotes and
                    // line breaks but not backslashes. For example, C:\docs\a.pdf is sent as
                    // C:\\docs\\a.pdf, so the JavaScript string literal reads back the original
                    // path.
                    if (t.IsFaulted)
                        View.InvokeScript("window.externalObj.fail", taskID.ToString(), t.Exception.GetBaseException().Message);
                    else
                        View.InvokeScript("window.externalObj.success", taskID.ToString(), t.Result.Replace(@"\", @"\\"));
                    });

            return taskID.ToString();
        }

        /// <summary>
        /// Метод сохранения документа
        /// </summary>
        /// <param name="documentJson">Документ в формате JSON</param>
        /// <returns>Результат выбора пользователя</returns>
        public string SaveDocument(string documentJson)
        {
            // Empty input and malformed JSON both throw straight to the caller, before the form is
            // disabled, rather than through the fail callback.
            if (string.IsNullOrEmpty(documentJson))
                throw new ArgumentNullException($"Значение параметра  \"{nameof(documentJson)}\" не должно быть null или string.Empty!");

            var document = JsonConvert.DeserializeObject<ManagerDocument>(documentJson);

            DisableForm();
            var owner = View as Form;
            var taskID = Guid.NewGuid();
            var task = Task.Run(() =>
            {
                // Unlike the dialogs, the controller's save runs on the pool thread itself rather
                // than through Invoke.
                return _controller.SaveDocument(document, owner);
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

        /// <summary>
        /// Метод закрывает форму
        /// </summary>
        public void Close()
        {
            var form = View as Form;
            // DialogResult is set before closing so the code that showed the form can tell OK from
            // Cancel.
            form.DialogResult = DialogResult.OK;
            form.Close();
        }
        /// <summary>
        /// Метод закрывает форму
        /// </summary>
        public void Cancel()
        {
            var form = View as Form;
            form.DialogResult = DialogResult.Cancel;
            form.Close();
        }

        private void DisableForm()
        {
            var form = View as Form;
            // Runs on the calling thread; if View is not a Form, nothing happens.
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
                // The continuation runs on a pool thread, so the method re-enters itself on the UI
                // thread before it touches the form.
                if (form.InvokeRequired)
                {
                    form.Invoke(new Action(EnableForm));
                    return;
                }
                form.Cursor = Cursors.Default;
                form.Enabled = true;
            }
        }
    }
}
