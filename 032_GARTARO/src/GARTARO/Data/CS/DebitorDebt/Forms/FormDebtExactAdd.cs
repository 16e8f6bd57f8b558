/*
 * Second scripted page, opened from FormDebtExact with that form's AccountDS, where the user picks
 * income transactions or creates a new one. The page's selection comes back as JSON in OkForm and
 * replaces _transactionModel, which the opener reads after an OK result.
 */
using System;
using System.Windows.Forms;

using OBVEVO.UIBase;
using OBVEVO.Data;
using OBVEVO.WebForms.Helpers;
using GARTARO.Data.CS.DebitorDebt.Model;
using Newtonsoft.Json;

namespace GARTARO.Data.CS.DebitorDebt.Forms
{
	[System.Runtime.InteropServices.ComVisible(true)]
	public partial class FormDebtExactAdd : Form
	{
		private readonly IDebtorDebtBridge _debtorDebtBridge;
		private AccountDS _accountDS;
		public TransactionModel _transactionModel;

		public FormDebtExactAdd(
			IDebtorDebtBridge debtorDebtBridge,
			AccountDS accountDS
		)
		{
			InitializeComponent();

			_debtorDebtBridge = debtorDebtBridge;
			_accountDS = accountDS;
			// Built from the shared table, so incomes added earlier in this session are listed.
			_transactionModel = TransactionModel.GetTransactionModel(_accountDS.AccountTransaction);
        }

		private void FormDebtExactAdd_Load(object sender, EventArgs e)
		{
			wbExactAdd.ObjectForScripting = this;
            wbExactAdd.Navigate(PathHelper.FormDebtExactAdd);
        }

		#region "Javascript bridge methods"
		public string GetData() {
			return _transactionModel.GetJson();
		}

		public string AddNewIncome()
		{
			var newRow = _debtorDebtBridge.AddIncome(this, "Поступление от взыскания дебиторской задолженности");

			if (newRow != null)
			{
				// ItemArray copies the new row's values into the shared table, and AcceptChanges
				// then marks the copy Unchanged rather than Added.
				_accountDS.AccountTransaction.Rows.Add(newRow.ItemArray);

				var account = _accountDS.AccountTransaction.FindBytransaction_id(newRow.transaction_id);

				account.AcceptChanges();

                return TransactionInfo.GetTransactionInfo(newRow, true).GetJson();
            }

			// An empty string tells the page that no income was created.
			return string.Empty;
        }

		public void OkForm(string json)
		{
			_transactionModel = JsonConvert.DeserializeObject<TransactionModel>(json);

            DialogResult = DialogResult.OK;

			Close();
		}

		public void CloseForm()
		{
			DialogResult = DialogResult.Cancel;

			Close();
        }
		#endregion
	}
}
