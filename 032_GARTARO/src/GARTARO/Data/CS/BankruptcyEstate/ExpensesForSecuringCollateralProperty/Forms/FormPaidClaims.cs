using System;
using System.Linq;
using System.Windows.Forms;
using GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Controllers;
using GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Models;
using GARTARO.Data.CS.Debtor.Forms;
using GARTARO.Data.CS.Debtor.Model;
using Newtonsoft.Json;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.WebForms.Helpers;

namespace GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Forms
{
    /// <summary>
    /// The payment dialog of the claims secured by a pledged item (PaidClaimsController opens it):
    /// the page edits the payment data and closes with it; the account it pays from can be chosen
    /// in the debtor account form. The form is the page's script object (GetData, SelectAccount, CloseForm).
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class FormPaidClaims : Form
    {
        private const string HtmlPage = "paidClaimsForSecuringCollateralProperty.index.html";

        private ForClaimPaidInfoModel _forClaimPaidInfo;
        private readonly Guid _manProcId;
        private readonly string _licenseId = string.Empty;
        private readonly DateTime _maxSupportDate = DateTime.MinValue;
        private readonly IDebtorAccountBridge _debtorAccountBridge;
        private readonly Guid _debtorId;
        private readonly Guid _userId;
        private GARTARO.WebView2Adapter.UCWebView2Container ucWV2Container;

        private FormPaidClaims()
        {
            InitializeComponent();
        }

        public FormPaidClaims(ForClaimPaidInfoModel forClaimPaidInfo, Guid manProcId, string licenseId, DateTime maxSupportDate,
            IDebtorAccountBridge debtorAccountBridge, Guid debtorId, Guid userId) : this()
        {
            _forClaimPaidInfo = forClaimPaidInfo;
            _manProcId = manProcId;
            _licenseId = licenseId;
            _maxSupportDate = maxSupportDate;
            _debtorAccountBridge = debtorAccountBridge;
            _debtorId = debtorId;
            _userId = userId;
        }

        /// <summary>The payment data: the opening data until the page closes the dialog with its own.</summary>
        public ForClaimPaidInfoModel GetForClaimPaidInfo
        {
            get { return _forClaimPaidInfo; }
        }

        public string GetData()
        {
            return JsonConvert.SerializeObject(_forClaimPaidInfo);
        }

        /// <summary>
        /// Opens the debtor account form to pick (or create) the account; returns the JSON of the
        /// first chosen account, or an empty string when none was chosen.
        /// </summary>
        public string SelectAccount()
        {
            var deptorAccountDS = new DeptorAccountDS();
            using (var form = new FormDebtorAccount(_licenseId, _maxSupportDate, _debtorAccountBridge, deptorAccountDS, _manProcId, _debtorId, _userId, false, false, true))
            {
                if (form.ShowDialog(this) == DialogResult.OK && deptorAccountDS.DeptorAccount.Any())
                {
                    var account = deptorAccountDS.DeptorAccount[0];
                    var contact = ContactBO.GetById(account.account_contact_id).Contact[0];
                    string contactName = string.Empty;
                    if (!contact.IsshortnameNull())
                        contactName = contact.shortname;
                    else if (!contact.IslastnameNull())
                        contactName = contact.lastname;

                    return JsonConvert.SerializeObject(PaidClaimsController.GetAccountInfo(account, contactName));
                }
            }

            return string.Empty;
        }

        /// <summary>The page's JSON replaces the payment data and the dialog ends with OK.</summary>
        public void CloseForm(string json)
        {
            _forClaimPaidInfo = JsonConvert.DeserializeObject<ForClaimPaidInfoModel>(json);
            DialogResult = DialogResult.OK;
        }

        private void FormPaidClaims_Load(object sender, EventArgs e)
        {
            this.ucWV2Container.Navigate(PathHelper.GetPath(HtmlPage));
            this.ucWV2Container.ObjectForScriptng = this;
        }

        private void InitializeComponent()
        {
            this.ucWV2Container = new GARTARO.WebView2Adapter.UCWebView2Container();
            this.SuspendLayout();
            this.ucWV2Container.Dock = DockStyle.Fill;
            this.ucWV2Container.IsWebBrowserContextMenuAvailable = false;
            this.ucWV2Container.Name = "ucWV2Container";
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(550, 281);
            this.Controls.Add(this.ucWV2Container);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormPaidClaims";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Load += this.FormPaidClaims_Load;
            this.ResumeLayout(false);
        }
    }
}
