/*
 * Lets the user pick two accounts of one debtor, one in the upper combo box and one for the rest
 * in the lower. On Load the debtor's account set is fetched, and each box is bound to its own
 * filtered list with a preselected entry. One SelectedIndexChanged handler, attached to both boxes
 * by the designer setters, copies each choice into the public fields makingDebtorAccount and
 * debtorAccountForRest. The caller reads these fields after the dialog closes with Yes (OK) or No
 * (Cancel).
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using App.Resources;
using CreditorRegistry;
using DataAccess;

namespace App.Storage
{
    [Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    [System.Runtime.InteropServices.ComVisible(true)]
    public partial class DebtorAccountForm : System.Windows.Forms.Form
    {
        private Guid _debtorId;
        /// <summary>
        /// Updated on each selection change of the upper box and null when nothing is selected.
        /// Neither field is reset on Cancel.
        /// </summary>
        public AccountSet.AccountEntry makingDebtorAccount;
        public AccountSet.AccountEntry debtorAccountForRest;
        private AccountSet _accountSet;

        public DebtorAccountForm(Guid debtorId)
        {

            // Load is hooked here, but the data is fetched only when the form loads, so _debtorId
            // set below is already in place by then.
            Load += DebtorAccountForm_Load;
            InitializeComponent();

            this._debtorId = debtorId;


        }
        private void DebtorAccountForm_Load(object sender, EventArgs e)
        {
            // Must run before comboBoxInit, because GetDataSource reads _accountSet.
            this._accountSet = EntryRepository.LoadFiltered(_debtorId);
            this.comboBoxInit(this.GetCmbMakingDebtorAccount());
            this.comboBoxInit(this.GetCmbDebtorAccountForRest());
        }

        private void comboBoxInit(System.Windows.Forms.ComboBox combobox)
        {

            combobox.DataSource = null;

            var source = this.GetDataSource(combobox);

            combobox.DataSource = source;

            // The upper box preselects the first account with StatusId 2. The lower box preselects
            // the first with StatusId 3 and falls back to the first with StatusId 1. With no match
            // the index stays -1 and nothing is selected.
            var selectedIndex = combobox == this.GetCmbMakingDebtorAccount() ? source.FindIndex((atm) =>
          atm.GetAccount().StatusId == 2) : source.FindIndex((atm) =>
          atm.GetAccount().StatusId == 3);

            if (selectedIndex == -1 && combobox != this.GetCmbMakingDebtorAccount())
                selectedIndex = source.FindIndex((atm) =>
            atm.GetAccount().StatusId == 1);
            // When this changes the index, the shared handler stores the selected account, or
            // null, in the matching public field.
            combobox.SelectedIndex = selectedIndex;

        }

        private List<AccountItem2> GetDataSource(System.Windows.Forms.ComboBox combobox)
        {
            var source = new List<AccountItem2>();

            // Both lists skip deleted and closed accounts, and the lower list also drops StatusId
            // 2. For example, open accounts with status 1, 2 and 3 all appear in the upper list,
            // but only 1 and 3 appear in the lower.
            var src = combobox == this.GetCmbMakingDebtorAccount()
                ? this._accountSet.Accounts.Where(x => !x.IsDeleted && !x.IsClosed)
                : this._accountSet.Accounts.Where(x => x.StatusId != 2 && !x.IsDeleted && !x.IsClosed);

            foreach (var debtor_money_account in src)
                source.Add(new AccountItem2(debtor_money_account));

            return source;
        }

        private void cmbMakingDebtorAccount_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // Both boxes share this handler, so the sender decides which public field is updated.
            if (sender == this.GetCmbMakingDebtorAccount())
                makingDebtorAccount = (this.GetCmbMakingDebtorAccount().SelectedItem != null) ? ((AccountItem2)this.GetCmbMakingDebtorAccount().SelectedItem).GetAccount() : null;
            else
                debtorAccountForRest = (this.GetCmbDebtorAccountForRest().SelectedItem != null) ? ((AccountItem2)this.GetCmbDebtorAccountForRest().SelectedItem).GetAccount() : null;
        }

        /// <summary>
        /// Wraps an account entry for the combo boxes, which show the text returned by ToString.
        /// </summary>
        private class AccountItem2
        {

            AccountSet.AccountEntry _obj;
            public AccountSet.AccountEntry GetAccount()
            {
                return this._obj;
            }

            public void SetAccount(AccountSet.AccountEntry value)
            {
                this._obj = value;
            }

            public AccountItem2(AccountSet.AccountEntry value)
            {
                this.SetAccount(value);

                if(this.GetAccount() != null && string.IsNullOrEmpty(this.GetAccount().BankName))
                {
                    // A missing bank name is filled from the first contact of the project's
                    // address record and written back onto the account entry itself. An empty
                    // contact list leaves the bank name as it is.
                    var contacts = AddressRepository.LoadByKey(this.GetAccount().Project, null, null).Contacts;
                    if (contacts.Any())
                        this.GetAccount().BankName = contacts[0].Name;
                }
            }

            public override string ToString()
            {
                if (this.GetAccount() == null)
                    return String.Format(StringTable.EmptyText());

                // A status-dependent suffix is appended to the base format, and the result is
                // filled with the bank name and account number as its two arguments.
                var format = StringTable.LocalText377();
                switch (this.GetAccount().StatusId)
                {
                    case 1L:
                        format += StringTable.StatusText1();
                        break;
                    case 2L:
                        format += StringTable.StatusText2();
                        break;
                    case 3L:
                        format += StringTable.StatusText3();
                        break;
                    default:
                        format += StringTable.StatusTextOther();
                        break;
                }
                return String.Format(format, this.GetAccount().BankName, this.GetAccount().AccountNumber);
            }

        }
    }

}
