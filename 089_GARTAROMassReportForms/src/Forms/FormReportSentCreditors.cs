using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using GARTARO.MassReport.Interfaces.ReportSentCreditors;

namespace GARTARO.MassReport.Forms.Forms
{
    /// <summary>
    /// Sends the reports to the creditors of their procedures by e-mail: shows the message of the
    /// first report and sends all of them through the controller; SendingErrors holds the errors
    /// of the run.
    /// </summary>
    public class FormReportSentCreditors : Form
    {
        private readonly IReportSentCreditorsController _controller;

        public string SendingErrors { get; private set; } = string.Empty;

        public FormReportSentCreditors(IReportSentCreditorsController controller)
        {
            _controller = controller;
            Text = "Отправка отчетов АУ кредиторам по e-mail";
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(520, 330);

            var content = controller.GetContentByReportIndex(0);
            var subject = new TextBox { Text = content?.MessageSubject, ReadOnly = true, Location = new Point(10, 30), Width = 500 };
            var body = new TextBox { Text = content?.MessageText, ReadOnly = true, Multiline = true, ScrollBars = ScrollBars.Vertical, Location = new Point(10, 60), Size = new Size(500, 225) };
            var send = new Button { Text = "Отправить все", Location = new Point(300, 295), Width = 120 };
            var close = new Button { Text = "Закрыть", Location = new Point(430, 295), DialogResult = DialogResult.Cancel };
            send.Click += (s, e) => SendAll();
            Controls.AddRange(new Control[] { new Label { Text = content?.ProcedureName, Location = new Point(10, 8), AutoSize = true }, subject, body, send, close });
            CancelButton = close;
        }

        private void SendAll()
        {
            if (!_controller.GetSupportIsActive())
            {
                _controller.ShowInactiveSupportWarning(this);
                return;
            }
            var withoutEmail = _controller.GetManagersWithoutEmail(0);
            if (withoutEmail.Any())
            {
                _controller.ShowMessage("Не указан e-mail арбитражного управляющего: " + string.Join(", ", withoutEmail), true, this);
                return;
            }
            var invalidEmails = _controller.GetCreditorsWithInvalidEmailMessage(0);
            if (!string.IsNullOrEmpty(invalidEmails) && !_controller.AlertYesNo(invalidEmails, this))
                return;

            _controller.ProgressFormStart(true, this);
            try
            {
                _controller.SentAllReportsToCreditors(0);
            }
            finally
            {
                _controller.ProgressFormClose();
                SendingErrors = _controller.GetErrorsLogs();
            }
            DialogResult = DialogResult.OK;
        }
    }
}
