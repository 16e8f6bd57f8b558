/*
 * A WinForms panel base that edits an IAccountTransaction through controls a subclass supplies in
 * ControlsInput. DataLoad fills the controls and resolves the item's account against the combo
 * list, and DataSave writes the control values back onto the item. InitUI rebuilds validation on
 * every enable change and on every load. Until the user clicks the base-payment box, or a loaded
 * item already has one, changes to number, type or category rebuild the base-payment text
 * automatically. ControlsInput must be assigned before these events fire, because InitUI and
 * DataLoad dereference it without a check.
 */
using System;
using OBVEVO.Common.CS.BLL;
using GALRIRIX.Economic.Import;
using System.Windows.Forms;
using OBVEVO.Common.CS;
using System.ComponentModel;
using System.Linq;

namespace GALRIRIX.Economic.Objects.AccountTransactions
{
	public class UCAccountTransactionBase : PanelItem
	{
		/// <summary>
		/// Holds the concrete controls; a subclass creates them and assigns this group to
		/// ControlsInput.
		/// </summary>
		public class AccountTransactionListControls
		{
			public TextBox txtAmount;
			public TextBox txtNotes;
			public TextBox txtDateDocument;
			public TextBox txtSubcategory;
			public TextBox txtDoumentNumber;
			public TextBox txtDocumentType;
			public TextBox txtPayer;
			public TextBox txtDateTransaction;
			public TextBox txtBasePayment;
			public TextBox txtCategory;
			public TextBox txtDeptorAccount;
			public ComboBox cmbAccountTarget;
		}
		protected ValidationContext _validator;
		/// <summary>
		/// When true, txt_Changed leaves the base-payment text alone. It is set by clicking that
		/// box, or by DataLoad when the item already has a base payment.
		/// </summary>
		protected bool _is_edit_base_payment;
		protected AccountTransactionListControls ControlsInput;
		protected UCAccountTransactionBase()
		{
			Load += new EventHandler(UCAccountTransactionBase_Load);
			this.EnabledChanged += new EventHandler(UCAccountTransactionBase_EnabledChanged);
		}

		void UCAccountTransactionBase_EnabledChanged(object sender, EventArgs e)
		{
			InitUI();
		}

		/// <summary>
		/// Change and click handlers are wired only when ControlsInput is already set at Load time.
		/// </summary>
		void UCAccountTransactionBase_Load(object sender, EventArgs e)
		{
			if (this.ControlsInput != null)
			{
				ControlsInput.txtBasePayment.Click += new EventHandler(txtBasePayment_Click);
				ControlsInput.txtDoumentNumber.TextChanged += new EventHandler(txt_Changed);
				ControlsInput.txtDocumentType.TextChanged += new EventHandler(txt_Changed);
				ControlsInput.txtCategory.TextChanged += new EventHandler(txt_Changed);
			}
		}

