/*
 * Shows a fixed-size notice with an information icon, a message line, two further text lines, a
 * link and an OK button, and reports which of the last two was used through DialogResult. The
 * constructor builds every control in InitializeComponent, whose setter calls wire the paint, link
 * and click handlers as each control is stored. Pressing OK, or Enter because it is the
 * AcceptButton, yields OK, while clicking the link yields Ignore, and both then close the form.
 * All visible texts and control names come from StringTable.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using App.Resources;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace AmaCore
{
    [DesignerGenerated]
    [ComVisible(true)]
    public class CustomMessageDialog2 : Form
    {

        private IContainer components;

        [AccessedThroughProperty("lblCustomMessageText")]
        private Label _lblCustomMessageText;

        [AccessedThroughProperty("pictureCustom")]
        private PictureBox _pictureCustom;

        [AccessedThroughProperty("Label1")]
        private Label _label1;

        [AccessedThroughProperty("Label2")]
        private Label _label2;

        [AccessedThroughProperty("LinkLabel1")]
        private LinkLabel _linkLabel1;

        [AccessedThroughProperty("btnOk")]
        private Button _btnOk;

        public CustomMessageDialog2()
      {
            InitializeComponent();
      }

        /// <summary>
        /// Releases the designer container only on explicit disposal, and base.Dispose runs in
        /// finally so the form is still torn down if that call throws.
        /// </summary>
        [DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if ((disposing && (components != null)))
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        /// <summary>
        /// Each control is created through its setter before any property is set, so the
        /// handler-wiring setters attach events to the same instances that end up in Controls.
        /// BeginInit/EndInit and SuspendLayout/ResumeLayout bracket the property changes so they
        /// are committed together, and PerformLayout then applies the anchors once.
        /// </summary>
        [DebuggerStepThrough]
        private void InitializeComponent()
      {
            SetMessageLabel(new Label());
            SetPictureBox(new PictureBox());
            this.SetTitleLabel(new Label());
            this.SetDetailLabel(new Label());
            SetLinkLabel(new LinkLabel());
            SetOkButton(new Button());
            ((ISupportInitialize)this.GetPictureBox()).BeginInit();
            SuspendLayout();
            GetMessageLabel().Anchor = (AnchorStyles)(AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
            GetMessageLabel().AutoSize = true;
            GetMessageLabel().Font = new Font(StringTable.FontName(), 10f, FontStyle.Regular, GraphicsUnit.Point, (byte)(204));
            GetMessageLabel().Location = new Point(58, 20);
            GetMessageLabel().Name = StringTable.MessageLabelName();
            GetMessageLabel().Size = new Size(247, 17);
            GetMessageLabel().TabIndex = 6;
            GetMessageLabel().Text = StringTable.MessageLabelText();
            GetMessageLabel().TextAlign = ContentAlignment.MiddleLeft;
            GetPictureBox().Location = new Point(12, 35);
            GetPictureBox().Name = StringTable.PictureBoxName();
            GetPictureBox().Size = new Size(40, 40);
            GetPictureBox().TabIndex = 7;
            GetPictureBox().TabStop = false;
            GetTitleLabel().Anchor = (AnchorStyles)(AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
            GetTitleLabel().AutoSize = true;
            GetTitleLabel().Font = new Font(StringTable.FontName(), 10f, FontStyle.Regular, GraphicsUnit.Point, (byte)(204));
            GetTitleLabel().Location = new Point(58, 46);
            GetTitleLabel().Name = StringTable.CachedString861();
            GetTitleLabel().Size = new Size(263, 17);
            GetTitleLabel().TabIndex = 8;
            GetTitleLabel().Text = StringTable.TitleLabelText();
            GetTitleLabel().TextAlign = ContentAlignment.MiddleLeft;
            GetDetailLabel().Anchor = (AnchorStyles)(AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
            GetDetailLabel().AutoSize = true;
            GetDetailLabel().Font = new Font(StringTable.FontName(), 10f, FontStyle.Regular, GraphicsUnit.Point, (byte)(204));
            GetDetailLabel().Location = new Point(58, 72);
            GetDetailLabel().Name = StringTable.CachedString854();
            GetDetailLabel().Size = new Size(71, 17);
            GetDetailLabel().TabIndex = 9;
            GetDetailLabel().Text = StringTable.DetailLabelText();
            GetDetailLabel().TextAlign = ContentAlignment.MiddleLeft;
            GetLinkLabel().AutoSize = true;
            GetLinkLabel().Font = new Font(StringTable.FontName(), 10f);
            GetLinkLabel().Location = new Point(126, 73);
            GetLinkLabel().Name = StringTable.LinkLabelName();
            GetLinkLabel().Size = new Size(149, 17);
            GetLinkLabel().TabIndex = 10;
            GetLinkLabel().TabStop = true;
            GetLinkLabel().Text = StringTable.LinkLabelText();
            GetOkButton().Location = new Point(274, 108);
            GetOkButton().Name = StringTable.CachedString864();
            GetOkButton().Size = new Size(75, 23);
            GetOkButton().TabIndex = 11;
            GetOkButton().Text = StringTable.CachedString865();
            GetOkButton().UseVisualStyleBackColor = true;
            AcceptButton = GetOkButton();
            AutoScaleDimensions = new SizeF(6, 13);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(361, 143);
            ControlBox = false;
            Controls.Add(GetOkButton());
            Controls.Add(GetLinkLabel());
            Controls.Add(GetDetailLabel());
            Controls.Add(GetTitleLabel());
            Controls.Add(GetMessageLabel());
            Controls.Add(GetPictureBox());
            MaximizeBox = false;
            MinimizeBox = false;
            Name = StringTable.MessageDialogName();
            ShowIcon = false;
            StartPosition = FormStartPosition.CenterScreen;
            Text = StringTable.MessageDialogTitle();
            ((ISupportInitialize)this.GetPictureBox()).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }

        internal virtual Label GetMessageLabel()
        {
            return _lblCustomMessageText;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetMessageLabel(Label value) => _lblCustomMessageText = value;

        internal virtual PictureBox GetPictureBox()
        {
            return _pictureCustom;
        }

        /// <summary>
        /// Moves the paint subscription from the old picture box to the new one while the instance
        /// is locked. Removing with a freshly built delegate works because delegates compare by
        /// target and method, so replacing the box never leaves the icon painter attached to the
        /// discarded control.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetPictureBox(PictureBox value)
        {
            PaintEventHandler handler = new PaintEventHandler(PictureCustom_Paint);
            var current = _pictureCustom;
            if ((current != null))
            {
                current.Paint -= handler;
            }
            _pictureCustom = value;
            current = _pictureCustom;
            if ((current != null))
            {
                current.Paint += handler;
            }
        }

        internal virtual Label GetTitleLabel()
        {
            return _label1;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetTitleLabel(Label value) => _label1 = value;

        internal virtual Label GetDetailLabel()
        {
            return _label2;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetDetailLabel(Label value) => _label2 = value;

        internal virtual LinkLabel GetLinkLabel()
        {
            return _linkLabel1;
        }

        /// <summary>
        /// Same swap as SetPictureBox, keeping the link-click handler on whichever LinkLabel is
        /// current.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetLinkLabel(LinkLabel value)
        {
            LinkLabelLinkClickedEventHandler handler = new LinkLabelLinkClickedEventHandler(LinkLabel1_LinkClicked);
            var current = _linkLabel1;
            if ((current != null))
            {
                current.LinkClicked -= handler;
            }
            _linkLabel1 = value;
            current = _linkLabel1;
            if ((current != null))
            {
                current.LinkClicked += handler;
            }
        }

        internal virtual Button GetOkButton()
        {
            return _btnOk;
        }

        /// <summary>
        /// Same swap for the OK button's Click handler, so the current button always sets
        /// DialogResult.OK.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetOkButton(Button value)
        {
            EventHandler handler = new EventHandler(BtnOk_Click);
            var current = _btnOk;
            if ((current != null))
            {
                current.Click -= handler;
            }
            _btnOk = value;
            current = _btnOk;
            if ((current != null))
            {
                current.Click += handler;
            }
        }

        /// <summary>
        /// Ignore keeps a link click distinguishable from OK for the caller that reads
        /// DialogResult.
        /// </summary>
        private void LinkLabel1_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            DialogResult = DialogResult.Ignore;
            Close();
        }

        private void BtnOk_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.OK;
            Close();
        }

        /// <summary>
        /// The icon is drawn rather than stored as an image, so it is redrawn at the top-left
        /// corner whenever the box repaints.
        /// </summary>
        private void PictureCustom_Paint(object sender, PaintEventArgs e)
        {
            e.Graphics.DrawIcon(SystemIcons.Information, 0, 0);
        }
    }
}
