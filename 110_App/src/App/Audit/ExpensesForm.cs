/*
 * Hosts a web page in a web view and serves as its script object: the page starts background jobs
 * through BeginSave and BeginCalculate, each tagged with a fresh Guid that is returned at once as
 * JSON. When a job ends, OnWorkerCompleted runs a script carrying that Guid and the job's result
 * string, so the page can match replies to requests. Both jobs read and change the shared _info
 * model (claim list and totals), with PostingService recalculating totals after each change.
 * Closing goes through the page: LoadSummary stores the page's final model and closes with OK,
 * while other close attempts are first cancelled and passed to the page.
 */
namespace App.Audit
{
    using GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Models;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Linq;
    using System.Windows.Forms;
    using log4net;
    using Newtonsoft.Json;
    using Bankruptcy.Core;
    using App.Resources;
    using DataAccess;
    using App.Core;
    using App.Shared;
    using AmaCore;
    using Accounts;

    /// <summary>
    /// Модальное окно расходов
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ExpensesForm : Form
    {
        /// <summary>
        /// Расходы
        /// </summary>
        private const string EXPENSES_PAGE = "expensesForSecuringCollateralProperty.index.html";

        /// <summary>
        /// завершить фоновая работа
        /// </summary>
        private BackgroundWorker _backgroundWorker1;

        /// <summary>
        /// Загружаемое веб-окно
        /// </summary>
        private readonly IRecordDialogService _childForm;

        /// <summary>
        /// Id Дело кейса
        /// </summary>
        private readonly Guid _caseId;

        /// <summary>
        /// Id реестра победителей
        /// </summary>
        private readonly Guid _winnersRegistry;
        
        /// <summary>
        /// текущий пользователь
        /// </summary>
        private readonly IBankLookup _currentUser;

        /// <summary>
        /// Id Быстрое расходование
        /// </summary>
        private readonly Guid _quickDebit;

        /// <summary>
        /// Признак попытки закрытия окна
        /// </summary>
        private bool _isClose;

        /// <summary>
        /// Контейнер компонентов
        /// </summary>
        private IContainer components;

        /// <summary>
        /// Веб-окно
        /// </summary>
        private GARTARO.WebView2Adapter.UCWebView2Container _webView;

        /// <summary>
        /// Запускает обновление претензии
        /// </summary>
        /// <param name="id">JSON претензии</param>
        /// <returns>JSON Id запроса</returns>
        public string BeginSave(string id)
        {
            // The Guid is returned to the page now and echoed back in OnWorkerCompleted. This lets
            // the page pair an asynchronous reply with its request.
            Guid queryId = Guid.NewGuid();
            // The claim JSON travels in the fourth constructor slot, which OnClaimUpdateDoWork
            // reads back as Author.
            var paramRequest = new DocumentMeta(queryId, string.Empty, string.Empty, id);
            // A new worker is created per call and replaces the field; OnWorkerCompleted clears
            // the field only if it still points to the worker that finished.
            _backgroundWorker1 = new BackgroundWorker();
            _backgroundWorker1.DoWork += this.OnClaimUpdateDoWork;
            _backgroundWorker1.RunWorkerCompleted += this.OnWorkerCompleted;
            _backgroundWorker1.RunWorkerAsync(paramRequest);
            // Serializing a Guid yields a quoted JSON string, not a bare id.
            return JsonConvert.SerializeObject(queryId);
        }
 
        /// <summary>
        /// Запускает расчет оплаты обеспечения
        /// </summary>
        /// <param name="vd">Сумма</param>
        /// <returns>JSON Id запроса</returns>
        public string BeginCalculate(double vd)
        {
            Guid queryId = Guid.NewGuid();
            // The amount crosses to the worker as text and is parsed back with decimal.TryParse in
            // OnCalculateDoWork; a value that fails to parse becomes 0 and is rejected there.
            var paramRequest = new DocumentMeta(queryId, string.Empty, string.Empty, vd.ToString());
            _backgroundWorker1 = new BackgroundWorker();
            _backgroundWorker1.DoWork += this.OnCalculateDoWork;
            _backgroundWorker1.RunWorkerCompleted += this.OnWorkerCompleted;
            _backgroundWorker1.RunWorkerAsync(paramRequest);
            return JsonConvert.SerializeObject(queryId);
        }

        /// <summary>
        /// Получает JSON расходов
        /// </summary>
        /// <returns>JSON расходов</returns>
        public string SerializeSummary()
        {
            // Returns the whole current _info model, including any claim replacements and
            // recalculated totals made by earlier jobs.
            return JsonConvert.SerializeObject(GetSummary());
        }

        /// <summary>
        /// Получает сведения о счете реестра победителей
        /// </summary>
        /// <returns>Сведения о счете</returns>
        public string GetAccountInfo()
        {
            // Takes field C of the first summary row loaded for the winners registry.
            return RecordRepository2
                    .LoadSummary(_winnersRegistry).A[0].C;
        }

        /// <summary>
        /// Результаты: Закрыть с результативностью
        /// </summary>
        /// <param name="payInfo">Закрыте с результативностью</param>
        public void LoadSummary(string payInfo)
        {
            // Replaces the shared model with the page's version before closing, so callers reading
            // GetSummary afterwards see the page's final state.
            _info = JsonConvert.DeserializeObject<InfoForClaimPaidModel>(payInfo);
            // DialogResult is set to OK before Close so OnFormClosing lets this close through
            // without asking the page.
            DialogResult = DialogResult.OK;
            Close();
        }

        /// <summary>
        /// Получает список претензий
        /// </summary>
        /// <returns>Складские претензии для выбора</returns>
        [System.Runtime.CompilerServices.SpecialName]
        public List<ClaimInfoModel> GetClaimList()
        {
            // This is the same list object held by _info, so index assignments made in
            // OnClaimUpdateDoWork change the model in place.
            return _info.ClaimList;
        }

        /// <summary>
        /// Получает сведения о расходах
        /// </summary>
        /// <returns>Сведения о расходах</returns>
        [System.Runtime.CompilerServices.SpecialName]
        public InfoForClaimPaidModel GetSummary()
        {
            return _info;
        }

        /// <summary>
        /// Получает максимальную дату для выбора кредитора (последняя выведены из обеспечения)
        /// </summary>
        /// <returns>Максимальная дата для выбора кредитора (последняя выведены из обеспечения)</returns>
        [System.Runtime.CompilerServices.SpecialName]
        public DateTime GetLatestDate()
        {
            // DateTime.MinValue is the result when the list is empty or no claim has a date.
            var maxDate = DateTime.MinValue;
            foreach (var item in _info.ClaimList)
            {
                // Claims without a date are skipped. For three claims, one undated and two dated a
                // year apart, the later date wins; CreateOutcome then uses it as the minimum
                // payment date.
                if (item.Date.HasValue && item.Date > maxDate)
                {
                    maxDate = item.Date.Value;
                }
            }

            return maxDate;
        }

        /// <summary>
        /// Эмитент погашения доли
        /// </summary>
        private string _emittentRepayShare = string.Empty;

        /// <summary>
        /// счет эмитента
        /// </summary>
        private DateTime _issuerAccount = DateTime.MinValue;

        /// <summary>
        /// Id дело регистрации
        /// </summary>
        private readonly Guid _registeredCase = Guid.Empty;

        /// <summary>
        /// Объект
        /// </summary>
        private InfoForClaimPaidModel _info = new InfoForClaimPaidModel();

        /// <summary>
        /// Дефолтный главный конструктор
        /// </summary>
        private ExpensesForm()
        {
            // Builds the web view and wires Load and FormClosing; the public constructor chains
            // here first, so _webView exists before any field is set.
            this.InitializeComponent();
        }

        /// <summary>
        /// Конструктор окна расходов
        /// </summary>
        /// <param name="caseId">Id Дело кейса</param>
        /// <param name="winnersRegistry">Id реестра победителей</param>
        /// <param name="info">продавец</param>
        /// <param name="childForm">Служба выбора записи</param>
        /// <param name="emittentRepayShare">Эмитент погашения доли</param>
        /// <param name="issuerAccount">счет эмитента</param>
        /// <param name="currentUser">текущий пользователь</param>
        /// <param name="registeredCase">Id дело регистрации</param>
        /// <param name="quickDebit">Id Быстрое расходование</param>
        public ExpensesForm(Guid caseId, Guid winnersRegistry, InfoForClaimPaidModel info, IRecordDialogService childForm, string emittentRepayShare, DateTime issuerAccount, IBankLookup currentUser, Guid registeredCase, Guid quickDebit)
            : this()
        {
            _caseId = caseId;
            _winnersRegistry = winnersRegistry;
            _info = info;
            _childForm = childForm;
            _emittentRepayShare = emittentRepayShare;
            _issuerAccount = issuerAccount;
            _currentUser = currentUser;
            _registeredCase = registeredCase;
            _quickDebit = quickDebit;
        }

        /// <summary>
        /// Передает результат фоновой работы на веб-страницу
        /// </summary>
        /// <param name="sender">Кто отправил</param>
        /// <param name="e">должен быть RunWorkerCompletedEventArgs</param>
        private void OnWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            try
            {
                // Each DoWork handler catches its own exceptions and always sets e.Result, so this
                // cast expects a DocumentMeta whose Author holds the reply text.
                var paramResponse = (DocumentMeta)e.Result;
                // The script is sent only while the web view still has a window handle; if it does
                // not, the reply is dropped.
                if (_webView.IsHandleCreated)
                {
                    // The request Guid is serialized again so the page receives it in the same
                    // quoted form that BeginSave and BeginCalculate returned.
                    string script = string.Format(StringTable.CYv(), JsonConvert.SerializeObject(paramResponse.Identifier), paramResponse.Author);
                    _webView.InvokeScript(script);
                }
            }
            catch (Exception ex)
            {
                log.Error(StringTable.CYW(), ex);
            }

            // Handlers are detached from the finished worker so it no longer points back to this
            // form.
            var worker = (BackgroundWorker)sender;
            worker.DoWork -= this.OnClaimUpdateDoWork;
            worker.RunWorkerCompleted -= this.OnWorkerCompleted;
            // A later Begin call may already have replaced the field with a newer worker; clearing
            // it then would lose the reference to a running job.
            if (ReferenceEquals(_backgroundWorker1, worker))
            {
                _backgroundWorker1 = null;
            }
        }

