/*
 * A COM-visible user control that hosts a WebBrowser showing a local HTML page. It registers
 * itself as the page's ObjectForScripting, so page scripts call its public methods and exchange
 * JSON strings with them. Render must run first, because it sets the web client, debtor row,
 * bridge, token, support date and Content that the other methods use. Search methods query local
 * contacts through ContactBO or the remote service through Client, and map the results with
 * DebtorAccountHelper. Edit requests go to the bridge. Content is held in memory: SaveContent
 * replaces it, and GetViewContent refreshes the receiver name before serializing it.
 */
using Newtonsoft.Json;
using OBVEVO.Data.BO;
using OBVEVO.Domain.Bank;
using OBVEVO.Domain.Debtor.ReceivingPayments;
using OBVEVO.Domain.Search;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms.Interfaces;
using gartaro.valvinia.rbnk;
using System;
using System.Linq;
using System.Windows.Forms;
using Interop.Instruction;
using OBVEVO.Common;
using OBVEVO.Common.CS;
using GARTARO.Data.CS.Debtor.Model;

namespace OBVEVO.Data.CS
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public partial class UCReceivingPaymentsTab : UserControl, IReceivePaymentsTab
    {
        /// <summary>
        /// Holds the license id from Render, handed to the page as the search token.
        /// </summary>
        private string _clientToken;
        private DeptorDS.DeptorRow _deptorRow;
        /// <summary>
        /// Compared with the current time to tell the page whether support is active.
        /// </summary>
        private DateTime _maxSupportDate;
        private global::GARTARO.Data.CS.Debtor.Model.IReceivingPaymentsBridge _bridge;
        private Client client;
        /// <summary>
        /// Kept in a field so the same delegate instance can later be detached from the document.
        /// </summary>
        private readonly HtmlElementEventHandler _contextMenuShowingEventHandler;
        /// <summary>
        /// The same limit caps remote search calls and appears in the search URL sent to the page.
        /// </summary>
        private const int _tipaheadLimit = 10;

        public UCReceivingPaymentsTab()
        {
            InitializeComponent();
            // Decides whether the browser shows its context menu for the element under the cursor.
            // A ReturnValue of false suppresses the menu.
            _contextMenuShowingEventHandler = (o, ea) =>
            {
                HtmlElement elt = ((HtmlDocument)o).GetElementFromPoint(ea.ClientMousePosition);
                ea.ReturnValue = ContextMenuHelper.IsHtmlElementContextMenuAvailable(elt);
            };
            // The context-menu handler is re-attached after each navigation, because the browser's
            // Document can change.
            webBrowser.Navigated += WebBrowser_Navigated;
        }

        #region Private methods

        private void WebBrowser_Navigated(object sender, WebBrowserNavigatedEventArgs e)
        {
            SetContextMenuItemForInputElement();
        }

        protected void SetContextMenuItemForInputElement()
        {
            if (webBrowser.Document != null)
            {
                // Removing before adding keeps exactly one attachment when the same document is
                // navigated more than once.
                webBrowser.Document.ContextMenuShowing -= _contextMenuShowingEventHandler;
                webBrowser.Document.ContextMenuShowing += _contextMenuShowingEventHandler;
            }
        }

        private void DisposeElements()
        {
            // Nothing is detached once the browser is gone or already disposed.
            if (webBrowser == null || webBrowser.IsDisposed)
            {
                return;
            }

            webBrowser.Navigated -= WebBrowser_Navigated;
            if (webBrowser.Document != null)
            {
                webBrowser.Document.ContextMenuShowing -= _contextMenuShowingEventHandler;
            }
        }
        #endregion

		/// <summary>
		/// All state is replaced on each call, and a new Client is created from the link in
		/// settings.
		/// </summary>
		public void Render(string licenseId, DateTime maxSupportDate, DeptorDS.DeptorRow deptorRow, PaymentReceiverTabInfo content, global::GARTARO.Data.CS.Debtor.Model.IReceivingPaymentsBridge bridge)
        {
            client = new Client(Settings.Instance.RbnkLink);
            _deptorRow = deptorRow;
            _bridge = bridge;
            _clientToken = licenseId;
            _maxSupportDate = maxSupportDate;
            Content = content;
            // Must be set before Navigate so the loaded page can call back into this control,
            // which the ComVisible attribute permits.
            webBrowser.ObjectForScripting = this;
            webBrowser.Navigate(PathHelper.GetPath("receivingPayments.index.html"));
        }

        public PaymentReceiverTabInfo Content { get; private set; }

        public string EditBank(string bankJson)
        {
            var currentBank = JsonConvert.DeserializeObject<BankInfo>(bankJson);
            return JsonConvert.SerializeObject(_bridge.EditBank(currentBank));
        }

        public string EditBranch(string branchJson)
        {
            // Branches use the same BankInfo type and go through the same bridge call as banks.
            var currentBank = JsonConvert.DeserializeObject<BankInfo>(branchJson);
            return JsonConvert.SerializeObject(_bridge.EditBank(currentBank));
        }

        public string EditReceiver(string receiverId)
        {
            // If the id does not parse as a Guid, including an empty string, null is passed to the
            // bridge instead.
            Guid id = Guid.Empty;
            PaymentReceiver receiver = null;
            if (Guid.TryParse(receiverId, out id))
            {
                receiver = _bridge.EdiReceiver(id);
            }
            else
            {
                receiver = _bridge.EdiReceiver(null);
            }

            if (receiver == null)
            {
                // The script then gets null rather than the JSON text "null".
                return null;
            }

            return JsonConvert.SerializeObject(receiver);
        }

        public string FindBank(string query)
        {
            if (String.IsNullOrEmpty(query))
            {
                return null;
            }
            return JsonConvert.SerializeObject(ContactBO.FindBankByString(query, false).Contact.Select(c => DebtorAccountHelper.ConstructBankModel(c)));
        }

        public string FindBankFromRbnk(string query)
        {
            if (String.IsNullOrEmpty(query))
                return null;
            
            // Remote results are capped at _tipaheadLimit, which is 10.
            var result = client.Найти_банки_по_строке_поиска(query, _tipaheadLimit);
            return JsonConvert.SerializeObject(result.Select(c => DebtorAccountHelper.ConstructBankModel(c)));
        }

        public string FindBranch(string query, string inn, string bankId)
        {
            if (String.IsNullOrEmpty(query))
            {
                return null;
            }
            Guid bankUid;
            // If parsing fails, bankUid stays Guid.Empty and is passed on as is.
            Guid.TryParse(bankId, out bankUid);
            return JsonConvert.SerializeObject(ContactBO.FindBankBranch(query, inn, bankUid).Contact.Select(c => DebtorAccountHelper.ConstructBankModel(c)));
        }

        public string FindBranchFromRbnk(string query, string inn)
        {
            var result = client.Найти_филиалы_банка_по_строке_поиска(query, inn, _tipaheadLimit);
            return JsonConvert.SerializeObject(result.Select(c => DebtorAccountHelper.ConstructBankModel(c)));
        }

        public string FindPerson(string query)
        {
            if (String.IsNullOrEmpty(query))
            {
                return null;
            }
            return JsonConvert.SerializeObject(ContactBO.FindContactByString(query, true).Contact.Select(c => DebtorAccountHelper.ConstructPaymentReceiver(c)));
        }

        public string GetSearchOptions()
        {
            var token = string.Empty;
            bool searchAvailable = true;

            try
            {
                token = _clientToken;
            }
            catch(Exception)
            {
                searchAvailable = false;
            }

            var rbnkLink = Settings.Instance.RbnkLink;
            var rbnkVersion = Settings.Instance.PRODUCT_VERSION_FULL;
            
            // %QUERY is left as literal text in the URL given to the page. With a limit of 10, the
            // URL ends in options[limit]=10.
            var rbnkSearchUrl = rbnkLink + "/api-ama.php?action=select.banks&query=%QUERY&options[limit]=" + _tipaheadLimit;
            // Support counts as active while the maximum date is now or later.
            var isSupportActive = _maxSupportDate >= DateTime.Now;
            return JsonConvert.SerializeObject(new SearchSettings
            {
                SearchUrl = rbnkSearchUrl,
                SupportIsActive = isSupportActive,
                SearchAvailable = searchAvailable,
                Token = token,
                Version = rbnkVersion
            });
        }

        private void UpdateReceiverName()
        {
	        // When the row has no transfer kind, Content keeps its current name.
	        if (_deptorRow.Istransfer_living_wage_kindNull())
	        {
		        return;
	        }

	        var receiverName = string.Empty;
	        switch ((TransferKindEnum)_deptorRow.transfer_living_wage_kind)
	        {
		        // For a third person, the name comes from the first contact found by the row's
		        // contact id, and only when that id is set and not empty.
		        case TransferKindEnum.ThirdPerson:
					if (!_deptorRow.Isliving_wage_contact_idNull() && _deptorRow.living_wage_contact_id != Guid.Empty)
			        {
				        var contact = ContactBO.GetById(_deptorRow.living_wage_contact_id).Contact
					        .FirstOrDefault();
				        if (contact != null)
				        {
							receiverName = StringUtils.FullName(contact.firstname, contact.middlename, contact.lastname);
				        }
			        }
			        break;
		        case TransferKindEnum.CashForDebtor:
		        // Both of these kinds use the debtor's own full name. Any other kind leaves the
		        // name empty, so nothing changes.
		        case TransferKindEnum.PermissonFund:
			        receiverName = _deptorRow.fullname ?? string.Empty;
			        break;
	        }

	        // An empty name never overwrites a name already in Content.
	        if (!string.IsNullOrEmpty(receiverName) && Content != null)
	        {
		        Content.Name = receiverName;
	        }
        }

        public string GetViewContent()
        {
	        // The name is recomputed on every request from the page, so it follows the current
	        // debtor row.
	        UpdateReceiverName();
	        return JsonConvert.SerializeObject(Content);
        }

        public void SaveContent(string contentJson)
        {
            // Replaces the whole object. A later GetViewContent may overwrite its Name again from
            // the debtor row.
            this.Content = JsonConvert.DeserializeObject<PaymentReceiverTabInfo>(contentJson);
        }

        public bool ShowYesNo(string message)
        {
            return Alert.YesNo(this, message);
        }

        public string GetDebtorAsReceiver()
        {
            return JsonConvert.SerializeObject(DebtorAccountHelper.ConstructPaymentReceiver(_deptorRow));
        }

        public void OpenMassRepaymentForm()
        {
            // The order is: check the lite edition, check whether the window is already open, save
            // the debtor, then show the form.
            if (_bridge.IsLiteVersion)
            {
                Alert.Info(_bridge.OwnerWindow, "Данный функционал не доступен для редакции ЛАЙТ");
                return;
            }
            if (_bridge.CheckIsOwnerRecursive())
            {
                AlertCS.Info(_bridge.OwnerWindow, "Окно \"Начисление прожиточных минимумов\" уже открыто!");
                return;
            }

            _bridge?.SaveDebtorMethod();

            var massiveBridge = _bridge.GetMassiveRepaymentBridge();
            var debtorName = _deptorRow.fullname;
            using (var form = new global::GARTARO.Data.CS.LivingWage.Forms.FormMassiveRepayments(massiveBridge, debtorName))
            {
                form.ShowDialog(_bridge.OwnerWindow);
            }
        }

        public void OpenReceivingPaymentsInstruction()
        {
	        // Opens the instruction URL through the shell, which uses the system's default
	        // handler.
	        System.Diagnostics.Process.Start(InstructionUrlHelper.GetUrl(InstructionUrlIds.ReceivedIncome));
        }

        protected override void Dispose(bool disposing)
        {
            // Handlers are detached before base disposal, while the browser is still alive.
            DisposeElements();
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