		/// <summary>
		/// Items that are not IAccountTransaction are ignored.
		/// </summary>
		override public void DataLoad(IEconomicItem item)
		{
			if (item as IAccountTransaction != null)
			{
				this.DataLoad(item as IAccountTransaction);
			}
		}
		override public void DataSave(IEconomicItem item)
		{
			if (item as IAccountTransaction != null)
			{
				this.DataSave(item as IAccountTransaction);
			}
		}
		/// <summary>
		/// The flag is cleared first, so filling number, type and category fires txt_Changed and
		/// builds an automatic base payment. The later assignment of the item's own BasePayment
		/// then overwrites that text, even with an empty one.
		/// </summary>
		protected void DataLoad(IAccountTransaction item)
		{
			this._is_edit_base_payment = false;
			InitUI();
			ControlsInput.txtDateTransaction.Text = GetText(item.DateTransaction);
			ControlsInput.txtDateDocument.Text = GetText(item.DateDocument);
			ControlsInput.txtDoumentNumber.Text = GetText(item.DoumentNumber);
			ControlsInput.txtDocumentType.Text = GetText(item.DocumentType);
			ControlsInput.txtPayer.Text = GetText(item.Contact);
			// Shows the magnitude only: an amount of -150.5 is passed on as 150.5.
			ControlsInput.txtAmount.Text = GetText(Math.Abs(item.Amount));
			ControlsInput.txtNotes.Text = GetText(item.Note);
			ControlsInput.txtCategory.Text = GetText(item.Category);
			ControlsInput.txtSubcategory.Text = GetText(item.SubCategory);
			ControlsInput.txtBasePayment.Text = GetText(item.BasePayment);
			ControlsInput.txtDeptorAccount.Text = GetText(item.DeptorAccount);
			// The Tag keeps the debtor object itself so DataSave can return it unchanged; the text
			// is only for display.
			ControlsInput.txtDeptorAccount.Tag = (UIParameter)item.DeptorAccount;
			// The list is filled with the item's account offered first. The account is then
			// replaced by the matching combo instance, so DataLoad changes item.Account before
			// selecting it.
			FillAccounts(item.Account);
			item.Account = GetAccount(item.Account);
			SelectAccount(item.Account);
			this._is_edit_base_payment = !string.IsNullOrEmpty(item.BasePayment);
		}
		/// <summary>
		/// Resolves in order: null gives the first UIParameter in the combo; an item the combo
		/// contains is returned as is; otherwise a case-insensitive name match is tried, so "main"
		/// finds "Main"; failing both, the first UIParameter is returned, which is null for an
		/// empty list.
		/// </summary>
		protected UIParameter GetAccount(UIParameter account)
		{
			UIParameter account1 = (from object o in ControlsInput.cmbAccountTarget.Items
									where (o as UIParameter) != null
									select o as UIParameter).FirstOrDefault();
			if (account == null)
			{
				return account1;
			}
			else
			{
				if (ControlsInput.cmbAccountTarget.Items.Contains(account))
				{
					return account;
				}
				if (!string.IsNullOrEmpty(account.Name))
				{
					UIParameter result = (from object o in ControlsInput.cmbAccountTarget.Items
										  where (o as UIParameter) != null && (o as UIParameter).Name.ToLower() == account.Name.ToLower()
										  select o as UIParameter).FirstOrDefault();
					if (result != null)
					{
						return result;
					}
				}
				return account1;
			}
		}
		/// <summary>
		/// With a null account, the first entry is selected if the list has one.
		/// </summary>
		protected void SelectAccount(UIParameter account)
		{
			if (account == null)
			{
				SelectFirstAccount();
			}
			else
			{
				ControlsInput.cmbAccountTarget.SelectedItem = account;
			}
		}
		/// <summary>
		/// Account is overwritten only when the selection is a UIParameter; otherwise the item
		/// keeps its earlier account.
		/// </summary>
		protected void DataSave(IAccountTransaction item)
		{
			item.DateTransaction = ParseDate(ControlsInput.txtDateTransaction.Text);
			item.DateDocument = ParseDate(ControlsInput.txtDateDocument.Text);
			item.DoumentNumber = ControlsInput.txtDoumentNumber.Text;
			item.DocumentType = ControlsInput.txtDocumentType.Text;
			item.Contact = ControlsInput.txtPayer.Text;
			item.Amount = ParseDouble(ControlsInput.txtAmount.Text);
			item.Category = ControlsInput.txtCategory.Text;
			item.SubCategory = ControlsInput.txtSubcategory.Text;
			item.BasePayment = ControlsInput.txtBasePayment.Text;
			item.Note = ControlsInput.txtNotes.Text;
			item.DeptorAccount = ControlsInput.txtDeptorAccount.Tag;
			if (ControlsInput.cmbAccountTarget.SelectedItem is UIParameter)
				item.Account = (UIParameter)ControlsInput.cmbAccountTarget.SelectedItem;
		}

		private void SelectFirstAccount()
		{
			if (ControlsInput.cmbAccountTarget.Items.Count > 0)
			{
				ControlsInput.cmbAccountTarget.SelectedIndex = 0;
			}
		}


		/// <summary>
		/// Any click counts as a manual edit, even without typing, and turns off automatic
		/// base-payment text.
		/// </summary>
		void txtBasePayment_Click(object sender, EventArgs e)
		{
			_is_edit_base_payment = true;
		}


		#region init UI


