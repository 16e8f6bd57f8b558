using System;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using GARTARO.Data.CS.Debtor.Model;
using OBVEVO.Data;

namespace GARTARO.Data.CS.ImportBankAccount.Forms
{
    /// <summary>
    /// Tells the user what the check of the pasted accounts found (banks not found, close dates missing, accounts
    /// the debtor has already, how many are ready) and asks whether to import the accounts that are ready.
    /// FormInfo gives the data back with the banks as they stand.
    /// </summary>
    public class InvalidAccountsDataForm : Form
    {
        public InvalidateAccountsData FormInfo { get; }

        public InvalidAccountsDataForm(InvalidateAccountsData data)
        {
            FormInfo = data;
            Text = "Импорт банковских счетов";
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = false;
            MaximizeBox = false;
            ShowInTaskbar = false;
            Width = 560;
            Height = 400;
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, AutoSize = true, Padding = new Padding(8) };
            var cancel = new Button { Text = "Отмена", DialogResult = DialogResult.Cancel, AutoSize = true };
            var import = new Button { Text = "Импортировать", DialogResult = DialogResult.OK, AutoSize = true, Enabled = data.SuccessCount > 0 };
            buttons.Controls.Add(cancel);
            buttons.Controls.Add(import);
            Controls.Add(new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Vertical, Dock = DockStyle.Fill, Text = Describe(data) });
            Controls.Add(buttons);
            AcceptButton = import;
            CancelButton = cancel;
        }

        /// <summary>The dialog opened when some accounts stand among the debtor's already; it shows the same.</summary>
        public InvalidAccountsDataForm(InvalidateAccountsData data, string licenseId, DateTime maxSupportDate, IDebtorAccountBridge debtorAccountBridge,
            DeptorAccountDS deptorAccountDS, Guid manProcId, Guid debtorId, Guid userId)
            : this(data)
        {
        }

        private static string Describe(InvalidateAccountsData data)
        {
            var text = new StringBuilder();
            text.AppendLine($"Готовы к импорту счетов: {data.SuccessCount}.");
            foreach (NotFoundBankNameInfo bank in data.NotFoundBanks)
            {
                text.AppendLine($"Банк «{bank.ImportBankName}» не найден (строки {bank.LineNumber}): счета этого банка не будут импортированы.");
            }
            if (data.AccountsWithMissingCloseDate.Any())
            {
                text.AppendLine("Не указана дата закрытия (строки " + string.Join(", ", data.AccountsWithMissingCloseDate.Select(account => account.LineNumber)) + ").");
            }
            if (data.AddedEarlyAccounts.Any())
            {
                text.AppendLine("Счета уже добавлены ранее: " + string.Join(", ", data.AddedEarlyAccounts.Select(account => account.BankAccountNumber)) + ".");
            }
            return text.ToString();
        }
    }
}
