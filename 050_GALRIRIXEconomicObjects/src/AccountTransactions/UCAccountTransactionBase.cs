/*
 * Base editor panel that moves an IAccountTransaction in and out of text boxes and an account
 * combo box, which a subclass supplies through ControlsInput. DataLoad fills the controls,
 * rebuilds the account list through FillAccounts and GetAccounts, and selects the matching entry.
 * DataSave parses the controls back into the item. A validation context is rebuilt on each load
 * and each Enabled change, and it rechecks on every edit of the dates or amount. The base-payment
 * text is composed automatically from document number, type and category until the user clicks
 * that box or a loaded item already has one.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects.AccountTransactions;
using OBVEVO.Common.CS;


namespace GALRIRIX.Economic.Objects.AccountTransactions
{
	public class UCAccountTransactionBase: PanelItem
	{
		#region IEconomicItemViewer Members
		/// <summary>
		/// установить объект для просмотра/редактирования
		/// </summary>
		/// <param name="item"></param>
		public override void DataLoad(IEconomicItem item)
		{
			// Items that are not account transactions are ignored without any error.
			if(item is IAccountTransaction)
				DataLoad(item as IAccountTransaction);
		}

		/// <summary>
		/// сохранить объект для просмотра/редактирования
		/// </summary>
		/// <param name="item"></param>
		public override void DataSave(IEconomicItem item)
		{
			if(item is IAccountTransaction)
				DataSave(item as IAccountTransaction);
		}
		#endregion

		#region DataLoad/Save

		/// <summary>
		/// установить объект для просмотра/редактирования
		/// </summary>
		/// <param name="item"></param>
		protected void DataLoad(IAccountTransaction item)
		{
			// This flag is cleared before the controls are filled, so auto-composition may run
			// while fields change. It is set again at the end from the loaded BasePayment.
			_is_edit_base_payment= false;
			InitValidator();

      ControlsInput.txtDateTransaction.Text= GetText(item.DateTransaction);
      ControlsInput.txtDateDocument.Text= GetText( item.DateDocument);

      ControlsInput.txtDoumentNumber.Text= GetText( item.DoumentNumber);
      ControlsInput.txtDocumentType.Text= GetText( item.DocumentType);

      ControlsInput.txtPayer.Text= GetText( item.Contact);
      // The amount is shown as an absolute value, so a stored -150 displays as 150 and the sign is
      // not kept when the form is saved.
      ControlsInput.txtAmount.Text= GetText( Math.Abs(item.Amount));
      ControlsInput.txtNotes.Text= GetText( item.Note);
      ControlsInput.txtCategory.Text= GetText( item.Category);
      ControlsInput.txtSubcategory.Text= GetText( item.SubCategory);
      // This assignment comes after number, type and category on purpose: their TextChanged
      // handlers rewrite this box, and setting it last keeps the stored basis.
      ControlsInput.txtBasePayment.Text= GetText( item.BasePayment);
      ControlsInput.txtDeptorAccount.Text= GetText( item.DeptorAccount);
      // Tag keeps the original object so DataSave can write it back unchanged, whatever the box's
      // text shows.
      ControlsInput.txtDeptorAccount.Tag = (GALRIRIX.Economic.Import.UIParameter)item.DeptorAccount;

			// The list is built before GetAccount so that the stored account can be mapped onto
			// one of its entries. The item's Account is then overwritten with that entry.
			FillAccounts(item.Account);  //заполнение счетов
			item.Account= GetAccount(item.Account);
			
			SelectAccount(item.Account);
			
			// A loaded non-empty basis is treated as user-edited, so later edits of number, type
			// or category no longer replace it.
			_is_edit_base_payment=! string.IsNullOrEmpty(item.BasePayment) ;
		}

		/// <summary>
		/// Счет по отношению к внешним ссылающимся объектам
		/// </summary>
		/// <param name="account"></param>
		protected UIParameter GetAccount(UIParameter account)
		{
		  // Resolution order: null gives the first list item. An item already in the list (by
		  // Contains) is kept. Otherwise an entry with the same name ignoring case is used, so
		  // "счет №1" finds "Счет №1". Otherwise the first item is used, which is null for an
		  // empty list.
		  UIParameter forLoad= account;
		  UIParameter def_account=  System.Linq.Enumerable.OfType<UIParameter>(ControlsInput.cmbAccountTarget.Items).FirstOrDefault();

		  if(forLoad == null) return def_account;

		  if( ControlsInput.cmbAccountTarget.Items.Contains(forLoad))
		    return forLoad;
		  
		  if(!string.IsNullOrEmpty(forLoad.Name))
		  {
		    // Entry names are lowercased without a null check, so every list entry needs a name
		    // here.
		    UIParameter n=  System.Linq.Enumerable.OfType<UIParameter>(ControlsInput.cmbAccountTarget.Items)
		      .FirstOrDefault(x=>x.Name.ToLower()== forLoad.Name.ToLower());
		    
		    if(n!= null) return n;
		  }
		  return def_account;
		}

		/// <summary>
		/// Null selects the first entry when the list has any. Otherwise the given object becomes
		/// the combo box's SelectedItem.
		/// </summary>
		protected void SelectAccount(UIParameter account)
		{
			if(account== null)
				SelectFirstIfAny();
			else
				ControlsInput.cmbAccountTarget.SelectedItem= account;
		}


		/// <summary>
		/// сохранить объект для просмотра/редактирования
		/// </summary>
		/// <param name="item"></param>
		protected void DataSave(IAccountTransaction item)
		{
      // DataSave does not consult _validator, so any validity check must happen before it is
      // called.
      item.DateTransaction= ParseDate( ControlsInput.txtDateTransaction.Text);
      item.DateDocument= ParseDate( ControlsInput.txtDateDocument.Text);

      item.DoumentNumber= ControlsInput.txtDoumentNumber.Text;
      item.DocumentType= ControlsInput.txtDocumentType.Text;

      item.Contact= ControlsInput.txtPayer.Text;
      item.Amount= ParseDouble( ControlsInput.txtAmount.Text);
      item.Category= ControlsInput.txtCategory.Text;
      item.SubCategory= ControlsInput.txtSubcategory.Text;
      item.BasePayment= ControlsInput.txtBasePayment.Text;
      item.Note= ControlsInput.txtNotes.Text;
      // The Tag set on load is written back, so the debtor account object passes through
      // unchanged.
      item.DeptorAccount= ControlsInput.txtDeptorAccount.Tag;
      
			// When nothing is selected, the item keeps its previous Account.
			if(ControlsInput.cmbAccountTarget.SelectedItem is UIParameter)
				item.Account= (UIParameter)ControlsInput.cmbAccountTarget.SelectedItem;
		}

		void SelectFirstIfAny()
		{
			if(ControlsInput.cmbAccountTarget.Items.Count>0)
				ControlsInput.cmbAccountTarget.SelectedIndex=0;
		}
		#endregion
		/// <summary>
		/// Once this is true, the basis text belongs to the user and UpdateBasing leaves
		/// txtBasePayment alone.
		/// </summary>
		protected bool _is_edit_base_payment;

		#region Validation
		/// <summary>
		/// Replaced by every InitValidator call. It stays null until the first load or Enabled
		/// change.
		/// </summary>
		protected OBVEVO.Common.CS.ValidationContext _validator= null;

		void InitValidator()
		{
			_validator= new OBVEVO.Common.CS.ValidationContext();
			_validator.Initialize();

			ControlsInput.txtDateDocument.TextChanged+= new EventHandler(ValidateControls);
			ControlsInput.txtDateTransaction.TextChanged+= new EventHandler(ValidateControls);
			ControlsInput.txtAmount.TextChanged+= new EventHandler(ValidateControls);

			// Runs once with no sender, so the marks reflect the freshly loaded values before any
			// edit.
			ValidateControls(null,null);
		}

		/// <summary>
		/// Each control is first marked valid and then rechecked, so marks from the previous run
		/// are cleared. The amount is checked against the range 0.01 to double.MaxValue.
		/// </summary>
		public void ValidateControls(object sender, EventArgs e)
		{


			// validate dateDocument
			_validator.MarkValid(ControlsInput.txtDateDocument);
			_validator.ValidateRequired(ControlsInput.txtDateDocument);
			_validator.ValidateDate(ControlsInput.txtDateDocument);
			
			
			// validate dateTransaction
			_validator.MarkValid(ControlsInput.txtDateTransaction);
			_validator.ValidateRequired(ControlsInput.txtDateTransaction);
			_validator.ValidateDate(ControlsInput.txtDateTransaction);
			
			// validate account
			_validator.MarkValid(ControlsInput.cmbAccountTarget);
			// The account is checked only by whether something is selected. An empty list always
			// produces this error.
			if(ControlsInput.cmbAccountTarget.SelectedItem == null)
				  _validator.MarkError(ControlsInput.cmbAccountTarget, "Нужно выбрать счет");

			// validate amount

			_validator.MarkValid(ControlsInput.txtAmount);
			_validator.ValidateRequired(ControlsInput.txtAmount);
			_validator.ValidateCurrency(ControlsInput.txtAmount, 0.01, double.MaxValue);
		}

	
		#endregion

		#region Helper classes

	
    /// <summary>
    /// Holds the controls a subclass creates; the base class reaches the form only through these
    /// references.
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


    /// <summary>
    /// The subclass must assign this. InitControlsFirstTime skips wiring when it is null, but the
    /// load, save and validation methods use it directly.
    /// </summary>
    protected AccountTransactionListControls ControlsInput;

		private void MarkBasePaymentEdited(object sender, System.EventArgs e)
		{
			_is_edit_base_payment= true;
		}
		#endregion
		#region Initialization
		/// <summary>
		/// Конструктор
		/// </summary>
    protected UCAccountTransactionBase()
		{
			// Control events are hooked on Load, and the validator is rebuilt every time Enabled
			// changes.
			this.Load+= new EventHandler(InitControlsFirstTime);
			this.EnabledChanged+= new EventHandler(InitControlsOnEnabled);
		}

		private void InitControlsOnEnabled(object sender, System.EventArgs e)
		{
			InitValidator();
		}
	
		private void InitControlsFirstTime(object sender, System.EventArgs e)
		{
      if( ControlsInput != null)
      {
        // Clicking the basis box, not typing in it, marks it user-edited and stops
        // auto-composition.
        this.ControlsInput.txtBasePayment.Click+= new System.EventHandler(this.MarkBasePaymentEdited);
        ControlsInput.txtDoumentNumber.TextChanged+= new EventHandler(this.UpdateBasing);
        ControlsInput.txtDocumentType.TextChanged+= new EventHandler(this.UpdateBasing);
        ControlsInput.txtCategory.TextChanged+= new EventHandler(this.UpdateBasing);
      }
		}
		#endregion

		/// <summary>
		/// Заполнить комбо-бокс первого счета
		/// </summary>
    protected virtual void FillAccounts(UIParameter first_account)
		{
		  // The list is cleared and rebuilt. A stored account that matches no entry from
		  // GetAccounts by name or by Id is inserted first so the loaded value stays selectable.
		  // For example, a stored "Счет №3" with the default accounts gives three entries, with
		  // "Счет №3" first.
		  ControlsInput.cmbAccountTarget.Items.Clear();
      var accounts= this.GetAccounts();

      if( first_account!= null )
        if( System.Linq.Enumerable.FirstOrDefault(accounts,x=>!string.IsNullOrEmpty(x.Name) && x.Name== first_account.Name) == null 
          &&
            System.Linq.Enumerable.FirstOrDefault(accounts,x=>x.Id!=null && x.Id== first_account.Id) == null)
          ControlsInput.cmbAccountTarget.Items.Add(first_account);

      foreach( var acc in accounts)
        ControlsInput.cmbAccountTarget.Items.Add(acc);
		}
		
		/// <summary>
		/// Default list of two named accounts; subclasses override it to supply their own.
		/// </summary>
		public virtual UIParameter[] GetAccounts()
		{
		  return new UIParameter[]{new UIParameter("Счет №1"),new UIParameter("Счет №2")};
		}


		/// <summary>
		/// Default placeholder text for subclasses to override; nothing in this class calls it.
		/// </summary>
		protected virtual string GetPayment()
		{
			return "Контрагент";
		}

		/// <summary>
		/// Default placeholder text for subclasses to override; nothing in this class calls it.
		/// </summary>
		protected virtual string GetCategory()
		{
			return "Категория";
		}

		/// <summary>
		/// Default placeholder value for subclasses to override; nothing in this class calls it.
		/// </summary>
		protected virtual object GetDeptorAccount()
		{
			return "Банковский счет";
		}

		#region BasePayment
		private void UpdateBasing(object sender, EventArgs e)
		{
			if(_is_edit_base_payment)	return;

			ControlsInput.txtBasePayment.Text= GetAutoBasingInfo(ControlsInput.txtDoumentNumber.Text, ControlsInput.txtDocumentType.Text, ControlsInput.txtCategory.Text);
		}

		/// <summary>
		/// Builds "&lt;type&gt; №&lt;number&gt;, &lt;category&gt;". For example, number " 12 ",
		/// type "Счет" and category "Аренда" give "Счет №12, Аренда". With a blank number the type
		/// is dropped and only the category remains. An empty but non-null type still adds its
		/// space, giving " №12". The category is appended untrimmed.
		/// </summary>
		protected string GetAutoBasingInfo(string docnum, string doctype, string category)
		{
			string txtReceiverBase="";
			if(docnum!=null && docnum.Trim().Length > 0)
			{
				if(doctype!=null)
					txtReceiverBase+= doctype.Trim() + " "; 
				
				txtReceiverBase+= "№" + docnum.Trim();				
			}
			if( category != null && category.Trim().Length > 0)
			{
				if(txtReceiverBase != string.Empty)
					txtReceiverBase+= ", ";
				txtReceiverBase += category;
				
			}
			return txtReceiverBase;
		}

    #endregion
	}
}
