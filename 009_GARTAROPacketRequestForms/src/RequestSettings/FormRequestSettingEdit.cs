using System;
using System.Drawing;
using System.Windows.Forms;

namespace GARTARO.PacketRequest.Forms.RequestSettings
{
    /// <summary>
    /// Edits the reply period of one kind of request: the request's name and the number of calendar
    /// days to wait for the answer. OK keeps the number in CalendarDays.
    /// </summary>
    public class FormRequestSettingEdit : Form
    {
        private readonly NumericUpDown _days = new NumericUpDown { Location = new Point(12, 40), Width = 100, Minimum = 0, Maximum = short.MaxValue };

        public short CalendarDays => (short)_days.Value;

        public FormRequestSettingEdit(string documentName, short calendarDays)
        {
            Text = "Срок ожидания ответа";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = MaximizeBox = ShowInTaskbar = false;
            ClientSize = new Size(360, 110);
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(190, 75) };
            var cancel = new Button { Text = "Отмена", DialogResult = DialogResult.Cancel, Location = new Point(272, 75) };
            Controls.Add(new Label { Text = documentName, Location = new Point(12, 12), AutoSize = true });
            Controls.Add(new Label { Text = "календарных дней", Location = new Point(118, 42), AutoSize = true });
            Controls.Add(_days);
            Controls.Add(ok);
            Controls.Add(cancel);
            AcceptButton = ok;
            CancelButton = cancel;
            _days.Value = Math.Max((short)0, calendarDays);
        }
    }
}