		/// <summary>
		/// Each call makes a fresh ValidationContext, attaches the change handlers and runs one
		/// validation pass, so errors show before any edit.
		/// </summary>
		private void InitUI()
		{
			_validator = new ValidationContext();
			_validator.Initialize();

			ControlsInput.txtDateDocument.TextChanged += new EventHandler(ValidateControls);
			ControlsInput.txtDateTransaction.TextChanged += new EventHandler(ValidateControls);
			ControlsInput.txtAmount.TextChanged += new EventHandler(ValidateControls);

			ValidateControls(null, null);
		}

		/// <summary>
		/// Each control is marked valid first to clear its old mark, then checked. The two dates
		/// must be present and parse as dates, an account must be selected, and the amount must be
		/// present and a currency value from 0.01 up to double.MaxValue.
		/// </summary>
		public void ValidateControls(object sender, EventArgs e)
		{
			_validator.MarkValid(ControlsInput.txtDateDocument);
			_validator.ValidateRequired(ControlsInput.txtDateDocument);
			_validator.ValidateDate(ControlsInput.txtDateDocument);
			_validator.MarkValid(ControlsInput.txtDateTransaction);
			_validator.ValidateRequired(ControlsInput.txtDateTransaction);
			_validator.ValidateDate(ControlsInput.txtDateTransaction);
			_validator.MarkValid(ControlsInput.cmbAccountTarget);
			if (ControlsInput.cmbAccountTarget.SelectedItem == null)
			{
				_validator.MarkError(ControlsInput.cmbAccountTarget, "Нужно выбрать счет");
			}
			_validator.MarkValid(ControlsInput.txtAmount);
			_validator.ValidateRequired(ControlsInput.txtAmount);
			_validator.ValidateCurrency(ControlsInput.txtAmount, 0.01, double.MaxValue);
		}
		#endregion

		/// <summary>
		/// The given account is put at the top only when no listed account shares its non-empty
		/// Name and none shares its non-null Id. Example: given Name "X" with Id 5 and a listed "Y"
		/// with Id 5, it is not added. Adding it lets GetAccount find it through Contains.
		/// </summary>
		virtual protected void FillAccounts(UIParameter first_account)
		{
			ControlsInput.cmbAccountTarget.Items.Clear();
			var obAccounts = GetAccounts();
			if (first_account != null && obAccounts.FirstOrDefault(p => !string.IsNullOrEmpty(p.Name) && p.Name == first_account.Name) == null)
				if (obAccounts.FirstOrDefault(p => p.Id != null && p.Id == first_account.Id) == null)
					ControlsInput.cmbAccountTarget.Items.Add(first_account);
			foreach (var uiparmetr in obAccounts)
				ControlsInput.cmbAccountTarget.Items.Add(uiparmetr);
		}

		/// <summary>
		/// Default list of two accounts; subclasses override it to supply real ones.
		/// </summary>
		public virtual UIParameter[] GetAccounts()
		{
			return new[] {new UIParameter("Счет №1")
							 , new UIParameter("Счет №2")
						 };
		}

		virtual protected string GetPayment()
		{
			return "Контрагент";
		}
		virtual protected string GetCategory()
		{
			return "Категория";
		}
		virtual protected object GetDeptorAccount()
		{
			return "Банковский счет";
		}

		/// <summary>
		/// Rebuilds base payment from the current number, type and category unless a manual edit
		/// was flagged.
		/// </summary>
		private void txt_Changed(object sender, EventArgs e)
		{
			if (this._is_edit_base_payment)
				return;
			ControlsInput.txtBasePayment.Text = GetAutoBasingInfo(ControlsInput.txtDoumentNumber.Text
				, ControlsInput.txtDocumentType.Text
				, ControlsInput.txtCategory.Text);
		}

		/// <summary>
		/// Document number " 12 ", type "Invoice" and category "Rent" give "Invoice №12, Rent".
		/// Number and type are trimmed, but the category is appended untrimmed. A blank number
		/// leaves only the category. An empty type still adds a space before "№".
		/// </summary>
		protected string GetAutoBasingInfo(string docnum, string doctype, string category)
		{
			string text = "";
			if (docnum != null && docnum.Trim().Length > 0)
			{
				if (doctype != null)
					text += doctype.Trim() + " ";
				text += "№" + docnum.Trim();
			}
			if (category != null && category.Trim().Length > 0)
			{
				if (text != string.Empty)
					text += ", ";
				text += category;
			}
			return text;
		}
	}
}
