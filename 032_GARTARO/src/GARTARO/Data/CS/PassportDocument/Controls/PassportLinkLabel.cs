/*
 * A link label that shows a passport's text and, when clicked, opens a modal PassportDocumentForm
 * with the current passport, Token and mode flags, raising PassportSavedByForm when the form
 * closes with OK.
 */
using GARTARO.Data.CS.PassportDocument.Forms;
using OBVEVO.Domain.PassportDocument;
using OBVEVO.WebForms.PassportDocument;
using System;
using System.Windows.Forms;

namespace GARTARO.Data.CS.PassportDocument.Controls
{
    public class PassportLinkLabel : LinkLabel
    {
        private PassportInfo _passport = new PassportInfo();

        private bool supportIsActive;

        public event Action PassportSavedByForm;

        public PassportInfo Passport
        {
            get { return _passport; }
            set 
            {
                _passport = value;
                var passportStr = _passport.ToString();
                // An empty string from the passport shows a prompt to click instead, so the label
                // never renders blank.
                Text = string.IsNullOrEmpty(passportStr) ? "Кликните, чтобы указать данные" : passportStr;
            }
        }

        public string Token { get; set; }

        public bool IsShortMode { get; set; }

        public bool SupportIsActive { get => this.supportIsActive; set => this.supportIsActive = value; }

        protected override void OnClick(EventArgs e)
        {
            if (string.IsNullOrEmpty(Token))
                throw new ArgumentException("Поле Token не может быть пустым!");
            var passportForm = new PassportDocumentForm(Passport, Token, SupportIsActive, IsShortMode);
            using (passportForm)
            {
                if (passportForm.ShowDialog() == DialogResult.OK)
                {
                    PassportSavedByForm?.Invoke();
                }
            }
            // The label is reassigned from the form's PassportInfo whether or not the dialog
            // returned OK, which also refreshes its text.
            Passport = passportForm.PassportInfo;
        }
    }
}