        /// <summary>
        /// Обновляет претензию по выбранной записи
        /// </summary>
        /// <param name="sender">Кто отправил</param>
        /// <param name="e">должен быть DoWorkEventArgs</param>
        private void OnClaimUpdateDoWork(object sender, DoWorkEventArgs e)
        {
            var paramRequest = (DocumentMeta)e.Argument;
            // The reply keeps the request's Guid and other metadata and starts with an empty
            // Author. Author stays empty when the selected record fails the checks below.
            var paramResponse = new DocumentMeta(paramRequest.Identifier, paramRequest.Title, paramRequest.Path, string.Empty);
            try
            {
                var tradeClaimItem = JsonConvert.DeserializeObject<ClaimInfoModel>(paramRequest.Author);
                string sErrorQCAddCollateralExpense = string.Empty;
                ReportModel tradeClaimCreditor = null;
                // SelectRecord is given this form as owner, so it is marshalled to the UI thread
                // when this runs on the worker thread.
                if (this.InvokeRequired)
                {
                    this.Invoke(new System.Action(() =>
                    {
                        tradeClaimCreditor = _childForm.SelectRecord(tradeClaimItem.Id, _caseId, this);
                    }));
                }
                else
                {
                    tradeClaimCreditor = _childForm.SelectRecord(tradeClaimItem.Id, _caseId, this);
                }

                // When no record is chosen, the original claim JSON is echoed back unchanged, so
                // the page keeps its existing row.
                if (tradeClaimCreditor == null)
                {
                    sErrorQCAddCollateralExpense = paramRequest.Author;
                }
                else
                {
                    var resultRow = tradeClaimCreditor.Organization().a.FirstOrDefault();
                    // The claim is replaced only if the first organization row exists, IsVerified2
                    // is set, and the record's entries match the winners registry.
                    if (resultRow != null && resultRow.IsVerified2 && CollateralSelection.ContainsItem(tradeClaimCreditor.Entries(), _winnersRegistry))
                    {
                        var tradeClaimNew = PostingService.JournalLineToPostingLine(resultRow);
                        // Matching is by claim Id; if no claim has that Id, the list is left as
                        // is, but totals are still recalculated and the new claim is still
                        // returned to the page.
                        var indexTradeClaimToChange = this.GetClaimList().FindIndex(item => item.Id == tradeClaimNew.Id);
                        if (indexTradeClaimToChange >= 0)
                        {
                            this.GetClaimList()[indexTradeClaimToChange] = tradeClaimNew;
                        }

                        PostingService.RecalculateTotals(this.GetSummary());
                        sErrorQCAddCollateralExpense = JsonConvert.SerializeObject(tradeClaimNew);
                    }
                }

                paramResponse.Author = sErrorQCAddCollateralExpense;
                e.Result = paramResponse;
            } catch (Exception ex)
            {
                log.Error(StringTable.CYw(), ex);
                // On any failure, the reply carries the StringTable.Ce() text instead of claim
                // JSON.
                paramResponse.Author = StringTable.Ce();
                e.Result = paramResponse;
            }
        }

