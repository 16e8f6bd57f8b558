using GARTARO.WebView2Adapter;
using Addresses;
using AmaCore;
using App.Audit;
using App.Bridge;
using App.Contracts;
using App.Dialogs2;
using App.Resources;
using Bankruptcy.Core;
using Newtonsoft.Json;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.Interfaces;
using OBVEVO.Domain.Search;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading.Tasks;
using System.Windows.Forms;
using log4net;
using OBVEVO.Domain.DebtorFamily.Spouse;

namespace App.DebtorData2
{
    /// <summary>
    /// Окно ввода сведений о супруге, отображающее веб-страницу.
    /// </summary>
    [ComVisible(true)]
    public class SpouseWebDialog : Form, IPayloadReader, IConfigReader
    {
        /// <summary>
        /// Статистика
        /// </summary>
        private readonly IDataMartStatistic _dataMartStatistic;

        /// <summary>
        /// Данные обработаны.
        /// </summary>
        private bool _dataProcessed;

        /// <summary>
        /// Сервис.
        /// </summary>
        private readonly SpouseDocumentStore _fileStoreService;

        /// <summary>
        /// Лог.
        /// </summary>
        private readonly ILog _log = LogManager.GetLogger(typeof(SpouseWebDialog));

        /// <summary>
        /// Настройки.
        /// </summary>
        private SearchSettings _settings = new SearchSettings();

        /// <summary>
        /// Поиск подразделений.
        /// </summary>
        public SubdivisionSearch Session;

        /// <summary>
        /// Супруг.
        /// </summary>
        private Spouse _spouse;

        /// <summary>
        /// Компоненты формы.
        /// </summary>
        private IContainer components;

        /// <summary>
        /// Браузер.
        /// </summary>
        private UCWebView2Container _browser;

        /// <summary>
        /// Создаёт окно.
        /// </summary>
        /// <param name="spouse">Супруг.</param>
        /// <param name="statisticsProvider">Поставщик статистики и хранилища документов.</param>
        public SpouseWebDialog(Spouse spouse, IStatisticsProvider statisticsProvider)
        {
            // InitializeComponent must run first: it creates _browser, which the constructor later
            // wires up and navigates, and it subscribes the Load, KeyDown and FormClosing
            // handlers.
            InitializeComponent();
            // A null spouse means a new entry, so a fresh record with a new GUID as ID is created;
            // GetSpouse therefore never returns null before the page saves.
            if (spouse == null)
            {
                SetSpouse(new Spouse { ID = Guid.NewGuid().ToString() });
            }
            else
            {
                SetSpouse(spouse);
            }

            // In the designer no provider is passed, so statistics, the document store and
            // navigation are skipped; outside it a null provider is an error.
            if (!DesignMode)
            {
                if (statisticsProvider == null)
                {
                    throw new ArgumentNullException(nameof(statisticsProvider));
                }

                _dataMartStatistic = statisticsProvider.GetStatistics();
                // The document store is bound to the spouse set above, so SetSpouse must run
                // before this line.
                _fileStoreService = statisticsProvider.AddSpouse(GetSpouse());
                // The scripting object has to be set before Navigate so the page can reach this
                // dialog's public methods as soon as it loads.
                _browser.ObjectForScriptng = this;
                var url = new Uri(AppPaths.CombineWithBase(StringTable.SpousePagePath())).ToString();
                _browser.Navigate(url);
            }
        }

        /// <summary>
        /// Возвращает настройки поиска.
        /// </summary>
        public OBVEVO.Domain.Search.SearchSettings GetSearchSettings()
        {
            return _settings;
        }

        /// <summary>
        /// Задаёт настройки поиска.
        /// </summary>
        /// <param name="value">The value.</param>
        public void SetSearchSettings(OBVEVO.Domain.Search.SearchSettings value)
        {
            _settings = value;
        }

        /// <summary>
        /// Возвращает супруга.
        /// </summary>
        public Spouse GetSpouse()
        {
            return _spouse;
        }

        /// <summary>
        /// Задаёт супруга.
        /// </summary>
        /// <param name="value">The value.</param>
        private void SetSpouse(Spouse value)
        {
            _spouse = value;
        }

