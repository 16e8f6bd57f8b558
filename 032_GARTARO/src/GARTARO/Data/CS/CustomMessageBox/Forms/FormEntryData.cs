using System;
using System.Drawing;
using System.Windows.Forms;

namespace GARTARO.Data.CS.CustomMessageBox.Forms
{
    /// <summary>
    /// Asks for the date of the next court session of a procedure (DateTimeCourt; DateTime.MinValue
    /// until OK is pressed). The date cannot precede the procedure's start.
    /// </summary>
    public class FormEntryData : Form
    {
        private readonly DateTimePicker _datePicker = new DateTimePicker();

        public DateTime DateTimeCourt { get; private set; }

        public FormEntryData(DateTime procedureStart, Guid manProcId)
        {
            Text = "Дата судебного заседания";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = false;
            MaximizeBox = false;
            ShowInTaskbar = false;
            ClientSize = new Size(320, 90);

            _datePicker.Format = DateTimePickerFormat.Short;
            _datePicker.MinDate = procedureStart > DateTimePicker.MinimumDateTime ? procedureStart.Date : DateTimePicker.MinimumDateTime;
            _datePicker.Value = DateTime.Today < _datePicker.MinDate ? _datePicker.MinDate : DateTime.Today;
            _datePicker.Location = new Point(12, 12);
            _datePicker.Width = 296;

            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(128, 52), Size = new Size(86, 26) };
            var cancel = new Button { Text = "Отмена", DialogResult = DialogResult.Cancel, Location = new Point(222, 52), Size = new Size(86, 26) };
            ok.Click += (sender, e) => DateTimeCourt = _datePicker.Value.Date;
            AcceptButton = ok;
            CancelButton = cancel;
            Controls.Add(_datePicker);
            Controls.Add(ok);
            Controls.Add(cancel);
        }
    }
}
