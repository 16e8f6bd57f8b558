using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using OBVEVO.Domain.MassReport.Settings;

namespace GARTARO.MassReport.Forms.Forms
{
    /// <summary>
    /// Splits the mass generation of reports into parts of FromCount reports each and lets the user
    /// pick the parts (numbered from 1) to generate; Model holds the choice after OK.
    /// </summary>
    public class FormSplitGenerationSettings : Form
    {
        private readonly int _reportCount;
        private readonly NumericUpDown _fromCount = new NumericUpDown { Minimum = 1, Location = new Point(220, 10), Width = 80 };
        private readonly CheckedListBox _parts = new CheckedListBox { CheckOnClick = true, Location = new Point(10, 40), Size = new Size(290, 150) };

        public SplitGenerationModel Model { get; private set; }

        public FormSplitGenerationSettings(int reportCount)
        {
            _reportCount = Math.Max(reportCount, 1);
            Text = "Генерация отчетов частями";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = MaximizeBox = ShowInTaskbar = false;
            ClientSize = new Size(310, 235);

            var defaults = new SplitGenerationModel { ProcedureCount = reportCount };
            _fromCount.Maximum = _reportCount;
            _fromCount.Value = Math.Min(defaults.FromCount, _reportCount);
            _fromCount.ValueChanged += (s, e) => FillParts(new[] { 1 });
            FillParts(defaults.SelectedNumbers);

            var ok = new Button { Text = "OK", Location = new Point(140, 200), DialogResult = DialogResult.OK };
            var cancel = new Button { Text = "Отмена", Location = new Point(225, 200), DialogResult = DialogResult.Cancel };
            ok.Click += (s, e) => Model = new SplitGenerationModel
            {
                ProcedureCount = reportCount,
                FromCount = (int)_fromCount.Value,
                SelectedNumbers = _parts.CheckedIndices.Cast<int>().Select(i => i + 1).ToArray()
            };
            Controls.AddRange(new Control[] { new Label { Text = "Отчетов в одной части:", Location = new Point(10, 12), AutoSize = true }, _fromCount, _parts, ok, cancel });
            AcceptButton = ok;
            CancelButton = cancel;
        }

        private void FillParts(int[] selected)
        {
            var size = (int)_fromCount.Value;
            _parts.Items.Clear();
            for (var first = 1; first <= _reportCount; first += size)
            {
                var number = _parts.Items.Count + 1;
                _parts.Items.Add(string.Format("{0}: отчеты {1}–{2}", number, first, Math.Min(first + size - 1, _reportCount)), selected.Contains(number));
            }
        }
    }
}