        /// <summary>
        /// Запускает редактирование адреса.
        /// </summary>
        /// <param name="browserAddress">The browser address.</param>
        /// <returns>Идентификатор задачи.</returns>
        public string StartAddressEdit(string browserAddress)
        {
            var guid = Guid.NewGuid();
            // The method returns the task ID at once; the page later receives the result through
            // the callback that AddTask invokes with this same ID.
            Task.Run(() =>
            {
                // Deserialization runs on the pool thread, but the dialog is shown through Invoke
                // because Windows Forms controls must be created and shown on the UI thread.
                var address = JsonConvert.DeserializeObject<SpouseAddress>(browserAddress);
                var fiasAddr = new OBVEVO.Domain.Address.Address
                {
                    PostIndex = address.PostIndex,
                    Subject = address.Region,
                    City = address.City,
                    Street = address.AAddress,
                    RegionCode = address.RegionCode == null ? string.Empty : address.RegionCode.ToString()
                };

                Invoke(new Action(() =>
                {
#pragma warning disable BAP1201
                    var view = new AddressDialog2(fiasAddr, null);
#pragma warning restore BAP1201
                    // If the user cancels, the address is returned to the page unchanged,
                    // re-serialized from what it sent.
                    if (view.ShowDialog(this) == DialogResult.OK)
                    {
                        address.PostIndex = view.HookContextMenu().PostIndex;
                        address.Region = view.HookContextMenu().Subject;
                        address.City = view.HookContextMenu().City;
                        address.AAddress = view.HookContextMenu().Street;
                        int regionCodeInt = 0;
                        // A region code that is not an integer, or is empty, is stored as null
                        // rather than 0.
                        if (int.TryParse(view.HookContextMenu().RegionCode, out regionCodeInt))
                        {
                            address.RegionCode = regionCodeInt;
                        }
                        else
                        {
                            address.RegionCode = null;
                        }
                    }
                }));

                // Any exception thrown in this body, such as malformed JSON, faults the task and
                // is reported by AddTask.
                return JsonConvert.SerializeObject(address);
            }).ContinueWith(result => AddTask(guid, result, "Неизвестная ошибка."));

            return guid.ToString();
        }

        /// <summary>
        /// Возвращает супруга в формате JSON.
        /// </summary>
        /// <returns>The string.</returns>
        public string ReadPayload()
        {
            return JsonConvert.SerializeObject(GetSpouse());
        }

        /// <summary>
        /// Сохраняет супруга и закрывает окно.
        /// </summary>
        /// <param name="rob">Супруг в формате JSON.</param>
        public void SaveSpouseAndClose(string rob)
        {
            // _dataProcessed is set before Close so that FormClosing does not call CommitChanges
            // on a save.
            SetSpouse(JsonConvert.DeserializeObject<Spouse>(rob));
            DialogResult = DialogResult.OK;
            _dataProcessed = true;
            Close();
        }

        /// <summary>
        /// Загрузка формы.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The e.</param>
        private void SpouseWebDialog_Load(object sender, EventArgs e)
        {
            // Escape pressed inside the browser does not reach the form's KeyDown, so the
            // browser's own key event is hooked as well.
            _browser.PreviewKeyDown += _Подтверждение_PreviewKeyDown;
        }

        /// <summary>
        /// Ищет подразделения.
        /// </summary>
        /// <param name="prefix">The prefix.</param>
        /// <param name="serialNumber">The serial number.</param>
        /// <returns>The string.</returns>
        public string ReadConfig(string prefix, string serialNumber = null)
        {
            // The subdivision search is created lazily with the token of the settings current at
            // the first call; later changes to the settings do not replace it.
            if (Session == null)
            {
                Session = new SubdivisionSearch(GetSearchSettings().Token);
            }

            var numberModel = Session.Search(prefix, serialNumber);

            return JsonConvert.SerializeObject(numberModel);
        }

        /// <summary>
        /// Отменяет ввод и закрывает окно.
        /// </summary>
        public void CancelAndClose()
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        /// <summary>
        /// Запускает запрос подтверждения у пользователя.
        /// </summary>
        /// <param name="parse">Текст вопроса.</param>
        /// <returns>Идентификатор задачи.</returns>
        public string StartValidation(string parse)
        {
            var guid = Guid.NewGuid();
            Task.Run(() =>
            {
                // The confirmation is shown on the UI thread; the boxed bool result from Invoke is
                // unboxed and sent to the page.
                return (bool)Invoke(new Func<bool>(() =>
                        MessageDisplay.ConfirmYesNo(this, parse)));
            }).ContinueWith(result => AddTask(guid, result, "Неизвестная ошибка."));

            return guid.ToString();
        }

