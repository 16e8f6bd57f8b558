/*
 * Hosts a WebView2 page that lists collateral-property claims and registers this COM-visible form
 * as the page's script object, so the page calls OpenClaim, PayOfClaims, GetData, GetNameObject
 * and CloseForm directly. OpenClaim and PayOfClaims return a new callback id to the page at once
 * and do their work on a BackgroundWorker. That work opens modal dialogs on the UI thread through
 * Invoke and updates the shared _claimPaidInfoModel and its paid history. The completion handler
 * then calls window.externalObj.success with the id and a JSON or status string. Closing goes
 * through the page: the first non-OK close is cancelled and the page is asked to close, and
 * CloseForm stores the page's final model and closes with OK.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using Newtonsoft.Json;
using GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Controllers;
using GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Interfaces;
using GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Models;
using GARTARO.Data.CS.BankruptcyEstate.SelectionCollateralProperty;
using GARTARO.Data.CS.Debtor.Model;
using GARTARO.WebView2Adapter;

using log4net;
using OBVEVO.Data.BO;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms.Model;
using Interop.Datamart;
using System.Collections.Generic;

namespace GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Forms
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class FormExpensesForSecuringCollateralProperty : Form
    {
        /// <summary>
        /// Resource name resolved to a file path by PathHelper.GetPath when the form loads.
        /// </summary>
        private const string HtmlPage = "expensesForSecuringCollateralProperty.index.html";
        private static readonly ILog _log = LogManager.GetLogger(typeof(FormExpensesForSecuringCollateralProperty));
        private BackgroundWorker bg;
        private string _licenseId = string.Empty;
        private DateTime _maxSupportDate = DateTime.MinValue;
        private readonly Guid _debtorId = Guid.Empty;

        /// <summary>
        /// Starts editing one claim asynchronously; dataJson must deserialize to a ClaimInfoModel.
        /// The page matches the later success call to this request by the returned JSON callback
        /// id.
        /// </summary>
        public string OpenClaim(string dataJson)
        {
            Guid callbackId = Guid.NewGuid();
            var args = new BwFormArgs(callbackId, String.Empty, String.Empty, dataJson);

            this.bg = new BackgroundWorker();
            this.bg.DoWork += this.formBackgrondWork;
            this.bg.RunWorkerCompleted += this.formbackgroundCompleted;
            this.bg.RunWorkerAsync(args);

            return JsonConvert.SerializeObject(callbackId);
        }

        /// <summary>
        /// repaidSum travels as text and is parsed back to decimal in PayOfBackgroundWork. Text
        /// that fails to parse becomes 0 and is treated as nothing left to pay.
        /// </summary>
        public string PayOfClaims(double repaidSum)
        {
            Guid callbackId = Guid.NewGuid();
            var args = new BwFormArgs(callbackId, String.Empty, String.Empty, repaidSum.ToString());

            this.bg = new BackgroundWorker();
            this.bg.DoWork += this.PayOfBackgroundWork;
            this.bg.RunWorkerCompleted += this.formbackgroundCompleted;
            this.bg.RunWorkerAsync(args);

            return JsonConvert.SerializeObject(callbackId);
        }

        /// <summary>
        /// Serializes the shared model as it currently stands, including changes made by the
        /// background handlers.
        /// </summary>
        public string GetData()
        {
            return JsonConvert.SerializeObject(GetClaimPaidInfoModel);
        }

        /// <summary>
        /// Reads the name from the first ItemList row for the item id given at construction.
        /// </summary>
        public string GetNameObject()
        {
            return ItemListBO.GetById(_itemId).ItemList[0].name;
        }

        /// <summary>
        /// Replaces the shared model with the page's final state, so GetClaimPaidInfoModel returns
        /// it after the dialog closes. Setting DialogResult to OK before Close also lets
        /// FormClosing pass the close through.
        /// </summary>
        public void CloseForm(string json)
        {
            _claimPaidInfoModel = JsonConvert.DeserializeObject<InfoForClaimPaidModel>(json);

            DialogResult = DialogResult.OK;
            Close();
        }

        /// <summary>
        /// Возвращает список требования залогового имущества
        /// </summary>
        public List<ClaimInfoModel> GetClaimList
        {
            get { return _claimPaidInfoModel.ClaimList; }
        }

        /// <summary>
        /// Возвращает информацию для погашения требований
        /// </summary>
        public InfoForClaimPaidModel GetClaimPaidInfoModel
        {
            get { return _claimPaidInfoModel; }
        }

        /// <summary>
        /// Возвращает максимальную дату требований залогового имущества
        /// </summary>
        public DateTime GetMaxClaimDate
        {
            get
            {
                // Claims without a date are skipped. If no claim has a date, the result stays
                // DateTime.MinValue.
                DateTime maxDate = DateTime.MinValue;
                foreach (ClaimInfoModel claimInfoModel in _claimPaidInfoModel.ClaimList)
                {
                    if (claimInfoModel.Date.HasValue && claimInfoModel.Date.Value > maxDate)
                        maxDate = claimInfoModel.Date.Value;
                }

                return maxDate;
            }
        }

        private IExpensesForSecuringCollateralProperty _bridge;
        private readonly Guid _manProcId;
        private readonly Guid _itemId;
        private IDebtorAccountBridge _debtorAccountBridge;
        private readonly Guid _userId;
        /// <summary>
        /// Set on the first cancelled close, so the next non-OK close, which the page triggers, is
        /// allowed.
        /// </summary>
        private bool _isDialogClosing = false;
        /// <summary>
        /// Shared by the page calls and both background handlers. CloseForm replaces the whole
        /// object, and the workers change entries of its ClaimList.
        /// </summary>
        private GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Models.InfoForClaimPaidModel _claimPaidInfoModel = new InfoForClaimPaidModel();
        private System.ComponentModel.IContainer components;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        private GARTARO.WebView2Adapter.UCWebView2Container ucWV2Container;

        private void InitializeComponent()
        {
            this.ucWV2Container = new GARTARO.WebView2Adapter.UCWebView2Container();
            this.SuspendLayout();
            // 
            // ucWV2Container
            // 
            this.ucWV2Container.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ucWV2Container.IsAvailableBrowserWarnMessages = false;
            this.ucWV2Container.IsAvailableConsoleMessages = true;
            this.ucWV2Container.IsAvailableRuntimeErrorMessages = true;
            this.ucWV2Container.IsWebBrowserContextMenuAvailable = false;
            this.ucWV2Container.Location = new System.Drawing.Point(0, 0);
            this.ucWV2Container.Name = "ucWV2Container";
            this.ucWV2Container.Size = new System.Drawing.Size(934, 521);
            this.ucWV2Container.TabIndex = 0;
            this.ucWV2Container.UserAgent = "";
            // 
            // FormExpensesForSecuringCollateralProperty
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(934, 521);
            this.Controls.Add(this.ucWV2Container);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormExpensesForSecuringCollateralProperty";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Расходы на реализацию залогового имущества";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormClaimRegistry_FormClosing);
            this.Load += new System.EventHandler(this.FormClaimRegistry_Load);
            this.ResumeLayout(false);
        }

        private FormExpensesForSecuringCollateralProperty()
        {
            InitializeComponent();
        }

        public FormExpensesForSecuringCollateralProperty(Guid manProcId, Guid itemId,
            GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Models.InfoForClaimPaidModel forClaimPaidInfoModel,
            IExpensesForSecuringCollateralProperty bridge,
            string licenseId,
            DateTime maxSupportDate,
            IDebtorAccountBridge debtorAccountBridge, 
            Guid debtorId,
            Guid userId) : this()
        {
            _manProcId = manProcId;
            _itemId = itemId;
            _claimPaidInfoModel = forClaimPaidInfoModel;
            _bridge = bridge;
            _licenseId = licenseId;
            _maxSupportDate = maxSupportDate;
            _debtorAccountBridge = debtorAccountBridge;
            _debtorId = debtorId;
            _userId = userId;
        }

        /// <summary>
        /// Runs after either worker finishes. Backslashes, single quotes and line breaks in the
        /// result are escaped so it fits inside the single-quoted JavaScript literal; for example,
        /// O'Neil becomes O\'Neil. If the web control has no handle, no script runs and the page
        /// gets no reply.
        /// </summary>
        private void formbackgroundCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
        {
            try
            {
                var res = (BwFormArgs) e.Result;

                if (this.ucWV2Container.IsHandleCreated)
                {
                    string data = (res.Data ?? String.Empty).Replace("\\", "\\\\").Replace("'", "\\'")
                                                            .Replace("\r", "\\r").Replace("\n", "\\n");
                    string script = String.Format("window.externalObj.success('{0}', '{1}');",
                                                  JsonConvert.SerializeObject(res.CallbackId), data);

                    this.ucWV2Container.InvokeScript(script);
                }
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при получении результата", ex);
            }

            // Handlers are detached and bg is cleared, so the next request starts with a new
            // worker.
            var worker = (BackgroundWorker) sender;
            worker.DoWork -= this.formBackgrondWork;
            worker.RunWorkerCompleted -= this.formbackgroundCompleted;
            this.bg = null;
        }

        /// <summary>
        /// Opens the claim's properties dialog through the bridge on the UI thread, because
        /// WinForms controls must be used on the thread that created them. The reply is the
        /// original JSON if the dialog returns null, and the refreshed claim as JSON if the claim
        /// is mortgage-backed and this item is among its selected collateral. In other cases the
        /// reply is an empty string, and it is "error" on any exception.
        /// </summary>
        private void formBackgrondWork(object sender, System.ComponentModel.DoWorkEventArgs e)
        {
            BwFormArgs arg = (BwFormArgs) e.Argument;
            var result = new BwFormArgs(arg.CallbackId, arg.FormName, arg.FormOperation, String.Empty);

            try
            {
                var claimInfoModel = JsonConvert.DeserializeObject<ClaimInfoModel>(arg.Data);
                CurrentCreditorClaim.Models.CurrentCreditorClaimModel ccm = null;
                string dataStr = String.Empty;

                if (this.InvokeRequired)
                {
                    this.Invoke((Action)(() =>
                    {
                        ccm = _bridge.OpenCurrentClaimProps(claimInfoModel.Id, _manProcId, this);
                    }));
                }
                else
                    ccm = _bridge.OpenCurrentClaimProps(claimInfoModel.Id, _manProcId, this);

                if (ccm == null)
                    dataStr = arg.Data;
                else
                {
                    var crCr = ccm.RegistryDS.CreditorClaim.FirstOrDefault();
                    if (crCr != null && crCr.is_mortgaged_property && SelectionCollateralPropertyController.CheckSelectedByItemId(ccm.SelectionList, _itemId))
                    {
                        var claimPaidInfoModel = ExpensesForSecuringCollateralPropertyController.GetClaimInfo(crCr);

                        // The matching claim is replaced in place by id. A claim not already in
                        // the list is not added, but the whole model is still passed to
                        // UpdateHistPaidForClaimList.
                        var indItemList = GetClaimList.FindIndex(g => g.Id == claimPaidInfoModel.Id);
                        if (indItemList >= 0)
                            GetClaimList[indItemList] = claimPaidInfoModel;

                        ExpensesForSecuringCollateralPropertyController.UpdateHistPaidForClaimList(GetClaimPaidInfoModel);
                           
                        dataStr = JsonConvert.SerializeObject(claimPaidInfoModel);
                    }
                }

                result.Data = dataStr;
                e.Result = result;
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при выполнении запроса", ex);
                result.Data = "error";
                e.Result = result;
            }
        }

        /// <summary>
        /// Handles payment of the remaining claims. A non-positive sum shows an info alert and
        /// replies with an empty string. Otherwise it builds the payment model from the sum, using
        /// the latest claim date as the minimum payment date, and shows the payment dialog on the
        /// UI thread. On OK it passes the result and the claim list to TryCreatePaidCurClaim,
        /// updates the paid history, and replies with the whole model as JSON.
        /// </summary>
        private void PayOfBackgroundWork(object sender, System.ComponentModel.DoWorkEventArgs e)
        {
            var arg = (BwFormArgs) e.Argument;
            var result = new BwFormArgs(arg.CallbackId, arg.FormName, arg.FormOperation, String.Empty);
            try
            {
                string dataStr = String.Empty;
                decimal sumToPay;
                Decimal.TryParse(arg.Data, out sumToPay);
                if (sumToPay <= 0)
                {
                    OBVEVO.Common.Alert.Info(this, "Все требования уже погашены!");
                }
                else
                {
                    ForClaimPaidInfoModel ccm = PaidClaimsController.GetForClaimPaidInfoModel(_manProcId, sumToPay, this.GetMaxClaimDate);
                    if (this.InvokeRequired)
                    {
                        this.Invoke((Action)(() => { ccm = PaidClaimsController.OpenFormFormPaidClaims(ccm, _manProcId, _licenseId, _maxSupportDate, _debtorAccountBridge, _debtorId, _userId, null); }));
                    }
                    else
                        ccm = PaidClaimsController.OpenFormFormPaidClaims(ccm, _manProcId, _licenseId, _maxSupportDate, _debtorAccountBridge, _debtorId, _userId, null);

                    // A cancelled payment dialog leaves null data, which the completion handler
                    // sends to the page as an empty string.
                    if (ccm == null)
                        dataStr = null;
                    else
                    {
                        ExpensesForSecuringCollateralPropertyController.TryCreatePaidCurClaim(_manProcId, this.GetClaimList, ccm, this);
                        ExpensesForSecuringCollateralPropertyController.UpdateHistPaidForClaimList(GetClaimPaidInfoModel);
                        dataStr = JsonConvert.SerializeObject(GetClaimPaidInfoModel);
                    }
                }

                result.Data = dataStr;
                e.Result = result;
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при выполнении запроса", ex);
                result.Data = "error";
                e.Result = result;
            }
        }

        /// <summary>
        /// Loads the HTML page and makes this form the object the page's script calls into.
        /// </summary>
        private void FormClaimRegistry_Load(object sender, EventArgs e)
        {
            this.ucWV2Container.Navigate(PathHelper.GetPath(HtmlPage));
            this.ucWV2Container.ObjectForScriptng = this;
        }

        /// <summary>
        /// A close with DialogResult OK is never blocked. The first other close is cancelled and
        /// handed to the page's closeForm script, and the flag then lets the following close
        /// through.
        /// </summary>
        private void FormClaimRegistry_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (this.DialogResult != DialogResult.OK)
            {
                if (!_isDialogClosing)
                {
                    e.Cancel = true;
                    _isDialogClosing = true;
                    this.ucWV2Container.InvokeScript("window.formExternal.closeForm();");
                }
            }
        }
    }
}
