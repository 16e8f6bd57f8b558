using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using static OBVEVO.Data.InternalDS;

namespace GARTARO.Data.CS.Documents.AdvanceReport
{
    /// <summary>
    /// Asks for the advance report's date and which of the chosen expenses it takes (all are
    /// ticked at first). OK leaves them in _advanceDate and _rowList.
    /// </summary>
    public class FormAdvanceReport : Form
    {
        public List<AccountingSummaryRow> _rowList;
        public DateTime _advanceDate;

        private readonly List<AccountingSummaryRow> _rows;
        private readonly DateTimePicker _date;
        private readonly CheckedListBox _list;

        public FormAdvanceReport(List<AccountingSummaryRow> rows)
        {
            _rows = rows ?? new List<AccountingSummaryRow>();
            _rowList = _rows.ToList();
            _advanceDate = DateTime.Today;

            Text = "Авансовый отчет";
            ClientSize = new System.Drawing.Size(560, 320);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MinimizeBox = false;
            MaximizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;

            _date = new DateTimePicker { Dock = DockStyle.Top, Format = DateTimePickerFormat.Short, Value = _advanceDate };
            _list = new CheckedListBox { Dock = DockStyle.Fill, CheckOnClick = true };
            foreach (var row in _rows)
                _list.Items.Add(Describe(row), true);

            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 36, FlowDirection = FlowDirection.RightToLeft };
            var cancel = new Button { Text = "Отмена", DialogResult = DialogResult.Cancel };
            var ok = new Button { Text = "OK" };
            ok.Click += (s, e) => Accept();
            buttons.Controls.AddRange(new Control[] { cancel, ok });

            Controls.Add(_list);
            Controls.Add(_date);
            Controls.Add(buttons);
            AcceptButton = ok;
            CancelButton = cancel;
        }

        private void Accept()
        {
            _rowList = _list.CheckedIndices.Cast<int>().Select(i => _rows[i]).ToList();
            if (!_rowList.Any())
                return;
            _advanceDate = _date.Value.Date;
            DialogResult = DialogResult.OK;
        }

        /// <summary>The line of an expense in the list: its payer and amount.</summary>
        internal static string Describe(AccountingSummaryRow row)
        {
            var payer = row.IspayerNull() ? string.Empty : row.payer;
            var amount = row.IsamountNull() ? 0m : Math.Abs(row.amount);
            return $"{payer} {amount:N2}";
        }
    }
}
