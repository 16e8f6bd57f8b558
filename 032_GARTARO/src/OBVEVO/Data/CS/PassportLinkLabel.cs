/*
 * A WinForms link label that shows a passport as text and, when clicked, opens
 * PassportDocumentForm as a modal dialog to edit it. On click, the label copies its own settings
 * into a SettingsPassportDocumentForm. It forwards the form's scan-link clicks to its own
 * subscribers and keeps the scan-link values those event args carry. After the dialog closes it
 * takes the form's passport, whatever the dialog result. Token must be set before the label is
 * clicked.
 */
using GARTARO.Data.CS.PassportDocument.Forms;
using OBVEVO.Domain.PassportDocument;
using System;
using System.Windows.Forms;

namespace OBVEVO.Data.CS
{
    public class PassportLinkLabel: LinkLabel
    {
        private PassportInfo _passport = new PassportInfo();

        public event Action PassportSavedByForm;

        public PassportInfo Passport
        {
            get { return _passport; }
            // Every assignment refreshes the label text. If the passport's string form is empty, a
            // prompt inviting the user to click and enter data is shown instead.
            set
            {
                _passport = value;
                var passportStr = _passport.ToString();
                if (string.IsNullOrEmpty(passportStr))
                {
                    Text = "Кликните, чтобы указать данные";
                    return;
                }
                Text = passportStr;
            }
        }

        public string Token { get; set; }

        public bool IsShortMode { get; set; }

        public bool SupportIsActive { get; set; }

        public bool ShowFormPassportScanLink { get; set; }

        public string FormPassportScanLinkText { get; set; }

        public event EventHandler<PassportScanLinkClickedEventArgs> FormPassportScanLinkClicked;


        private void PassportForm_PassportScanLinkClicked(object sender, PassportScanLinkClickedEventArgs e)
        {
            // Only events raised by the passport form are forwarded.
            if (!(sender is PassportDocumentForm))
            {
                return;
            }

            FormPassportScanLinkClicked?.Invoke(this, e);

            // Storing these values here means the next opening of the form is built with them.
            ShowFormPassportScanLink = e.ShowFormPassportScanLink;
            FormPassportScanLinkText = e.FormPassportScanLinkText;
        }

        protected override void OnClick(EventArgs e)
        {
            if (string.IsNullOrEmpty(Token))
            {
                // The check runs before base.OnClick, so Click subscribers do not run when Token
                // is empty.
                throw new ArgumentException("Поле Token не может быть пустым!");
            }
            base.OnClick(e);
            var settings = new SettingsPassportDocumentForm
            {
                IsShortMode = IsShortMode,
                SupportIsActive = SupportIsActive,
                Token = Token,
                Passport = Passport,
                ShowFormPassportScanLink = ShowFormPassportScanLink,
                FormPassportScanLinkText = FormPassportScanLinkText
            };
            using (var form = new PassportDocumentForm(settings))
            {
                var parentForm = TopLevelControl as Form;
                form.PassportScanLinkClicked += PassportForm_PassportScanLinkClicked;
                // PassportSavedByForm is raised only when the dialog closes with OK.
                if (form.ShowDialog(parentForm) == DialogResult.OK)
                {
                    PassportSavedByForm?.Invoke();
                }
                // This runs even after Cancel, and the setter redraws the text from whatever
                // passport the form returns.
                Passport = form.PassportInfo;
            }
        }

        protected override void Dispose(bool disposing)
        {
            // Drops all subscribers to the forwarded scan-link event.
            FormPassportScanLinkClicked = null;
            base.Dispose(disposing);
        }
    }
}
