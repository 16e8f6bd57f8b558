/*
 * Shows one stored EFRSB message in a dialog with a web view tab, a text tab and a raw body tab.
 * ShowMessage always shows the revision and raw body, then parses the body XML. Only when parsing
 * returns an object does it fill the publish date, the cleaned CDATA text, the id box, the URL and
 * the title, and navigate the embedded web view. The open-in-browser button reads the URL that
 * ShowMessage left in tbUrl.
 */
using System;
using System.Windows.Forms;
using AmaCore;

namespace Persistence
{
    /// <summary>
    ///     Форма предосмотра сообщения
    /// </summary>
    public partial class MessageViewerForm : Form
    {
        /// <summary>
        /// Built once per form from configuration; ShowMessage appends the message GUID to it.
        /// </summary>
        public readonly string _urlBasePath = string.Format("https://old.bankrot.fedresurs.ru/MessageWindow.aspx?ID={0}", AppConfig.k().SignerName); 
        /// <summary>
        ///     Создает новый объект <see cref="MessageViewerForm"/> class.
        /// </summary>
        public MessageViewerForm()
        {
            InitializeComponent();
        }
        /// <summary>
        /// Отображение сообщения
        /// </summary>
        /// <param name="message">Сообщение</param>
        public void ShowMessage(OBVEVO.Domain.Efrsb.FedresursMessageRecord message)
        {
            textBoxRevision.Text = message.Revision.ToString();
            textBoxBody.Text = message.Body;
            // A null result leaves every other field at its designer default.
            var eFRSBMessageData = Interop.Mimelio.efrsb.MessageData.ReadFromXmlText(message.Body);
            if (eFRSBMessageData != null)
            {
                dateTimeBoxPublishdate.Value = eFRSBMessageData.PublishDate;
                System.Text.RegularExpressions.Match matchCDATA;
                string strbody;
                if (!string.IsNullOrEmpty(message.Body))
                {
                    // The lookbehind and lookahead keep only the text between "CDATA[" and "]]";
                    // since "." does not match a newline, the match stays within one line.
                    matchCDATA = System.Text.RegularExpressions.Regex.Match(message.Body, "(?<=CDATA\\[)(.*)(?=\\]])");
                    if (matchCDATA != null)
                    {
                        // Paragraph tags are dropped and both BR forms become line breaks so the
                        // text reads as plain text.
                        strbody = matchCDATA.Value.Replace("<P>", string.Empty).Replace("</P>", string.Empty);
                        strbody = strbody.Replace("<BR>", Environment.NewLine);
                        strbody = strbody.Replace("<BR />", Environment.NewLine);
                        // Removes inline markers of the form
                        // [digits,ObjectType=efrsb_fz<digits>:T_084].
                        strbody = System.Text.RegularExpressions.Regex.Replace(strbody, @"\[(\d+),ObjectType=efrsb_fz\d+:T_084\]", string.Empty);
                        tbType.Text = strbody;
                    }
                }
                if (eFRSBMessageData.MessageInfo != null)
                {
                    textBoxCDBId.Text=eFRSBMessageData.MessageInfo.A();
                }
                var url = string.Concat(_urlBasePath, eFRSBMessageData.MessageGUID);
                this.tbUrl.Text = url;
                Ucwebview.Navigate(url);
                if (eFRSBMessageData.BankruptInfo != null)
                {
                    var bankruptInfo = eFRSBMessageData.BankruptInfo;
                    var bankruptFirm = bankruptInfo.BankruptFirm;
                    var bankruptPerson = bankruptInfo.BankruptPerson;
                    if (bankruptFirm != null)
                    {
                        // The form title is appended to rather than replaced; if both firm and
                        // person are present, both are appended.
                        Text = Text + "Общество:" + bankruptFirm.ShortName;
                    }
                    if (bankruptPerson != null)
                    {
                        Text = string.Format("{0}{1}{2} {3} {4}", Text, "Общество:", bankruptPerson.LastName, bankruptPerson.FirstName, bankruptPerson.MiddleName);
                    }
                    // The message number is appended whenever BankruptInfo exists, even if neither
                    // firm nor person is set.
                    Text = Text + ", №: " + eFRSBMessageData.Number;
                }
            }
        }

        /// <summary>
        /// Eventhandler для кнопки открытия в браузере
        /// </summary>
        /// <param name="sender"> Источник событие</param>
        /// <param name="e"> Аргументы события</param>
        private void OpenBrowserButton_Click(object sender, EventArgs e)
        {
            var url = this.tbUrl.Text;
            try
            {
                // UseShellExecute lets the system's default handler open the URL instead of
                // treating it as an executable path.
                var psi = new System.Diagnostics.ProcessStartInfo(url) { UseShellExecute = true };
                System.Diagnostics.Process.Start(psi);
            }
            catch
            {
                // Tried only if the shell launch throws; an exception from this call is not
                // caught.
                System.Diagnostics.Process.Start("IExplore.exe", url);
            }
        }

        #region Overrides
        /// <summary>Clean up any resources being used.</summary>
        /// <param name="disposing">True if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion
    }
}
