using System;
using System.Drawing;
using System.Windows.Forms;

namespace GARTARO.Data.CS.BankruptcyEstate.ReasonForObjectExclusion
{
    /// <summary>
    /// Edits the reason an object of the procedure is excluded from the bankruptcy estate. It starts
    /// with the reason given; after OK, ReasonForExclusion holds the edited text (empty when cleared).
    /// </summary>
    public class FormReasonForObjectExclusion : Form
    {
        private readonly TextBox _reason = new TextBox();

        public string ReasonForExclusion { get; private set; }

        public FormReasonForObjectExclusion(string reason, Guid manProcId)
        {
            ReasonForExclusion = reason ?? string.Empty;
            Text = "Основание";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = false;
            MaximizeBox = false;
            ShowInTaskbar = false;
            ClientSize = new Size(420, 190);

            _reason.Multiline = true;
            _reason.ScrollBars = ScrollBars.Vertical;
            _reason.Location = new Point(12, 12);
            _reason.Size = new Size(396, 128);
            _reason.Text = ReasonForExclusion;

            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(228, 152), Size = new Size(86, 26) };
            var cancel = new Button { Text = "Отмена", DialogResult = DialogResult.Cancel, Location = new Point(322, 152), Size = new Size(86, 26) };
            ok.Click += (sender, e) => ReasonForExclusion = _reason.Text.Trim();
            CancelButton = cancel;
            Controls.Add(_reason);
            Controls.Add(ok);
            Controls.Add(cancel);
        }
    }
}
