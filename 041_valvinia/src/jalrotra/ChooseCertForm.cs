using jalrotra.ext;
using System.Linq;
using System.Windows.Forms;

namespace jalrotra
{
    /// <summary>
    /// Dialog to choose the signing certificate from the user's store: valid GOST certificates
    /// first; with an INN given, only the certificates issued to it.
    /// </summary>
    public class ChooseCertForm : Form
    {
        private readonly ListView _list = new ListView { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true, MultiSelect = false };

        public ChooseCertForm(string inn = null)
        {
            Text = "Выбор сертификата для подписи";
            Width = 800;
            Height = 400;
            StartPosition = FormStartPosition.CenterParent;
            foreach (var column in new[] { "Владелец", "ИНН", "Издатель", "Алгоритм", "Ключ", "Действует до" })
                _list.Columns.Add(column, 130);
            foreach (var c in certificates.GetCertificatesList().Where(c => string.IsNullOrEmpty(inn) || c.Inn == inn))
                _list.Items.Add(new ListViewItem(new[] { c.Name, c.Inn, c.Issue, c.Gost, c.Key, c.DateDayTill }) { Tag = c, ForeColor = c.IsBad ? System.Drawing.Color.Gray : System.Drawing.SystemColors.WindowText });
            _list.DoubleClick += (s, e) => Choose();

            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 36 };
            var cancel = new Button { Text = "Отмена", DialogResult = DialogResult.Cancel };
            var ok = new Button { Text = "Выбрать" };
            ok.Click += (s, e) => Choose();
            buttons.Controls.AddRange(new Control[] { cancel, ok });
            Controls.Add(_list);
            Controls.Add(buttons);
            CancelButton = cancel;
        }

        private void Choose()
        {
            if (_list.SelectedItems.Count == 0 || ((CertSelect)_list.SelectedItems[0].Tag).IsBad)
                return;
            DialogResult = DialogResult.OK;
        }

        public string choosed_certificate_thumbprint()
        {
            return _list.SelectedItems.Count == 0 ? "" : ((CertSelect)_list.SelectedItems[0].Tag).Thumbprint;
        }
    }
}