        /// <summary>
        /// Рассчитывает и проводит оплату обеспечения
        /// </summary>
        /// <param name="sender">Кто отправил</param>
        /// <param name="e">должен быть DoWorkEventArgs</param>
        private void OnCalculateDoWork(object sender, DoWorkEventArgs e)
        {
            var paramRequest = (DocumentMeta)e.Argument;
            var paramResponse = new DocumentMeta(paramRequest.Identifier, paramRequest.Title, paramRequest.Path, string.Empty);
            try
            {
                string sErrorPaidTradeClaim = string.Empty;
                decimal vd;
                decimal.TryParse(paramRequest.Author, out vd);
                // Zero, negative or unparsable amounts only show an information message, and the
                // reply Author stays empty.
                if (vd <= 0)
                {
                    MessageDisplay.ShowInformation(this, StringTable.cfa());
                }
                else
                {
                    // The latest claim date from GetLatestDate becomes the earliest allowed
                    // payment date in the dialog model.
                    var payGetInfo = CollateralHelper.CreateOutcome(_caseId, vd, GetLatestDate());
                    if (this.InvokeRequired)
                    {
                        // The payment dialog is modal and must be shown on the UI thread; its
                        // result replaces payGetInfo, and it is null when the dialog is not
                        // confirmed with OK.
                        this.Invoke(new System.Action(() => { payGetInfo = CollateralHelper.ShowCollateralDialog(payGetInfo, _caseId, _emittentRepayShare, _issuerAccount, _currentUser, _registeredCase, _quickDebit); }));
                    }
                    else
                    {
                        payGetInfo = CollateralHelper.ShowCollateralDialog(payGetInfo, _caseId, _emittentRepayShare, _issuerAccount, _currentUser, _registeredCase, _quickDebit);
                    }

                    if (payGetInfo == null)
                    {
                        // A cancelled dialog replies with a null Author, which differs from the
                        // empty reply given for a rejected amount.
                        sErrorPaidTradeClaim = null;
                    }
                    else
                    {
                        // Lines are posted against the current claim list first, then totals are
                        // recalculated, so the JSON returned to the page reflects both steps.
                        PostingService.PostLines(_caseId, GetClaimList(), payGetInfo, this);
                        PostingService.RecalculateTotals(_info);
                        sErrorPaidTradeClaim = JsonConvert.SerializeObject(_info);
                    }
                }

                paramResponse.Author = sErrorPaidTradeClaim;
                e.Result = paramResponse;
            }
            catch (Exception ex)
            {
                log.Error(StringTable.CYw(), ex);
                paramResponse.Author = StringTable.Ce();
                e.Result = paramResponse;
            }
        }

