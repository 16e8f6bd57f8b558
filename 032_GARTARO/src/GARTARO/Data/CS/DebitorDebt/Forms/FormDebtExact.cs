/*
 * Hosts an HTML page in a WebBrowser and lets its script call the public methods below, which is
 * why the class is COM-visible and set as ObjectForScripting. The page reads the model from
 * GetData, adds or removes exact links through AddExact and RemoveExact, and ends with OkForm or
 * CloseForm. Income transactions for the manproc are loaded once into _accountDS, and edits stay
 * in memory until OkForm saves them. After an OK result the caller reads the rebuilt _debtExact.
 */
using System;
using System.Linq;
using System.Windows.Forms;

using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using static OBVEVO.Data.DBCommon;
using OBVEVO.UIBase;
using OBVEVO.WebForms.Helpers;

using GARTARO.Data.CS.DebitorDebt.Model;

using Interop.Datamart;

using Newtonsoft.Json;

namespace GARTARO.Data.CS.DebitorDebt.Forms
{
	[System.Runtime.InteropServices.ComVisible(true)]
	public partial class FormDebtExact : Form
	{
		private readonly IDebtorDebtBridge _debtorDebtBridge;
		private readonly Guid _debtorDebtId;
		private AccountDS _accountDS;
		private Guid _manProcId;
		public DebtExactModel _debtExact;

        public FormDebtExact(
			Guid debtorDebtId,
			IDebtorDebtBridge debtorDebtBridge,
			Guid manProcId,
            DebtExactModel debtExactModel
        )
		{
			InitializeComponent();

			_manProcId = manProcId;
			// Loaded once here and passed to FormDebtExactAdd, so income rows that dialog adds
			// land in the same table that OkForm later saves.
			_accountDS = AccountTransactionBO.GetByManprocIdTransactionType(manProcId, AccountingTypeEnum.Income);

			_debtorDebtId = debtorDebtId;
			_debtorDebtBridge = debtorDebtBridge;

            _debtExact = debtExactModel;
        }
		private void FormDebtExact_Load(object sender, EventArgs e)
		{
			wbExact.ObjectForScripting = this;
            wbExact.Navigate(PathHelper.FormDebtExact);
        }

		#region "Javascript bridge methods"
		public string GetData() {
			return _debtExact.GetJson();
		}

		public string AddExact()
		{
			// The add dialog shares _accountDS, so its selection refers to rows already in this
			// table.
			FormDebtExactAdd dlg = new FormDebtExactAdd(_debtorDebtBridge, _accountDS);
			if(dlg.ShowDialog() == DialogResult.OK)
			{
				// On OK the chosen transactions are tagged with this debt id in the shared table
				// and returned to the page as JSON; a cancelled dialog returns an empty string.
				var infoList = ExactInfo.GetExactInfoList(dlg._transactionModel.TransactionList);

				ExactInfo.SetExactInfoInTransaction(infoList, _accountDS.AccountTransaction, _debtorDebtId);

				return JsonConvert.SerializeObject(infoList);
			}
			return string.Empty;
        }

		public void RemoveExact(string transactionIdStr)
		{
            // The Guid constructor throws FormatException for a string that is not a Guid; an id
            // that is not in the table is ignored.
            var transactionId = new Guid(transactionIdStr);

			var account = _accountDS.AccountTransaction.FirstOrDefault(g => g.transaction_id == transactionId);

            if (account != null)
            {
                account.Setdebtor_debt_idNull();

				account.is_debt_exact = false;
            }
        }

		public void OpenIncomeProps(string transactionId)
		{
			_debtorDebtBridge.OpenIncomeProps(new Guid(transactionId), this);
		}

        public void OkForm(string json)
        {
            DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, this._manProcId, DMStatisticSections.FormDebtExactSave, null);

			// The model is rebuilt from the page's JSON before the account rows are saved, so the
			// caller sees the page's final state.
			_debtExact = DebtExactModel.GetDebtExact(json);

			AccountTransactionBO.Update(_accountDS);

            DialogResult = DialogResult.OK;

            Close();
        }

        public void CloseForm()
        {
            DialogResult = DialogResult.Cancel;

            Close();
        }

        public bool AlertYesNo(string message)
        {
            return OBVEVO.Common.Alert.YesNo(this, message);
		}
		#endregion
	}
}
