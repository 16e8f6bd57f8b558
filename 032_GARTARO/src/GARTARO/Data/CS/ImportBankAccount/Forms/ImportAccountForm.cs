using System.Windows.Forms;

namespace GARTARO.Data.CS.ImportBankAccount.Forms
{
    /// <summary>
    /// Asks the user to copy the table of accounts to the clipboard before the accounts tab reads it (OK), and
    /// names the columns it must hold.
    /// </summary>
    public class ImportAccountForm : Form
    {
        public ImportAccountForm()
        {
            Text = "Импорт банковских счетов";
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = false;
            MaximizeBox = false;
            ShowInTaskbar = false;
            Width = 520;
            Height = 300;
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, AutoSize = true, Padding = new Padding(8) };
            var cancel = new Button { Text = "Отмена", DialogResult = DialogResult.Cancel, AutoSize = true };
            var import = new Button { Text = "Импортировать", DialogResult = DialogResult.OK, AutoSize = true };
            buttons.Controls.Add(cancel);
            buttons.Controls.Add(import);
            Controls.Add(new Label
            {
                Dock = DockStyle.Fill,
                Padding = new Padding(12),
                Text = "Скопируйте в буфер обмена строки таблицы со счетами и нажмите «Импортировать».\r\n\r\n" +
                    "Колонки таблицы (именно в таком порядке): наименование банка, номер счета (вклада), дата открытия, " +
                    "дата закрытия (ДД.ММ.ГГГГ), вид счета, состояние счета (открыт, закрыт, заблокирован, в ликвидированном банке)."
            });
            Controls.Add(buttons);
            AcceptButton = import;
            CancelButton = cancel;
        }
    }
}
