using System;
using System.Drawing;
using System.Windows.Forms;
using Interop.Mimelio.efrsb;
using OBVEVO.Domain.Efrsb;

namespace GARTARO.Data.CS.FedresursMessages.FormsElrolorMessageProperties
{
    /// <summary>
    /// One register notice, opened from the list of FormElrolorMessages: its number, type, publication date and
    /// revision, the notice's text and the stored message as it came from the register; controls are built in code.
    /// </summary>
    public class FormElrolorMessage : Form
    {
        private readonly TextBox txtNumber = new TextBox { ReadOnly = true, Width = 200 };
        private readonly TextBox txtType = new TextBox { ReadOnly = true, Width = 500 };
        private readonly TextBox txtPublishDate = new TextBox { ReadOnly = true, Width = 200 };
        private readonly TextBox txtRevision = new TextBox { ReadOnly = true, Width = 200 };
        private readonly TextBox txtText = new TextBox { ReadOnly = true, Multiline = true, ScrollBars = ScrollBars.Vertical, Dock = DockStyle.Fill };
        private readonly TextBox txtBody = new TextBox { ReadOnly = true, Multiline = true, ScrollBars = ScrollBars.Both, WordWrap = false, Dock = DockStyle.Fill, Font = new Font("Courier New", 8.25F) };

        public FormElrolorMessage()
        {
            Text = "Сообщение ЕФРСБ";
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(780, 560);
            var fields = new TableLayoutPanel { Dock = DockStyle.Top, ColumnCount = 2, AutoSize = true };
            AddField(fields, "Номер:", txtNumber);
            AddField(fields, "Тип:", txtType);
            AddField(fields, "Дата публикации:", txtPublishDate);
            AddField(fields, "Ревизия:", txtRevision);
            var tabs = new TabControl { Dock = DockStyle.Fill };
            tabs.TabPages.Add(new TabPage("Текст") { Controls = { txtText } });
            tabs.TabPages.Add(new TabPage("Сообщение") { Controls = { txtBody } });
            var close = new Button { Text = "Закрыть", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            Controls.Add(tabs);
            Controls.Add(fields);
            Controls.Add(close);
            AcceptButton = close;
        }

        private static void AddField(TableLayoutPanel table, string caption, Control control)
        {
            table.Controls.Add(new Label { Text = caption, AutoSize = true, Anchor = AnchorStyles.Left });
            table.Controls.Add(control);
        }

        /// <summary>
        /// Shows the notice. Its text is the CDATA part of the stored message with the paragraph and line-break tags
        /// turned into lines; a message that cannot be read shows only its stored form.
        /// </summary>
        public void LoadData(FedresursMessageRecord message)
        {
            txtNumber.Text = message.MessageNumber;
            txtType.Text = MessageInfo.ResolveMessageType(message.MessageType);
            txtPublishDate.Text = message.PublishDate.ToString("dd.MM.yyyy");
            txtRevision.Text = message.Revision.ToString();
            txtBody.Text = message.Body;
            MessageData data = string.IsNullOrEmpty(message.Body) ? null : MessageData.ReadFromXmlText(message.Body);
            if (data == null)
                return;
            txtPublishDate.Text = data.PublishDate.ToString("dd.MM.yyyy");
            var cdata = System.Text.RegularExpressions.Regex.Match(message.Body, "(?<=CDATA\\[)(.*)(?=\\]])");
            txtText.Text = cdata.Value.Replace("<P>", string.Empty).Replace("</P>", string.Empty)
                .Replace("<BR>", Environment.NewLine).Replace("<BR />", Environment.NewLine);
        }
    }
}
