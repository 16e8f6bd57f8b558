using System;
using System.Windows.Forms;
using GALRIRIX.Economic.Objects.Massa;

namespace GALRIRIX.Economic.Objects.AccountTransactions
{
    /// <summary>
    /// Editor panel of an income (the twin of UCOutcome): the fields of the shared transaction
    /// logic, with the payer, the category and the bank account chosen through GetPayment,
    /// GetCategory and GetDeptorAccount, which the program overrides.
    /// </summary>
    public class UCIncome : UCAccountTransactionBase
    {
        public override Type CurrentType => typeof(Income);

        public UCIncome()
        {
            ControlsInput = new AccountTransactionListControls();
            ControlsInput.txtDateDocument = PanelRows.AddText(this, "Дата документа:", 100);
            ControlsInput.txtDoumentNumber = PanelRows.AddText(this, "Номер документа:", 100);
            ControlsInput.txtDocumentType = PanelRows.AddText(this, "Тип документа:");
            ControlsInput.txtPayer = PanelRows.AddChoice(this, "Плательщик:", (sender, e) => ControlsInput.txtPayer.Text = GetPayment());
            ControlsInput.txtDateTransaction = PanelRows.AddText(this, "Дата платежа:", 100);
            ControlsInput.cmbAccountTarget = PanelRows.AddCombo(this, "На счет:");
            ControlsInput.txtAmount = PanelRows.AddText(this, "Сумма:", 150);
            ControlsInput.txtCategory = PanelRows.AddChoice(this, "Категория дохода:", (sender, e) => ControlsInput.txtCategory.Text = GetCategory());
            ControlsInput.txtSubcategory = PanelRows.AddText(this, "Подкатегория дохода:");
            ControlsInput.txtDeptorAccount = PanelRows.AddChoice(this, "Банковский счет:", (sender, e) => ChooseDeptorAccount());
            ControlsInput.txtBasePayment = PanelRows.AddText(this, "Основание платежа:");
            ControlsInput.txtNotes = PanelRows.AddText(this, "Примечание:");
        }

        private void ChooseDeptorAccount()
        {
            // The chosen account stays in Tag; its text is only shown.
            object account = GetDeptorAccount();
            ControlsInput.txtDeptorAccount.Tag = account;
            ControlsInput.txtDeptorAccount.Text = account == null ? string.Empty : account.ToString();
        }
    }
}