        /// <summary>
        /// Загрузка веб-страницы окна расходов
        /// </summary>
        /// <param name="sender">Кто отправил</param>
        /// <param name="e">должен быть EventArgs</param>
        private void OnFormLoad(object sender, EventArgs e)
        {
            // The page path comes from StringTable.cfB() joined to the application base path.
            _webView.Navigate(AppPaths.CombineWithBase(StringTable.cfB()));
            // Gives the page this form as its script object; the public methods above are what its
            // script can call.
            _webView.ObjectForScriptng = this;
        }

        /// <summary>
        /// Закрытие окна расходов
        /// </summary>
        /// <param name="sender">Кто отправил</param>
        /// <param name="e">должен быть FormClosingEventArgs</param>
        private void OnFormClosing(object sender, FormClosingEventArgs e)
        {
            // The first close attempt without an OK result is cancelled, and the page is told
            // through the script. _isClose lets any later attempt close the form, so the page
            // cannot block closing forever.
            if (DialogResult != DialogResult.OK && !_isClose)
            {
                e.Cancel = true;
                _isClose = true;
                _webView.InvokeScript(StringTable.CYx());
            }
        }

        /// <summary>
        /// Clean resources
        /// </summary>
        /// <param name="disposing">bool</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            // Base disposal also disposes the child controls, including the web view added in
            // InitializeComponent.
            base.Dispose(disposing);
        }

        /// <summary>
        /// Инициализация компонентов
        /// </summary>
        /// <nodoc />
        private void InitializeComponent()
        {
            this._webView = new GARTARO.WebView2Adapter.UCWebView2Container();
            this.SuspendLayout();

            //
            // _webView
            //
            _webView.Dock = DockStyle.Fill;
            _webView.IsAvailableBrowserWarnMessages = false;
            _webView.IsAvailableConsoleMessages = true;
            _webView.IsAvailableRuntimeErrorMessages = true;
            _webView.IsWebBrowserContextMenuAvailable = false;
            _webView.Location = new System.Drawing.Point(0, 0);
            _webView.Name = StringTable.bib();
            _webView.Size = new System.Drawing.Size(934, 521);
            _webView.TabIndex = 0;
            _webView.UserAgent = StringTable.ao();

            //
            // form
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            ClientSize = new System.Drawing.Size(934, 521);
            this.Controls.Add(_webView);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            this.Name = StringTable.cfb();
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = StringTable.cfC();
            FormClosing += OnFormClosing;
            Load += OnFormLoad;
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Ведение отладочных лог-сообщений
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(typeof(ExpensesForm));
    }
}