        /// <summary>
        /// Запускает показ предупреждения.
        /// </summary>
        /// <param name="browserAddress">Текст предупреждения.</param>
        /// <returns>Идентификатор задачи.</returns>
        public string StartMessageBox(string browserAddress)
        {
            var guid = Guid.NewGuid();
            Task.Run(() =>
            {
                Invoke(new Action(() => MessageDisplay.ShowWarning(this, browserAddress)));
                // The page receives a fixed result string once the warning is closed, since a
                // warning has no answer.
                return StringTable.MessageShownResult();
            }).ContinueWith(result => AddTask(guid, result, "Неизвестная ошибка."));

            return guid.ToString();
        }

        /// <summary>
        /// Возвращает настройки поиска в формате JSON.
        /// </summary>
        /// <returns>The string.</returns>
        public string SerializeSearchSettings()
        {
            return JsonConvert.SerializeObject(GetSearchSettings());
        }

        /// <summary>
        /// Закрывает окно по клавише Escape.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The e.</param>
        private void SpouseWebDialog_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Escape)
            {
                // Closing here leaves DialogResult unset and _dataProcessed false, so FormClosing
                // commits the store's changes.
                Close();
            }
        }

        /// <summary>
        /// Закрывает окно по клавише Escape в браузере.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The e.</param>
        private void _Подтверждение_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
        {
            if (e.KeyCode == Keys.Escape)
            {
                // Дерегистрация.
                _browser.PreviewKeyDown -= _Подтверждение_PreviewKeyDown;
                // The handler is unsubscribed before Close so that a repeated Escape cannot call
                // Close again on a closing form.
                Close();
            }
        }

        /// <summary>
        /// Отправляет статистику.
        /// </summary>
        /// <param name="EductId">The educt id.</param>
        public void SendStatistic(string EductId)
        {
            _dataMartStatistic.DoSendStatistic(EductId);
        }

        /// <summary>
        /// Запускает выбор файла.
        /// </summary>
        /// <returns>Идентификатор задачи.</returns>
        public string StartCardRead()
        {
            var guid = Guid.NewGuid();
            Task.Run(() =>
            {
                var base64Data = (string)Invoke(new Func<string>(() =>
                {
                    string value = _fileStoreService.PickFile(this);
                    // An empty or null pick yields an empty string to the page. Otherwise the
                    // returned string is sent as UTF-8 Base64; for example "ab" becomes "YWI=".
                    if (!string.IsNullOrEmpty(value))
                    {
                        // Кодирует значения массива 8-битных целых чисел без знака в строку, которая
                        // представляет их в кодировке Base64.
                        return Convert.ToBase64String(Encoding.UTF8.GetBytes(value));
                    }
                    else
                    {
                        return null;
                    }
                }));
                // The page always receives a string, never null, when no file is picked.
                return base64Data ?? string.Empty;
            }).ContinueWith(result => AddTask(guid, result, "Неизвестная ошибка."));

            return guid.ToString();
        }

        /// <summary>
        /// Запускает подготовку замены документа.
        /// </summary>
        /// <param name="contentBase64">The content base64.</param>
        /// <param name="EductId">The educt id.</param>
        /// <returns>Идентификатор задачи.</returns>
        public string StartDecodedCheck(string contentBase64, string EductId)
        {
            var guid = Guid.NewGuid();
            Task.Run(() =>
            {
                var content = (string)null;
                // Empty Base64 input is passed on as null content rather than being decoded.
                if (!string.IsNullOrEmpty(contentBase64))
                {
                    content = Encoding.UTF8.GetString(Convert.FromBase64String(contentBase64));
                }
                return (bool)Invoke(new Func<bool>(() => _fileStoreService.PrepareReplacement(content, EductId, this)));
            }).ContinueWith(result => AddTask(guid, result, "Неизвестная ошибка."));

            return guid.ToString();
        }

        /// <summary>
        /// Запускает сохранение документа.
        /// </summary>
        /// <param name="atBase64">The content base64.</param>
        /// <param name="maili">The path.</param>
        /// <returns>Идентификатор задачи.</returns>
        public string StartDecodedText(string atBase64, string maili)
        {
            var guid = Guid.NewGuid();
            Task.Run(() =>
            {
                var content = (string)null;
                if (!string.IsNullOrEmpty(atBase64))
                {
                    content = Encoding.UTF8.GetString(Convert.FromBase64String(atBase64));
                }
                var abog = (string)Invoke(new Func<string>(() => { return _fileStoreService.SaveDocument(content, maili, this); }));

                return abog ?? string.Empty;
            }).ContinueWith(result => AddTask(guid, result, "Неизвестная ошибка."));

            return guid.ToString();
        }

        /// <summary>
        /// Запускает проверку возможности замены документа.
        /// </summary>
        /// <param name="documentId">Документ.</param>
        /// <param name="replacement">Замена.</param>
        /// <returns>Идентификатор задачи.</returns>
        public string StartConditionalCheck(string documentId, string replacement)
        {
            var guid = Guid.NewGuid();
            Task.Run(() =>
            {
                // With no document ID there is nothing to replace, so the check succeeds without
                // asking the store.
                if (!string.IsNullOrEmpty(documentId))
                {
                    return (bool)Invoke(new Func<bool>(() => _fileStoreService.CanReplaceDocument(documentId, replacement, this)));
                }

                return true;
            }).ContinueWith(result => AddTask(guid, result, "Неизвестная ошибка."));

            return guid.ToString();
        }

        /// <summary>
        /// Запускает удаление документа.
        /// </summary>
        /// <param name="documentId">Документ.</param>
        /// <returns>Идентификатор задачи.</returns>
        public string StartCheck(string documentId)
        {
            var guid = Guid.NewGuid();
            Task.Run(() =>
            {
                return (bool)Invoke(new Func<bool>(() => _fileStoreService.RemoveDocument(documentId, this)));
            }).ContinueWith(result => AddTask(guid, result, "Неизвестная ошибка."));

            return guid.ToString();
        }

        /// <summary>
        /// Открывает документ.
        /// </summary>
        /// <param name="documentId">Документ.</param>
        public void StartActionRun(string documentId)
        {
            // The open runs without a task ID and reports nothing to the page, so any failure ends
            // in an unobserved task.
            Task.Run(() =>
            {
                Invoke(new Action(() => _fileStoreService.OpenDocument(documentId, this)));
            });
        }

        /// <summary>
        /// Возвращает пустые настройки ссылки в формате JSON.
        /// </summary>
        /// <returns>The string.</returns>
        public string SerializeEmptyResult()
        {
            return JsonConvert.SerializeObject(new LinkSettings() { ShowLink = false, LinkText = string.Empty });
        }

        /// <summary>
        /// Обрабатывает результат выполнения асинхронной задачи.
        /// </summary>
        /// <typeparam name="T">Тип результата выполнения задачи.</typeparam>
        /// <param name="taskId">
        /// Идентификатор задачи, который был выдан веб-приложению в результате
        /// запуска асинхронной задачи.
        /// </param>
        /// <param name="task">Объект задачи.</param>
        private void AddTask<T>(Guid taskId, Task<T> task, string textError = null)
        {
            AddTask(taskId.ToString(), task, textError);
        }

        /// <summary>
        /// Обрабатывает результат выполнения асинхронной задачи.
        /// </summary>
        /// <typeparam name="T">Тип результата выполнения задачи.</typeparam>
        /// <param name="taskId">
        /// Идентификатор задачи, который был выдан веб-приложению в результате
        /// запуска асинхронной задачи.
        /// </param>
        /// <param name="task">Объект задачи.</param>
        private void AddTask<T>(string taskId, Task<T> task, string textError = null)
        {
            // On failure the caller's text, when given, is shown and logged, but the page always
            // receives the inner exception's own message.
            if (task.IsFaulted)
            {
                if (string.IsNullOrEmpty(textError))
                {
                    textError = task.Exception.InnerException.Message;
                }

                ShowErrorMessage(textError, task.Exception.InnerException);
                _log.Error(textError, task.Exception.InnerException);
                // Faulted and successful tasks share one page callback; the page tells them apart
                // only by the content of the result.
                NotifyWebPage("ompleteNameert_Дебитор_Add", taskId, task.Exception.InnerException.Message);
                return;
            }

            NotifyWebPage("ompleteNameert_Дебитор_Add", taskId, task.Result);
        }

        /// <summary>
        /// Показывает сообщение об ошибке.
        /// </summary>
        /// <param name="message">Текст сообщения.</param>
        /// <param name="ex">The ex.</param>
        private void ShowErrorMessage(string message, Exception ex)
        {
            Action ShowMessage = () => MessageDisplay.LogAndShowError(this, message, ex);
            // AddTask runs on a pool thread from ContinueWith, so the error box is marshalled to
            // the UI thread.
            Invoke(new Action(ShowMessage));
        }

        /// <summary>
        /// Вызывает функцию веб-страницы.
        /// </summary>
        /// <param name="functionWeb">The function web.</param>
        /// <param name="args">The args.</param>
        private void NotifyWebPage(string functionWeb, params object[] args)
        {
            // A continuation can finish after the user has closed the dialog; calling Invoke on a
            // disposed form or one without a handle would throw, so the result is dropped.
            if (IsDisposed || Disposing || !IsHandleCreated)
            {
                return; //Если форма закрывается, то не нужно ничего делать.
            }

            if (!_browser.IsHandleCreated || _browser.IsDisposed)
            {
                //Если браузер отключен, то не нужно ничего делать.
                return;
            }

            var script = JavascriptCodeHelper.GetJavascriptCode(functionWeb, args);

            Action<string> invokeScript = ExecuteJavascriptCode;
            // The script is executed on the UI thread, since the browser control may only be used
            // there.
            Invoke(invokeScript, script);
        }

        /// <summary>
        /// A execute javascript code.
        /// </summary>
        /// <param name="source">The source.</param>
        private void ExecuteJavascriptCode(string source)
        {
            _browser.InvokeScript(source);
        }

        /// <summary>
        /// Закрытие формы.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The e.</param>
        private void SpouseWebDialog_FormClosing(object sender, FormClosingEventArgs e)
        {
            // The store's changes are committed on every close except a save through
            // SaveSpouseAndClose, including cancel and Escape.
            if (!_dataProcessed)
            {
                _fileStoreService.CommitChanges();
            }
        }

        /// <summary>
        /// Освобождает ресурсы.
        /// </summary>
        /// <param name="disposing">Освобождать управляемые ресурсы.</param>
        protected override void Dispose(bool disposing)
        {
            // The store is disposed even when disposing is false, and only if the constructor got
            // far enough to create it.
            if (_fileStoreService != null)
            {
                _fileStoreService.Dispose();
            }

            if (disposing && components != null)
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Инициализирует элементы формы.
        /// </summary>
        private void InitializeComponent()
        {
            _browser = new UCWebView2Container();
            SuspendLayout();
            _browser.Dock = DockStyle.Fill;
            _browser.IsAvailableBrowserWarnMessages = false;
            _browser.IsAvailableConsoleMessages = true;
            _browser.IsAvailableRuntimeErrorMessages = true;
            _browser.IsBuiltInErrorPageEnabled = false;
            _browser.IsWebBrowserContextMenuAvailable = false;
            _browser.Location = new Point(0, 0);
            _browser.Name = StringTable.BrowserControlName();
            _browser.ObjectForScriptingName = StringTable.ScriptingObjectName();
            _browser.Size = new Size(815, 492);
            _browser.TabIndex = 0;
            _browser.UserAgent = StringTable.BrowserUserAgent();
            AutoScaleDimensions = new SizeF(96F, 96F);
            AutoScaleMode = AutoScaleMode.Dpi;
            ClientSize = new Size(815, 492);
            Controls.Add(_browser);
            Font = new Font(StringTable.DialogFontName(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            FormBorderStyle = FormBorderStyle.FixedSingle;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = StringTable.SpouseDialogName();
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = StringTable.SpouseDialogTitle();
            FormClosing += SpouseWebDialog_FormClosing;
            Load += SpouseWebDialog_Load;
            KeyDown += SpouseWebDialog_KeyDown;
            ResumeLayout(false);
        }
    }
}
