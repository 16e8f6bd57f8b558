/*
 * Hosts a web view that loads the maintenance page in "closeProcedures" mode and exposes the form
 * to page script under the name "external". The page calls GetViewContent, SetSelected and
 * SetSelectedAll. Each of these starts a background task, returns a request id at once, and later
 * reports the result by calling window.externalObj.success or window.externalObj.fail with that id
 * on the UI thread. Those tasks share one dictionary of procedure id to selection flag, guarded by
 * a single lock. SaveAndClose publishes that dictionary through ClosingProcedures and closes with
 * OK; Cancel closes with Cancel and leaves ClosingProcedures null.
 */
using GARTARO.Data.CS.Maintenance.Models;
using GARTARO.WebView2Adapter;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Common.CS;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms.Interfaces.BrowsersExternal.Maintenance;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace GARTARO.Data.CS.Maintenance.Forms
{
    [ComVisible(true)]
    public class FormClosingProceduresList : Form, IClosingProceduresList
    {
        //--------------------------------------------------------------------------

        #region Constructors & Deconstructors

        private const bool _debuggingEnabled = true;

        /// <summary>
        /// Working selection map, keyed by procedure id. It is seeded from the constructor
        /// argument, gains an entry set to true for each procedure first seen on a loaded page, and
        /// is rewritten by SetSelected and SetSelectedAll.
        /// </summary>
        private Dictionary<Guid, bool> _closingProcedures = new Dictionary<Guid, bool>();
        /// <summary>
        /// Dictionary is not thread-safe, and several Task.Run bodies may touch _closingProcedures
        /// at once, so every access takes this lock.
        /// </summary>
        private readonly object _lockLoadView = new object();
        private readonly ILog logger = LogManager.GetLogger(typeof(FormClosingProceduresList));
        private Maintenance.BO.MaintenanceBO _bo;
        private Guid? _managerId;
        private System.ComponentModel.IContainer components;
        private UCWebView2Container webBrowser;

        /// <summary>
        /// Конструктор класса
        /// </summary>
        /// <param name="bo">Экземпляр класса бизнес логики.</param>
        /// <param name="managerId">Id управляющего для фильтра списка моделей.</param>
        /// <param name="closingProcedures">Значения по умолчанию</param>
        public FormClosingProceduresList(Maintenance.BO.MaintenanceBO bo, Guid? managerId, Dictionary<Guid, bool> closingProcedures)
        {
            this.InitializeComponent();
            _bo = bo;
            _managerId = managerId;
            // The entries are copied, so changes made on this form do not reach the caller's
            // dictionary; a null argument just starts with an empty map.
            if (closingProcedures != null)
            {
                foreach (var key in closingProcedures.Keys)
                {
                    _closingProcedures.Add(key, closingProcedures[key]);
                }
            }
        }

        #endregion

        //--------------------------------------------------------------------------

        #region UI

        /// <summary>
        /// Обработчик инициализации формы.
        /// </summary>
        private void FormClosingProceduresList_Load(object sender, EventArgs e)
        {
            // The scripting object is assigned before Navigate, so it is already in place when the
            // page's scripts start.
            this.webBrowser.ObjectForScriptng = this;
            var uri = new Uri(PathHelper.MaintenanceIndex);
            webBrowser.Navigate(uri.ToString() + "?page=closeProcedures");
        }

        #endregion

        //--------------------------------------------------------------------------

        /// <summary>
        /// Инициализирует асинхронно получение списка процедур с помощью initExternalObj_CallBack.
        /// </summary>
        /// <param name="offset">Смещение.</param>
        /// <param name="limit">Количество строчек.</param>
        /// <returns>Идентификатор вызова метода.</returns>
        public string GetViewContent(int offset, int limit)
        {
            // This id goes back to the script straight away; the later success or fail callback
            // carries the same id so the page can match it to this call.
            Guid requestId = Guid.NewGuid();
            Task<string> task = Task.Run(() =>
            {
                lock (_lockLoadView)
                {
                    PagingData<ClosingProcedureInfo> data = this._bo.GetProceduresForClose(offset, limit, this._managerId);
                    foreach (var item in data.Data)
                    {
                        // A procedure not yet in the map defaults to selected, while one already
                        // present keeps its earlier flag, so choices survive paging. For example,
                        // an unseen id A is added as true, and an id B set to false earlier comes
                        // back with Selected = false.
                        if (!this._closingProcedures.ContainsKey(item.ManProcId))
                        {
                            this._closingProcedures.Add(item.ManProcId, true);
                        }
                        item.Selected = this._closingProcedures[item.ManProcId];
                    }
                    return JsonConvert.SerializeObject(data);
                };
            });

            // The continuation runs on a pool thread and handles both outcomes; ExecuteScript and
            // initExternalObj_Reject marshal to the UI thread themselves.
            task.ContinueWith(t =>
            {
                initExternalObj_CallBack(requestId, t, "Произошла ошибка при получении списка неактивных открытых процедур на закрытие.");

            });
            return requestId.ToString();
        }

        /// <summary>
        /// Уставна значение IsSelected у выбранных процедур.
        /// </summary>
        /// <param name="selectedDataJson">JSON Словарь выбранных процедур.</param>
        public string SetSelected(string selectedDataJson)
        {
            Guid requestId = Guid.NewGuid();
            Task<bool> task = Task.Run(() =>
            {
                lock (_lockLoadView)
                {
                    try
                    {
                        // The JSON maps Guid strings to bools. Its entries are merged in: ids
                        // missing from the JSON keep their value, and new ids are added. On any
                        // exception the task logs, shows an alert and returns false, so the page
                        // then gets success with false rather than fail.
                        var deserializedSelected = JsonConvert.DeserializeObject<Dictionary<Guid, bool>>(selectedDataJson);
                        foreach (var item in deserializedSelected.Keys.ToList())
                        {
                            this._closingProcedures[item] = deserializedSelected[item];
                        }
                        return true;
                    }
                    catch (Exception exc)
                    {
                        logger.Error("Произошла ошибка при изменении настроек выбранных процедур для закрытия на форме оптимизации БД.", exc);
                        initExternalObj_Reject("", exc);
                        return false;
                    }
                }
            });

            task.ContinueWith(t =>
            {
                initExternalObj_CallBack(requestId, t);

            });
            return requestId.ToString();
        }

        /// <summary>
        /// Устанавливает значение выделения всего списка
        /// </summary>
        /// <param name="isSelected">Состояние выделения</param>
        public string SetSelectedAll(bool isSelected)
        {
            Guid requestId = Guid.NewGuid();
            Task<bool> task = Task.Run(() =>
            {
                lock (_lockLoadView)
                {
                    // Only ids already in the map change, meaning those passed in or seen on
                    // loaded pages. Procedures on pages loaded later still default to true, so
                    // after SetSelectedAll(false) a newly loaded page shows its items as selected.
                    foreach (var item in this._closingProcedures.Keys.ToList())
                    {
                        this._closingProcedures[item] = isSelected;
                    }
                    return true;
                }
            });

            task.ContinueWith(t =>
            {
                initExternalObj_CallBack(requestId, t);

            });
            return requestId.ToString();
        }

        public void SaveAndClose()
        {
            // This hands over the working dictionary itself, so ClosingProcedures and
            // _closingProcedures are then the same instance.
            this.ClosingProcedures = _closingProcedures;
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        public void Cancel()
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        /// <summary>
        /// Обработчик вызова действия успешного выполнения метода с guid.
        /// </summary>
        /// <typeparam name="T">Тип возвращаего значения.</typeparam>
        /// <param name="requestId">Идентификатор вызова дейтсвия.</param>
        /// <param name="t">Результат выполенния.</param>
        /// <param name="errorMessage">Подставляемое сообщение при ошибке.</param>
        private void initExternalObj_CallBack<T>(Guid requestId, Task<T> t, string errorMessage = null) => initExternalObj_CallBack(requestId.ToString(), t, errorMessage);

        /// <summary>
        /// Обработчик вызова действия успешного выполнения метода.
        /// </summary>
        /// <typeparam name="T">Тип возвращаего значения.</typeparam>
        /// <param name="requestId">Идентификатор вызова дейтсвия.</param>
        /// <param name="t">Результат выполенния.</param>
        /// <param name="errorMessage">Подставляемое сообщение при ошибке.</param>
        private void initExternalObj_CallBack<T>(string requestId, Task<T> t, string errorMessage = null)
        {
            // Exceptions thrown inside Task.Run arrive wrapped in an AggregateException, and
            // InnerException holds the original. When no errorMessage is given, the original
            // message is used for the alert and the log. The page always receives the original
            // message.
            if (t.IsFaulted)
            {
                if (String.IsNullOrEmpty(errorMessage)) errorMessage = t.Exception.InnerException.Message;
                initExternalObj_Reject(errorMessage, t.Exception.InnerException);
                logger.Error(errorMessage, t.Exception.InnerException);
                ExecuteScript("window.externalObj.fail", requestId, t.Exception.InnerException.Message.ToString());
            }
            else
            {
                // For GetViewContent t.Result is the JSON string of the page, and for the other
                // calls it is the bool result; JavascriptCodeHelper turns it into a script
                // argument.
                ExecuteScript("window.externalObj.success", requestId, t.Result);
            }
        }

        /// <summary>
        /// Метод ошибки вызова действия.
        /// </summary>
        /// <param name="message">Сообщение об ошибке.</param>
        /// <param name="exception">Исключение.</param>
        private void initExternalObj_Reject(string message, Exception exception)
        {
            // Invoke runs the alert on the UI thread and blocks the calling thread until it
            // returns.
            Invoke(new Action(() =>
            {
                AlertCS.Error(this, message, exception);
            }));
        }

        /// <summary>
        /// Метод выполнения javascript кода.
        /// </summary>
        /// <param name="functionName">Имя функции.</param>
        /// <param name="args">Параметры функции.</param>
        private void ExecuteScript(string functionName, params object[] args)
        {
            // A task may finish after the form has closed; Control.Invoke throws on a disposed
            // control or one without a handle, so the callback is dropped instead.
            if (this.IsDisposed || this.Disposing || !this.IsHandleCreated)
            {
                //Если форма уже закрыта или находится в стадии закрытия не пытаемся выполнить javascript.
                return;
            }
            if(!webBrowser.IsHandleCreated || webBrowser.IsDisposed)
            {
                //Если браузер не проинциализирован или развалился не пытаемся выполнить javascript.
                return;
            }
            string code = JavascriptCodeHelper.GetJavascriptCode(functionName, args);
            Action<string> invokeScript = new Action<string>(InvokeScript);
            // The callers run on pool threads, so the script is run through the form's UI thread
            // via Invoke, which waits for it to finish.
            this.Invoke(invokeScript, new object[] { code });
        }

        /// <summary>
        /// Метод выполнения javascript кода в браузере.
        /// </summary>
        /// <param name="code">Сгенерированный javascript код.</param>
        private void InvokeScript(string code)
        {
            this.webBrowser.InvokeScript(code);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Null until SaveAndClose runs.
        /// </summary>
        public Dictionary<Guid, bool> ClosingProcedures { get; private set; }

        private void InitializeComponent()
        {
            this.webBrowser = new GARTARO.WebView2Adapter.UCWebView2Container();
            this.SuspendLayout();
            // 
            // webBrowser
            // 
            this.webBrowser.Dock = System.Windows.Forms.DockStyle.Fill;
            this.webBrowser.IsAvailableBrowserWarnMessages = false;
            this.webBrowser.IsAvailableConsoleMessages = true;
            this.webBrowser.IsAvailableRuntimeErrorMessages = true;
            this.webBrowser.IsBuiltInErrorPageEnabled = false;
            this.webBrowser.IsWebBrowserContextMenuAvailable = false;
            this.webBrowser.Location = new System.Drawing.Point(0, 0);
            this.webBrowser.Margin = new System.Windows.Forms.Padding(0);
            this.webBrowser.Name = "webBrowser";
            this.webBrowser.ObjectForScriptingName = "external";
            this.webBrowser.Size = new System.Drawing.Size(760, 575);
            this.webBrowser.TabIndex = 0;
            this.webBrowser.UserAgent = "";
            // 
            // FormClosingProceduresList
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(760, 575);
            this.Controls.Add(this.webBrowser);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormClosingProceduresList";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Список процедур";
            this.Load += new System.EventHandler(this.FormClosingProceduresList_Load);
            this.ResumeLayout(false);

        }
    }
}
