using System;
using System.Runtime.CompilerServices;
using System.Text;
using System.Windows.Forms;

namespace App.Storage
{
    public partial class EfrsbMessageSettingsDialog : Form
    {
        ///
        ///<Summary>
        /// Очистить все используемые ресурсы.
        ///</summary>
        ///
        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try {
                if (disposing && components != null) {
                    components.Dispose();
                }
            }
            finally {
                base.Dispose(disposing);
            }
        }

        ///
        ///Требуется для конструктора форм Windows Forms
        ///
        private System.ComponentModel.IContainer components;

        ///
        ///ПРИМЕЧАНИЕ: следующая процедура требуется для конструктора форм Windows Forms.
        ///Для ее изменения используйте конструктор форм Windows. 
        ///Не изменяйте ее в редакторе исходного кода.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(EfrsbMessageSettingsDialog));
            this.SetTtHelp(new ToolTip(components));
            this.SetPbDateNextCourtHearingHelp(new PictureBox());
            this.SetPbHeaderHelp(new PictureBox());
            this.SetCbDateNextCourtHearing(new CheckBox());
            this.SetCbTelephoneAU(new CheckBox());
            this.SetTlpHeader(new TableLayoutPanel());
            this.SetLblHeader(new Label());
            this.SetCbEMailAU(new CheckBox());
            this.SetCbMobilePhoneAU(new CheckBox());
            this.SetCbFaxAU(new CheckBox());
            this.SetTlpCheckBoxes(new TableLayoutPanel());
            this.SetTlpInfo(new TableLayoutPanel());
            this.SetLblFooter(new Label());
            this.SetBtnSave(new Button());
            this.SetBtnCancel(new Button());
            this.SetTlpButtons(new TableLayoutPanel());
            this.SetTlpMain(new TableLayoutPanel());
            ((System.ComponentModel.ISupportInitialize)this.PbDateNextCourtHearingHelp()).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.PbHeaderHelp()).BeginInit();
            this.TlpHeader().SuspendLayout();
            this.TlpCheckBoxes().SuspendLayout();
            this.TlpInfo().SuspendLayout();
            this.TlpButtons().SuspendLayout();
            this.TlpMain().SuspendLayout();
            this.SuspendLayout();
            // 
            // ttHelp
            // 
            this.TtHelp().AutomaticDelay = 0;
            this.TtHelp().AutoPopDelay = 10000;
            this.TtHelp().InitialDelay = 0;
            this.TtHelp().ReshowDelay = 0;
            // 
            // pbDateNextCourtHearingHelp
            // 
            this.PbDateNextCourtHearingHelp().Anchor = System.Windows.Forms.AnchorStyles.None;
            this.PbDateNextCourtHearingHelp().Cursor = System.Windows.Forms.Cursors.Hand;
            this.PbDateNextCourtHearingHelp().Location = new System.Drawing.Point(247, 118);
            this.PbDateNextCourtHearingHelp().Margin = new System.Windows.Forms.Padding(0);
            this.PbDateNextCourtHearingHelp().Name = "pbDateNextCourtHearingHelp";
            this.PbDateNextCourtHearingHelp().Size = new System.Drawing.Size(16, 16);
            this.PbDateNextCourtHearingHelp().SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.PbDateNextCourtHearingHelp().TabIndex = 5;
            this.PbDateNextCourtHearingHelp().TabStop = false;
            this.TtHelp().SetToolTip(this.PbDateNextCourtHearingHelp(), "Дополнительная информация об отображении в графике даты и времени следующего суде" +
        "бного заседания");
            // 
            // pbHeaderHelp
            // 
            this.PbHeaderHelp().Anchor = System.Windows.Forms.AnchorStyles.None;
            this.PbHeaderHelp().Cursor = System.Windows.Forms.Cursors.Hand;
            this.PbHeaderHelp().Location = new System.Drawing.Point(153, 0);
            this.PbHeaderHelp().Margin = new System.Windows.Forms.Padding(0);
            this.PbHeaderHelp().Name = "pbHeaderHelp";
            this.PbHeaderHelp().Size = new System.Drawing.Size(16, 16);
            this.PbHeaderHelp().SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.PbHeaderHelp().TabIndex = 1;
            this.PbHeaderHelp().TabStop = false;
            this.TtHelp().SetToolTip(this.PbHeaderHelp(), resources.GetString("$this.ToolTip"));
            // 
            // cbDateNextCourtHearing
            // 
            this.CbDateNextCourtHearing().AutoSize = true;
            this.CbDateNextCourtHearing().Location = new System.Drawing.Point(10, 118);
            this.CbDateNextCourtHearing().Margin = new System.Windows.Forms.Padding(5);
            this.CbDateNextCourtHearing().Name = "cbDateNextCourtHearing";
            this.CbDateNextCourtHearing().Size = new System.Drawing.Size(232, 17);
            this.CbDateNextCourtHearing().TabIndex = 7;
            this.CbDateNextCourtHearing().Text = "Отображать дату следующего судебного заседания";
            this.CbDateNextCourtHearing().UseVisualStyleBackColor = true;
            // 
            // cbTelephoneAU
            // 
            this.CbTelephoneAU().AutoSize = true;
            this.CbTelephoneAU().Location = new System.Drawing.Point(10, 10);
            this.CbTelephoneAU().Margin = new System.Windows.Forms.Padding(5);
            this.CbTelephoneAU().Name = "cbTelephoneAU";
            this.CbTelephoneAU().Size = new System.Drawing.Size(87, 17);
            this.CbTelephoneAU().TabIndex = 3;
            this.CbTelephoneAU().Text = "Телефон АУ";
            this.CbTelephoneAU().UseVisualStyleBackColor = true;
            // 
            // tlpHeader
            // 
            this.TlpHeader().AutoSize = true;
            this.TlpHeader().ColumnCount = 3;
            this.TlpHeader().ColumnStyles.Add(new ColumnStyle());
            this.TlpHeader().ColumnStyles.Add(new ColumnStyle());
            this.TlpHeader().ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
            this.TlpHeader().Controls.Add(this.LblHeader(), 0, 0);
            this.TlpHeader().Controls.Add(this.PbHeaderHelp(), 1, 0);
            this.TlpHeader().Dock = DockStyle.Fill;
            this.TlpHeader().Location = new System.Drawing.Point(10, 10);
            this.TlpHeader().Margin = new Padding(0);
            this.TlpHeader().Name = "tlpHeader";
            this.TlpHeader().RowCount = 1;
            this.TlpHeader().RowStyles.Add(new RowStyle());
            this.TlpHeader().Size = new System.Drawing.Size(405, 17);
            this.TlpHeader().TabIndex = 0;
            // 
            // lblHeader
            // 
            this.LblHeader().AutoSize = true;
            this.LblHeader().Dock = System.Windows.Forms.DockStyle.Fill;
            this.LblHeader().Location = new System.Drawing.Point(2, 2);
            this.LblHeader().Margin = new System.Windows.Forms.Padding(2);
            this.LblHeader().Name = "lblHeader";
            this.LblHeader().Size = new System.Drawing.Size(149, 13);
            this.LblHeader().TabIndex = 0;
            this.LblHeader().Text = "В графике сообщений через разделитель:";
            // 
            // cbEMailAU
            // 
            this.CbEMailAU().AutoSize = true;
            this.CbEMailAU().Location = new System.Drawing.Point(10, 91);
            this.CbEMailAU().Margin = new System.Windows.Forms.Padding(5);
            this.CbEMailAU().Name = "cbEMailAU";
            this.CbEMailAU().Size = new System.Drawing.Size(93, 17);
            this.CbEMailAU().TabIndex = 6;
            this.CbEMailAU().Text = "E-mail";
            this.CbEMailAU().UseVisualStyleBackColor = true;
            // 
            // cbMobilePhoneAU
            // 
            this.CbMobilePhoneAU().AutoSize = true;
            this.CbMobilePhoneAU().Location = new System.Drawing.Point(10, 64);
            this.CbMobilePhoneAU().Margin = new System.Windows.Forms.Padding(5);
            this.CbMobilePhoneAU().Name = "cbMobilePhoneAU";
            this.CbMobilePhoneAU().Size = new System.Drawing.Size(148, 17);
            this.CbMobilePhoneAU().TabIndex = 5;
            this.CbMobilePhoneAU().Text = "Мобил. телефон";
            this.CbMobilePhoneAU().UseVisualStyleBackColor = true;
            // 
            // cbFaxAU
            // 
            this.CbFaxAU().AutoSize = true;
            this.CbFaxAU().Location = new System.Drawing.Point(10, 37);
            this.CbFaxAU().Margin = new System.Windows.Forms.Padding(5);
            this.CbFaxAU().Name = "cbFaxAU";
            this.CbFaxAU().Size = new System.Drawing.Size(68, 17);
            this.CbFaxAU().TabIndex = 4;
            this.CbFaxAU().Text = "Факс";
            this.CbFaxAU().UseVisualStyleBackColor = true;
            // 
            // tlpCheckBoxes
            // 
            this.TlpCheckBoxes().AutoSize = true;
            this.TlpCheckBoxes().ColumnCount = 3;
            this.TlpCheckBoxes().ColumnStyles.Add(new ColumnStyle());
            this.TlpCheckBoxes().ColumnStyles.Add(new ColumnStyle());
            this.TlpCheckBoxes().ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
            this.TlpCheckBoxes().Controls.Add(this.CbEMailAU(), 0, 3);
            this.TlpCheckBoxes().Controls.Add(this.CbMobilePhoneAU(), 0, 2);
            this.TlpCheckBoxes().Controls.Add(this.CbFaxAU(), 0, 1);
            this.TlpCheckBoxes().Controls.Add(this.CbTelephoneAU(), 0, 0);
            this.TlpCheckBoxes().Controls.Add(this.CbDateNextCourtHearing(), 0, 4);
            this.TlpCheckBoxes().Controls.Add(this.PbDateNextCourtHearingHelp(), 1, 4);
            this.TlpCheckBoxes().Dock = DockStyle.Fill;
            this.TlpCheckBoxes().Location = new System.Drawing.Point(10, 27);
            this.TlpCheckBoxes().Margin = new Padding(0);
            this.TlpCheckBoxes().Name = "tlpCheckBoxes";
            this.TlpCheckBoxes().Padding = new Padding(5);
            this.TlpCheckBoxes().RowCount = 5;
            this.TlpCheckBoxes().RowStyles.Add(new RowStyle());
            this.TlpCheckBoxes().RowStyles.Add(new RowStyle());
            this.TlpCheckBoxes().RowStyles.Add(new RowStyle());
            this.TlpCheckBoxes().RowStyles.Add(new RowStyle());
            this.TlpCheckBoxes().RowStyles.Add(new RowStyle());
            this.TlpCheckBoxes().Size = new System.Drawing.Size(405, 145);
            this.TlpCheckBoxes().TabIndex = 7;
            // 
            // tlpInfo
            // 
            this.TlpInfo().BackColor = System.Drawing.Color.WhiteSmoke;
            this.TlpInfo().ColumnCount = 1;
            this.TlpInfo().ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
            this.TlpInfo().Controls.Add(this.TlpHeader(), 0, 0);
            this.TlpInfo().Controls.Add(this.TlpCheckBoxes(), 0, 1);
            this.TlpInfo().Controls.Add(this.LblFooter(), 0, 2);
            this.TlpInfo().Dock = DockStyle.Fill;
            this.TlpInfo().Location = new System.Drawing.Point(0, 0);
            this.TlpInfo().Margin = new Padding(0);
            this.TlpInfo().Name = "tlpInfo";
            this.TlpInfo().Padding = new Padding(10);
            this.TlpInfo().RowCount = 4;
            this.TlpInfo().RowStyles.Add(new RowStyle());
            this.TlpInfo().RowStyles.Add(new RowStyle());
            this.TlpInfo().RowStyles.Add(new RowStyle());
            this.TlpInfo().RowStyles.Add(new RowStyle(SizeType.Percent, 100f));
            this.TlpInfo().Size = new System.Drawing.Size(425, 217);
            this.TlpInfo().TabIndex = 0;
            // 
            // lblFooter
            // 
            this.LblFooter().AutoSize = true;
            this.LblFooter().Location = new System.Drawing.Point(12, 174);
            this.LblFooter().Margin = new System.Windows.Forms.Padding(2);
            this.LblFooter().Name = "lblFooter";
            this.LblFooter().Size = new System.Drawing.Size(369, 13);
            this.LblFooter().TabIndex = 0;
            this.LblFooter().Text = "Подпись ответственным лицом осуществляется после сохранения сообщения";
            // 
            // btnSave
            // 
            this.BtnSave().DialogResult = System.Windows.Forms.DialogResult.OK;
            this.BtnSave().Location = new System.Drawing.Point(260, 3);
            this.BtnSave().Name = "btnSave";
            this.BtnSave().Size = new System.Drawing.Size(75, 21);
            this.BtnSave().TabIndex = 1;
            this.BtnSave().Text = "Сохранить";
            this.BtnSave().UseVisualStyleBackColor = true;
            // 
            // btnCancel
            // 
            this.BtnCancel().DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.BtnCancel().Location = new System.Drawing.Point(341, 3);
            this.BtnCancel().Name = "btnCancel";
            this.BtnCancel().Size = new System.Drawing.Size(75, 21);
            this.BtnCancel().TabIndex = 2;
            this.BtnCancel().Text = "Отмена";
            this.BtnCancel().UseVisualStyleBackColor = true;
            // 
            // tlpButtons
            // 
            this.TlpButtons().BackColor = System.Drawing.SystemColors.Control;
            this.TlpButtons().ColumnCount = 3;
            this.TlpButtons().ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
            this.TlpButtons().ColumnStyles.Add(new ColumnStyle());
            this.TlpButtons().ColumnStyles.Add(new ColumnStyle());
            this.TlpButtons().Controls.Add(this.BtnSave(), 1, 0);
            this.TlpButtons().Controls.Add(this.BtnCancel(), 2, 0);
            this.TlpButtons().Dock = DockStyle.Bottom;
            this.TlpButtons().Location = new System.Drawing.Point(3, 220);
            this.TlpButtons().Name = "tlpButtons";
            this.TlpButtons().RowCount = 1;
            this.TlpButtons().RowStyles.Add(new RowStyle(SizeType.Percent, 100f));
            this.TlpButtons().Size = new System.Drawing.Size(419, 27);
            this.TlpButtons().TabIndex = 0;
            // 
            // tlpMain
            // 
            this.TlpMain().AutoSize = true;
            this.TlpMain().ColumnCount = 1;
            this.TlpMain().ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
            this.TlpMain().Controls.Add(this.TlpButtons(), 0, 1);
            this.TlpMain().Controls.Add(this.TlpInfo(), 0, 0);
            this.TlpMain().Dock = DockStyle.Fill;
            this.TlpMain().Location = new System.Drawing.Point(0, 0);
            this.TlpMain().Margin = new Padding(0);
            this.TlpMain().Name = "tlpMain";
            this.TlpMain().RowCount = 2;
            this.TlpMain().RowStyles.Add(new RowStyle(SizeType.Percent, 100f));
            this.TlpMain().RowStyles.Add(new RowStyle());
            this.TlpMain().Size = new System.Drawing.Size(425, 250);
            this.TlpMain().TabIndex = 0;
            // 
            // frmMessageSettings
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(425, 250);
            this.Controls.Add(this.TlpMain());
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmMessageSettings";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Новые Формы сообщений";
            ((System.ComponentModel.ISupportInitialize)this.PbDateNextCourtHearingHelp()).EndInit();
            ((System.ComponentModel.ISupportInitialize)this.PbHeaderHelp()).EndInit();
            this.TlpHeader().ResumeLayout(false);
            this.TlpHeader().PerformLayout();
            this.TlpCheckBoxes().ResumeLayout(false);
            this.TlpCheckBoxes().PerformLayout();
            this.TlpInfo().ResumeLayout(false);
            this.TlpInfo().PerformLayout();
            this.TlpButtons().ResumeLayout(false);
            this.TlpMain().ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        /// <summary>
        /// Подсказка.
        /// </summary>
        [AccessedThroughProperty("ttHelp")]
        private ToolTip _ttHelp;
        private ToolTip TtHelp()
        {
            return _ttHelp;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        private void SetTtHelp(ToolTip value)
        {
            _ttHelp = value;
        }

        /// <summary>
        /// Описание для запроса контекстной справки.
        /// </summary>
        [AccessedThroughProperty("pbDateNextCourtHearingHelp")]
        private PictureBox _pbDateNextCourtHearingHelp;
        private PictureBox PbDateNextCourtHearingHelp()
        {
            return _pbDateNextCourtHearingHelp;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        private void SetPbDateNextCourtHearingHelp(PictureBox value)
        {
            MouseEventHandler clickHandler = new MouseEventHandler(HelpPicture_MouseClick);
            EventHandler hoverHandler = new EventHandler(HelpPicture_MouseHover);
            EventHandler leaveHandler = new EventHandler(HelpPicture_MouseLeave);
            PictureBox pictureBox = _pbDateNextCourtHearingHelp;
            if (pictureBox != null) {
                pictureBox.MouseClick -= clickHandler;
                pictureBox.MouseHover -= hoverHandler;
                pictureBox.MouseLeave -= leaveHandler;
            }

            _pbDateNextCourtHearingHelp = value;
            pictureBox = _pbDateNextCourtHearingHelp;
            if (pictureBox != null) {
                pictureBox.MouseClick += clickHandler;
                pictureBox.MouseHover += hoverHandler;
                pictureBox.MouseLeave += leaveHandler;
            }
        }

        /// <summary>
        /// Описание для запроса контекстной справки.
        /// </summary>
        [AccessedThroughProperty("pbHeaderHelp")]
        private PictureBox _pbHeaderHelp;
        private PictureBox PbHeaderHelp()
        {
            return _pbHeaderHelp;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        private void SetPbHeaderHelp(PictureBox value)
        {
            MouseEventHandler clickHandler = new MouseEventHandler(HelpPicture_MouseClick);
            EventHandler hoverHandler = new EventHandler(HelpPicture_MouseHover);
            EventHandler leaveHandler = new EventHandler(HelpPicture_MouseLeave);
            PictureBox pictureBox = _pbHeaderHelp;
            if (pictureBox != null) {
                pictureBox.MouseClick -= clickHandler;
                pictureBox.MouseHover -= hoverHandler;
                pictureBox.MouseLeave -= leaveHandler;
            }

            _pbHeaderHelp = value;
            pictureBox = _pbHeaderHelp;
            if (pictureBox != null) {
                pictureBox.MouseClick += clickHandler;
                pictureBox.MouseHover += hoverHandler;
                pictureBox.MouseLeave += leaveHandler;
            }
        }

        /// <summary>
        /// Необходимо отображать в графике даты и времени следующего судебного заседания.
        /// </summary>
        [AccessedThroughProperty("cbDateNextCourtHearing")]
        private CheckBox _cbDateNextCourtHearing;
        private CheckBox CbDateNextCourtHearing()
        {
            return _cbDateNextCourtHearing;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        private void SetCbDateNextCourtHearing(CheckBox value)
        {
            _cbDateNextCourtHearing = value;
        }

        /// <summary>
        /// Необходимо отображать телефон АУ.
        /// </summary>
        [AccessedThroughProperty("cbTelephoneAU")]
        private CheckBox _cbTelephoneAU;
        private CheckBox CbTelephoneAU()
        {
            return _cbTelephoneAU;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        private void SetCbTelephoneAU(CheckBox value)
        {
            _cbTelephoneAU = value;
        }

        /// <summary>
        /// Таблица компоновки для заголовка.
        /// </summary>
        [AccessedThroughProperty("tlpHeader")]
        private TableLayoutPanel _tlpHeader;
        private TableLayoutPanel TlpHeader()
        {
            return _tlpHeader;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        private void SetTlpHeader(TableLayoutPanel value)
        {
            _tlpHeader = value;
        }

        /// <summary>
        /// Заголовок для списка форм сообщений.
        /// </summary>
        [AccessedThroughProperty("lblHeader")]
        private Label _lblHeader;
        private Label LblHeader()
        {
            return _lblHeader;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        private void SetLblHeader(Label value)
        {
            _lblHeader = value;
        }

        /// <summary>
        /// Необходимо отображать Email АУ.
        /// </summary>
        [AccessedThroughProperty("cbEMailAU")]
        private CheckBox _cbEMailAU;
        private CheckBox CbEMailAU()
        {
            return _cbEMailAU;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        private void SetCbEMailAU(CheckBox value)
        {
            _cbEMailAU = value;
        }

        /// <summary>
        /// Необходимо отображать мобильный телефон АУ.
        /// </summary>
        [AccessedThroughProperty("cbMobilePhoneAU")]
        private CheckBox _cbMobilePhoneAU;
        private CheckBox CbMobilePhoneAU()
        {
            return _cbMobilePhoneAU;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        private void SetCbMobilePhoneAU(CheckBox value)
        {
            _cbMobilePhoneAU = value;
        }

        /// <summary>
        /// Необходимо отображать факс АУ.
        /// </summary>
        [AccessedThroughProperty("cbFaxAU")]
        private CheckBox _cbFaxAU;
        private CheckBox CbFaxAU()
        {
            return _cbFaxAU;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        private void SetCbFaxAU(CheckBox value)
        {
            _cbFaxAU = value;
        }

        /// <summary>
        /// Таблица компоновки флажков.
        /// </summary>
        [AccessedThroughProperty("tlpCheckBoxes")]
        private TableLayoutPanel _tlpCheckBoxes;
        private TableLayoutPanel TlpCheckBoxes()
        {
            return _tlpCheckBoxes;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        private void SetTlpCheckBoxes(TableLayoutPanel value)
        {
            _tlpCheckBoxes = value;
        }

        /// <summary>
        /// Таблица компоновки элементов.
        /// </summary>
        [AccessedThroughProperty("tlpInfo")]
        private TableLayoutPanel _tlpInfo;
        private TableLayoutPanel TlpInfo()
        {
            return _tlpInfo;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        private void SetTlpInfo(TableLayoutPanel value)
        {
            _tlpInfo = value;
        }

        /// <summary>
        /// Подпись для списка форм сообщений.
        /// </summary>
        [AccessedThroughProperty("lblFooter")]
        private Label _lblFooter;
        private Label LblFooter()
        {
            return _lblFooter;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        private void SetLblFooter(Label value)
        {
            _lblFooter = value;
        }

        /// <summary>
        /// Запись данных из формы.
        /// </summary>
        [AccessedThroughProperty("btnSave")]
        private Button _btnSave;
        private Button BtnSave()
        {
            return _btnSave;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        private void SetBtnSave(Button value)
        {
            EventHandler clickHandler = new EventHandler(BtnSave_Click);
            Button button = _btnSave;
            if (button != null) {
                button.Click -= clickHandler;
            }

            _btnSave = value;
            button = _btnSave;
            if (button != null) {
                button.Click += clickHandler;
            }
        }

        /// <summary>
        /// Отмена записи данных из формы.
        /// </summary>
        [AccessedThroughProperty("btnCancel")]
        private Button _btnCancel;
        private Button BtnCancel()
        {
            return _btnCancel;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        private void SetBtnCancel(Button value)
        {
            _btnCancel = value;
        }

        /// <summary>
        /// Таблица компоновки кнопок.
        /// </summary>
        [AccessedThroughProperty("tlpButtons")]
        private TableLayoutPanel _tlpButtons;
        private TableLayoutPanel TlpButtons()
        {
            return _tlpButtons;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        private void SetTlpButtons(TableLayoutPanel value)
        {
            _tlpButtons = value;
        }

        /// <summary>
        /// Таблица компоновки формы.
        /// </summary>
        [AccessedThroughProperty("tlpMain")]
        private TableLayoutPanel _tlpMain;
        private TableLayoutPanel TlpMain()
        {
            return _tlpMain;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        private void SetTlpMain(TableLayoutPanel value)
        {
            _tlpMain = value;
        }

        /// <summary>
        /// Отображаемые данные.
        /// </summary>
        private OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo _settings;
        public OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo Settings()
        {
            return _settings;
        }
    }
}
