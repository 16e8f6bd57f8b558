using Newtonsoft.Json;
using System;
using System.ComponentModel;
using System.Windows.Forms;

using OBVEVO.Domain.FA;
using log4net;
using App.Core;
using App.Resources;
using Bankruptcy.Core;

namespace Persistence
{
    /// <summary>
    /// Форма "Сведения об анализе финансового состояния должника". Класс
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class FinancialStatusForm : Form
    {
        #region Константы

        /// <summary>
        /// Html-файл
        /// </summary>
        private const String HtmlFile = "infoAboutTheAnalysisOfTheFinancialStatusOfDebtor.index.html";
        /// <summary>
        /// Высота формы
        /// </summary>
        private const Int32 FormHeight = 475;
        /// <summary>
        /// Класс-логгер
        /// </summary>
        private static readonly ILog Log = LogManager.GetLogger(typeof(FinancialStatusForm));
        #endregion
        /// <summary>
        /// Фоновый процессор
        /// </summary>
        private BackgroundWorker worker;
        /// <summary>
        /// Сведения об анализе финансового состояния должника
        /// </summary>
        private InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel model;
        /// <summary>
        /// Идентификатор
        /// </summary>
        private Guid id;
        /// <summary>
        /// Признак принудительного закрытия формы
        /// </summary>
        private Boolean forceClosed;
        /// <summary>
        /// Параметры визуального представления
        /// </summary>
        public FinancialStatusState state = new FinancialStatusState();

        /// <summary>
        /// Конструктор
        /// </summary>
        private FinancialStatusForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="id">Идентификатор</param>
        /// <param name="model">Сведения об анализе финансового состояния должника</param>
        /// <param name="formState">Параметры визуального представления</param>
        public FinancialStatusForm(Guid id, InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel model, FinancialStatusState formState = null)
            : this()
        {
            // The identifier is kept for the background calculation, which reads it from the
            // worker thread.
            this.id = id;
            this.model = model;

            if (formState != null)
            {
                state = formState;
                // The shorter height of 475 is used only when a state is supplied and IsFullForm
                // is false; otherwise the designer height of 600 stays.
                if (!state.IsFullForm)
                {
                    AdjustHeight();
                }
            }
        }

        /// <summary>
        /// Настройка параметров формы
        /// </summary>
        private void AdjustHeight()
        {
            // At 120 DPI the scale is 1.25, so the 475 logical height becomes 593 after
            // truncation.
            int height = FormHeight;

            using (var gr = this.CreateGraphics())
            {
                var scale = gr.DpiX / 96.0f;
                if (scale != 1.0f)
                {
                    // Необходимо скорректировать размер формы
                    height = (Int32)(height * scale);
                }
            }
            this.ClientSize = new System.Drawing.Size(this.ClientSize.Width, height);
        }
        
        #region Обработчики событий

        /// <summary>
        /// Обработчика инициализации формы.
        /// </summary>
        /// <param name="sender">Источник события.</param>
        /// <param name="e">Аргументы, характерные для события.</param>
        private void FormLoaded(object sender, EventArgs e)
        {
            // The scripting object must be set before navigation so the page can call back into
            // this form as soon as it loads.
            webView.ObjectForScriptng = this;
            webView.Navigate(AppPaths.CombineWithBase(HtmlFile));
        }

        /// <summary>
        /// Обработчик события FormClosing.
        /// </summary>
        /// <param name="sender">Источник события.</param>
        /// <param name="e">Аргументы, характерные для события.</param>
        private void FormClosingHandler(object sender, FormClosingEventArgs e)
        {
            // Проверка необходимости закрытия формы
            if ((DialogResult != DialogResult.OK) && !forceClosed)
            {
                // The first close attempt that is not an OK is cancelled and handed to the page
                // through a script, so the page can decide what happens next.
                e.Cancel = true;
                // Set before the script runs so that the next close attempt, whether from the page
                // or the user, goes through and cannot loop.
                forceClosed = true;

                // The page is expected to finish closing itself, either through LoadModel or by
                // closing the form again.
                webView.InvokeScript(StringTable.CYx());
            }
        }
        #endregion

        #region Методы, поддерживающие взаимодействие с Web-представлением

        /// <summary>
        /// Запрос сведений об анализе финансового состояния должника
        /// </summary>
        /// <returns>Сведения об анализе финансового состояния должника</returns>
        public string SerializeResult()
        {
            // Called by the page; returns the current model, which is the constructor argument
            // until LoadModel runs.
            return JsonConvert.SerializeObject(GetModel());
        }

        /// <summary>
        /// Запрос параметров визуального представления
        /// </summary>
        /// <returns>Параметры визуального представления</returns>
        public string SerializeState()
        {
            return JsonConvert.SerializeObject(state);
        }

        /// <summary>
        /// ОК
        /// </summary>
        /// <param name="json">Сведения об анализе финансового состояния должника</param>
        public void LoadModel(string json)
        {
            // Throws on invalid JSON before DialogResult is set; FormClosing then lets the close
            // through because the result is OK.
            model = JsonConvert.DeserializeObject<InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel>(json);
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        /// <summary>
        /// Отмена
        /// </summary>
        public void CancelForm()
        {
            // This sets Cancel without setting the forced flag, so on its own the closing handler
            // would still intercept it.
            this.DialogResult = DialogResult.Cancel;
        }
        
        /// <summary>
        /// Запуск фонового расчёта
        /// </summary>
        /// <returns>Идентификатор запроса</returns>
        public string StartCalculation()
        {
            // Each call gets a new request id that is returned to the page and echoed back with
            // the result, so the page can match a result to its request.
            var requestId = Guid.NewGuid();
            var parameters = new DocumentMeta(requestId, String.Empty, String.Empty, String.Empty);
            // The worker field is overwritten on each call; an earlier worker still running keeps
            // its own handlers and detaches itself when it completes.
            worker = new BackgroundWorker()
            {
                WorkerReportsProgress = false,
                WorkerSupportsCancellation = false
            };

            worker.DoWork += WorkerDoWork;
            worker.RunWorkerCompleted += WorkerCompleted;
            worker.RunWorkerAsync(parameters);

            // The Guid is returned as a quoted JSON string.
            return JsonConvert.SerializeObject(requestId);
        }

        /// <summary>
        /// Передача результата расчёта в Web-представление
        /// </summary>
        /// <param name="sender">Вызвавший</param>
        /// <param name="e">Аргумент фонового выполнения</param>
        private void WorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Runs on the UI thread, because the worker was started from it; script calls must
            // happen there.
            try
            {
                // Throws if DoWork failed without setting a result; the catch below logs this
                // case.
                DocumentMeta data = (DocumentMeta)e.Result;
                // If the form was closed while the calculation ran, the result is dropped instead
                // of scripted.
                if (webView.IsHandleCreated)
                {
                    // The identifier is inserted as a JSON string; Author is inserted as is, so it
                    // must already be valid script text: a JSON number, empty, or the error text.
                    var script = String.Format(StringTable.CYv(),
                        JsonConvert.SerializeObject(data.Identifier),
                        data.Author);

                    webView.InvokeScript(script);
                }
            }
            catch (Exception exp)
            {
                Log.Error(StringTable.CYW(), exp);
            }
            // The handlers are detached even after a failure, so the worker and this form do not
            // keep references to each other.
            var completed = (BackgroundWorker)sender;
            completed.DoWork -= WorkerDoWork;
            completed.RunWorkerCompleted -= WorkerCompleted;
            if (worker == completed)
                worker = null;
        }

        /// <summary>
        /// Расчёт значения в фоновом потоке
        /// </summary>
        /// <param name="sender">Вызвавший</param>
        /// <param name="e">Аргумент фонового выполнения</param>
        private void WorkerDoWork(object sender, DoWorkEventArgs e)
        {
            // Runs on a pool thread; only the identifier passed in by StartCalculation is carried
            // through to the result.
            var parameters = (DocumentMeta)e.Argument;
            DocumentMeta result = new DocumentMeta(parameters.Identifier, parameters.Title, parameters.Path, String.Empty);

            try
            {
                // This form is passed to the service while on a background thread, so the service
                // must not touch controls directly.
                decimal? value = FinancialAnalysisService.CalculateTotalValue(id, this);

                // Author carries the computed value; a null value becomes an empty string, so the
                // page receives no number.
                result.Author = value.HasValue
                    ? JsonConvert.SerializeObject(value.Value)
                    : String.Empty;

                e.Result = result;
            }
            catch (Exception exp)
            {
                Log.Error(StringTable.CYw(), exp);
                // On failure a fixed error text is sent instead of a value, so the page is always
                // answered.
                result.Author = StringTable.Ce();
                e.Result = result;
            }
        }

        #endregion

        /// <summary>
        /// Сведения об анализе финансового состояния должника
        /// </summary>
        public InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel GetModel() => model;

        #region Автогенерированный код
        /// <summary>
        /// Требуется переменная конструктора.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Web-представление
        /// </summary>
        private GARTARO.WebView2Adapter.UCWebView2Container webView;

        /// <summary>
        /// Освободить все используемые ресурсы.
        /// </summary>
        /// <param name="disposing">истинно, если управляемый ресурс должен быть удален; иначе ложно.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Инициализация компонентов формы
        /// </summary>
        private void InitializeComponent()
        {
            this.webView = new GARTARO.WebView2Adapter.UCWebView2Container();
            this.SuspendLayout();
            // 
            // Web-представление
            // 
            this.webView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.webView.IsAvailableBrowserWarnMessages = false;
            this.webView.IsAvailableConsoleMessages = true;
            this.webView.IsAvailableRuntimeErrorMessages = true;
            this.webView.IsWebBrowserContextMenuAvailable = false;
            this.webView.Location = new System.Drawing.Point(0, 0);
            this.webView.Name = StringTable.bib();
            this.webView.Size = new System.Drawing.Size(784, 451);
            this.webView.TabIndex = 0;
            this.webView.UserAgent = StringTable.ao();
            //
            // InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorForm
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(850, 600);
            this.Controls.Add(this.webView);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringTable.CYY();
            this.ShowInTaskbar = false;
            this.ShowIcon = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = StringTable.CYV();
            this.Load += new System.EventHandler(this.FormLoaded);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormClosingHandler);
            this.ResumeLayout(false);
        }
        #endregion

        #region Вложенные типы

        /// <summary>
        /// Параметры визуального представления
        /// </summary>
        public class FinancialStatusState
        {
            /// <summary>
            /// Признак полной формы
            /// </summary>
            [JsonProperty("isFullForm")]
            public Boolean IsFullForm;
            /// <summary>
            /// Признак РД
            /// </summary>
            [JsonProperty("isRD")]
            public Boolean IsRd;
        }
        #endregion
    }
}
