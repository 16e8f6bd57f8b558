/*
 * Edits the claim-work state of one debtor debt in a modal dialog and hands it back as JSON. One
 * constructor starts from defaults; the other fills the controls from a DebtPretenzionInfoData
 * JSON string. Both wire date validation and run it once, so OK is enabled only while both date
 * boxes pass. OK packs the controls into a new DebtPretenzionInfoData, stores its JSON in
 * _pretenzionData, copies the sent flag to _has_request and closes with DialogResult.OK, which is
 * when the caller should read those fields. The claim button finds the action document of the
 * matching template for the procedure and opens it through the bridge.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.UIBase;
using OBVEVO.Common.CS;
using Newtonsoft.Json;
using GARTARO.Domain.DebtorDebt;
using OBVEVO.WebForms.Interfaces;
using GARTARO.Data.CS.DebitorDebt.Model;
using OBVEVO.Common;
using static OBVEVO.Common.Util;

namespace GARTARO.Data.CS.DebitorDebt.Forms
{
    public class FormPretenzionProps : Form
    {

        #region Поля

        /// <summary>
        /// Валидатор формы
        /// </summary>
        protected ValidationContext _validator;

        /// <summary>
        /// Является ли должник физ лицом
        /// </summary>
        private bool _isPhysical = false;

        /// <summary>
        /// Параметр для расчета претензионной работы. Данные претензий
        /// </summary>
        public string _pretenzionData = string.Empty;

        /// <summary>
        /// Параметр для расчета претензионной работы. Были ли запросы дебитору
        /// </summary>
        public bool _has_request = true;

        /// <summary>
        /// Procedure whose action documents btnPretenzion_Click searches.
        /// </summary>
        private Guid _procedureId = Guid.Empty;

        /// <summary>
        /// Opens the claim document form; it is used without a null check when the claim button is
        /// clicked.
        /// </summary>
        private IDebtorDebtBridge _debtorDebtBridge;

        private Guid _manProcId = Guid.Empty;

        private Guid _debitorDebtId = Guid.Empty;

        public string info = string.Empty;
        #endregion


        #region Конструкторы


        public FormPretenzionProps(bool isPhysical, Guid procedureId, Guid manProcId, IDebtorDebtBridge debtorDebtBrige, bool isProcedureKPOrRI, Guid debitorDebtId)
        {
           
            InitializeComponent();
            _isPhysical = isPhysical;
            _procedureId = procedureId;
            _debtorDebtBridge = debtorDebtBrige;
            _manProcId = manProcId;
            _debitorDebtId = debitorDebtId;

            // Only the claim button depends on isProcedureKPOrRI; the rest of the form stays
            // editable.
            this.pretenzionButton.Enabled = isProcedureKPOrRI;

            // The checkbox starts unchecked from the designer, so the answer date and approved sum
            // start disabled.
            this.answerReceivedDateBox.Enabled = this.isAnswerReceivedCheck.Checked;
            this.approvedSummTextBox.Enabled = this.isAnswerReceivedCheck.Checked;
            // Must run after InitializeComponent because it subscribes to the date boxes. Each
            // constructor calls it exactly once, so the handlers are attached only once.
            ValidateControls();
         }

        public FormPretenzionProps(string pretenzionData, bool isPhysical, Guid procedureId, Guid manProcId, IDebtorDebtBridge debtorDebtBrige, bool isProcedureKPOrRI, Guid debitorDebtId)
        {
            InitializeComponent();

            // pretenzionData must be JSON for DebtPretenzionInfoData; its fields map one to one
            // onto the controls below.
            DebtPretenzionInfoData info = JsonConvert.DeserializeObject<DebtPretenzionInfoData>(pretenzionData);

            _isPhysical = isPhysical;
            _manProcId = manProcId;
            _procedureId = procedureId;
            _debtorDebtBridge = debtorDebtBrige;
            _debitorDebtId = debitorDebtId;

            this.pretenzionButton.Enabled = isProcedureKPOrRI;

            isSendCheck.Checked = info.IsSend;
            // Setting Checked to true raises CheckedChanged. That handler enables the answer
            // controls and validates before the TextChanged handlers are wired.
            isAnswerReceivedCheck.Checked = info.IsAnswerReceived;
            cbShowNotesInReport.Checked = info.IsNotesShown;
            this.approvedSummTextBox.Enabled = this.isAnswerReceivedCheck.Checked;

            // Empty dates are skipped, so the masked box keeps its blank mask instead of receiving
            // text.
            if (info.SendDate != string.Empty) 
            {
                sendDateBox.Text = info.SendDate;
            }
            if (info.AnswerReceivedDate != string.Empty) 
            {
                answerReceivedDateBox.Text = info.AnswerReceivedDate;
            }
            // Applied again so the enabled state matches the checkbox even when its value did not
            // change and no CheckedChanged fired.
            answerReceivedDateBox.Enabled = isAnswerReceivedCheck.Checked;
            approvedSummTextBox.Text = info.ApprovedSumm;
            notesTextBox.Text = info.Notes;
            ValidateControls();
        
        }

        #endregion


        #region Действия

        public void btnOk_Click(object sender, EventArgs e)
        {
            // Each date is kept only when the validator accepts its box; it is then parsed again
            // and written as a short date in the current culture. An invalid or blank box gives an
            // empty string, which the second constructor treats as leave-blank. The sum and notes
            // go through as raw text.
            DebtPretenzionInfoData info = new DebtPretenzionInfoData()
                {
                    IsSend = isSendCheck.Checked,
                    IsAnswerReceived = isAnswerReceivedCheck.Checked,
                    SendDate = ValidationContext.DateIsValid(sendDateBox, false) ? DateTime.Parse(sendDateBox.Text).ToShortDateString() : string.Empty,
                    AnswerReceivedDate = ValidationContext.DateIsValid(answerReceivedDateBox, false) ? DateTime.Parse(answerReceivedDateBox.Text).ToShortDateString() : string.Empty,
                    ApprovedSumm = approvedSummTextBox.Text,
                    Notes = notesTextBox.Text,
                    IsNotesShown = this.cbShowNotesInReport.Checked,
                };

            _pretenzionData = JsonConvert.SerializeObject(info);

            // The request flag simply mirrors the sent checkbox.
            _has_request = isSendCheck.Checked;
            DialogResult = DialogResult.OK;
            Close();
        }

        private void btnPretenzion_Click(object sender, EventArgs e)
        {
            // The claim template differs for individuals and organisations. Item [0] is read, so
            // nothing is opened when no action document of that template exists for the procedure.
            Guid templateCls = new Guid("{000027AF-0000-0000-0000-000000000000}");

            if( this._isPhysical)
              templateCls = new Guid("{000028AF-0000-0000-0000-000000000000}");

            // Documents of the chosen template recorded for this procedure.
            ActionDocumentDS dt = ActionDocumentBO.GetByDocumentAndProcedure(_procedureId, templateCls);
            if (dt.ActionDocument.Count == 0)
                return;
            // Passes this form, the management procedure, the debt and the first document's
            // action_id to the bridge.
            this._debtorDebtBridge.OpenDocumentForm(templateCls, dt.ActionDocument[0].action_id, _manProcId,this, _debitorDebtId);
        }

        /// <summary>
        /// Keeps the answer date box, its picker and the approved sum enabled only while the answer
        /// checkbox is set. It then validates again so the OK button reflects the change.
        /// </summary>
        private void chbIsAnswerReceived_CheckedChanged(object sender, EventArgs e)
        {
            this.answerReceivedDateBox.Enabled = this.isAnswerReceivedCheck.Checked;
            this.approvedSummTextBox.Enabled = this.isAnswerReceivedCheck.Checked;
            this.answerReceivedDatePicker.Enabled = this.isAnswerReceivedCheck.Checked;
            ValidateControls(null, null);
        }


        /// <summary>
        /// Attaches the validating overload to both date boxes' TextChanged events and runs it
        /// once; every call adds another subscription.
        /// </summary>
        private void ValidateControls()
        {
            this.sendDateBox.TextChanged += new System.EventHandler(this.ValidateControls);
            this.answerReceivedDateBox.TextChanged += new System.EventHandler(this.ValidateControls);
            ValidateControls(null, null);
        }

        /// <summary>
        /// Проверка корректности ввода контролов формы
        /// </summary>
        public void ValidateControls(object sender, EventArgs e)
        {
            // A fresh context per run means no marks carry over from earlier runs, and each box is
            // marked valid right before its date check.
            _validator = new ValidationContext();
            _validator.Initialize();
            _validator.MarkValid(sendDateBox);
            _validator.ValidateDate(sendDateBox, false);
            _validator.MarkValid(answerReceivedDateBox);
            _validator.ValidateDate(answerReceivedDateBox, false);
            // OK follows the overall result, so the dialog cannot be confirmed while either date
            // fails.
            this.okButton.Enabled = _validator.Validated;
        }

        /// <summary>
        /// Установить курсор в начало текста
        /// </summary>
        private void mtbDateSend_GotFocus(object sender, EventArgs e)
        {
            // Shared Click and Enter handler for both date boxes.
            MaskedTextBox box = sender as MaskedTextBox;
            if (box != null)
            {
                // The caret is moved only when the box shows nothing but its empty mask; a box
                // holding a date keeps the caret where the user put it.
                if ((box.Text == "  .  ."))
                {
                    // BeginInvoke defers the selection until the current click or focus message
                    // has been handled, so the control's own caret placement does not override it.
                    this.BeginInvoke((MethodInvoker)delegate { box.Select(0, 0); });
                }
            }
        }

        #endregion

        #region Обработчики событий

        private void FormPretenzionProps_Load(object sender, EventArgs e)
        {
            this.SetHint();
        }

        #endregion

        private void SetHint()
        {
            // The tooltip stays up for 10 seconds, since AutoPopDelay is in milliseconds.
            this.iconQuestion.Image = IconList.GetImage("help_icon.png");
            this.tltpHelp.AutoPopDelay = 10000;
            this.tltpHelp.SetToolTip(this.iconQuestion, "При установленной галочке текст примечания отобразиться в таблице с дебиторской задолженностью.\nВ процедурах РИ, УД примечание отобразиться в колонке \"Меры, принятые по взысканию\".\nВ процедурах КП, ОД, ВУ примечание отобразиться в колонке \"Примечание\".");
        }

        #region Реализация IDisposable

        /// <summary>
        /// Disposes designer components, including the tooltip, only on explicit disposal, then
        /// lets the base form release the rest.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
            this.mainPanel = new System.Windows.Forms.Panel();
            this.iconQuestion = new System.Windows.Forms.PictureBox();
            this.cbShowNotesInReport = new System.Windows.Forms.CheckBox();
            this.currencyLabel = new System.Windows.Forms.Label();
            this.notesTextBox = new System.Windows.Forms.TextBox();
            this.notesLabel = new System.Windows.Forms.Label();
            this.debtorConfirmLabel = new System.Windows.Forms.Label();
            this.answerReceivedDateBox = new System.Windows.Forms.MaskedTextBox();
            this.sendDateBox = new System.Windows.Forms.MaskedTextBox();
            this.isAnswerReceivedCheck = new System.Windows.Forms.CheckBox();
            this.isSendCheck = new System.Windows.Forms.CheckBox();
            this.pretenzionButton = new System.Windows.Forms.Button();
            this.buttonPanel = new System.Windows.Forms.Panel();
            this.okButton = new System.Windows.Forms.Button();
            this.cancelButton = new System.Windows.Forms.Button();
            this.tltpHelp = new System.Windows.Forms.ToolTip(this.components);
            this.answerReceivedDatePicker = new OBVEVO.Common.DatePicker();
            this.sendDatePicker = new OBVEVO.Common.DatePicker();
            this.approvedSummTextBox = new OBVEVO.Common.CurrencyTextBox();
            this.mainPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iconQuestion)).BeginInit();
            this.buttonPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // mainPanel
            // 
            this.mainPanel.Controls.Add(this.iconQuestion);
            this.mainPanel.Controls.Add(this.cbShowNotesInReport);
            this.mainPanel.Controls.Add(this.answerReceivedDatePicker);
            this.mainPanel.Controls.Add(this.sendDatePicker);
            this.mainPanel.Controls.Add(this.currencyLabel);
            this.mainPanel.Controls.Add(this.notesTextBox);
            this.mainPanel.Controls.Add(this.notesLabel);
            this.mainPanel.Controls.Add(this.approvedSummTextBox);
            this.mainPanel.Controls.Add(this.debtorConfirmLabel);
            this.mainPanel.Controls.Add(this.answerReceivedDateBox);
            this.mainPanel.Controls.Add(this.sendDateBox);
            this.mainPanel.Controls.Add(this.isAnswerReceivedCheck);
            this.mainPanel.Controls.Add(this.isSendCheck);
            this.mainPanel.Controls.Add(this.pretenzionButton);
            this.mainPanel.Location = new System.Drawing.Point(2, 3);
            this.mainPanel.Name = "Panel1";
            this.mainPanel.Size = new System.Drawing.Size(460, 242);
            this.mainPanel.TabIndex = 2;
            // 
            // iconQuestion
            // 
            this.iconQuestion.Location = new System.Drawing.Point(264, 221);
            this.iconQuestion.Name = "iconQuestion";
            this.iconQuestion.Size = new System.Drawing.Size(16, 16);
            this.iconQuestion.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.iconQuestion.TabIndex = 20;
            this.iconQuestion.TabStop = false;
            // 
            // cbShowNotesInReport
            // 
            this.cbShowNotesInReport.AutoSize = true;
            this.cbShowNotesInReport.Location = new System.Drawing.Point(10, 222);
            this.cbShowNotesInReport.Name = "cbShowNotesInReport";
            this.cbShowNotesInReport.Size = new System.Drawing.Size(248, 17);
            this.cbShowNotesInReport.TabIndex = 19;
            this.cbShowNotesInReport.Text = "Показывать текст примечания в отчете АУ";
            this.cbShowNotesInReport.UseVisualStyleBackColor = true;
            // 
            // currencyLabel
            // 
            this.currencyLabel.AutoSize = true;
            this.currencyLabel.Location = new System.Drawing.Point(347, 107);
            this.currencyLabel.Name = "Label3";
            this.currencyLabel.Size = new System.Drawing.Size(29, 13);
            this.currencyLabel.TabIndex = 16;
            this.currencyLabel.Text = "руб.";
            // 
            // notesTextBox
            // 
            this.notesTextBox.Location = new System.Drawing.Point(10, 147);
            this.notesTextBox.Multiline = true;
            this.notesTextBox.Name = "txtNotes";
            this.notesTextBox.Size = new System.Drawing.Size(439, 69);
            this.notesTextBox.TabIndex = 15;
            // 
            // notesLabel
            // 
            this.notesLabel.AutoSize = true;
            this.notesLabel.Location = new System.Drawing.Point(10, 129);
            this.notesLabel.Name = "Label2";
            this.notesLabel.Size = new System.Drawing.Size(72, 13);
            this.notesLabel.TabIndex = 14;
            this.notesLabel.Text = "Примечание:";
            // 
            // debtorConfirmLabel
            // 
            this.debtorConfirmLabel.AutoSize = true;
            this.debtorConfirmLabel.Location = new System.Drawing.Point(28, 107);
            this.debtorConfirmLabel.Name = "Label1";
            this.debtorConfirmLabel.Size = new System.Drawing.Size(193, 13);
            this.debtorConfirmLabel.TabIndex = 12;
            this.debtorConfirmLabel.Text = "дебитор подтвердил долг на сумму:";
            // 
            // answerReceivedDateBox
            // 
            this.answerReceivedDateBox.Location = new System.Drawing.Point(227, 77);
            this.answerReceivedDateBox.Mask = "00/00/0000";
            this.answerReceivedDateBox.Name = "mtbAnswerReceivedDate";
            this.answerReceivedDateBox.Size = new System.Drawing.Size(96, 21);
            this.answerReceivedDateBox.TabIndex = 11;
            this.answerReceivedDateBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.answerReceivedDateBox.Click += new System.EventHandler(this.mtbDateSend_GotFocus);
            this.answerReceivedDateBox.Enter += new System.EventHandler(this.mtbDateSend_GotFocus);
            // 
            // sendDateBox
            // 
            this.sendDateBox.Location = new System.Drawing.Point(227, 50);
            this.sendDateBox.Mask = "00/00/0000";
            this.sendDateBox.Name = "mtbDateSend";
            this.sendDateBox.Size = new System.Drawing.Size(96, 21);
            this.sendDateBox.TabIndex = 10;
            this.sendDateBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.sendDateBox.Click += new System.EventHandler(this.mtbDateSend_GotFocus);
            this.sendDateBox.Enter += new System.EventHandler(this.mtbDateSend_GotFocus);
            // 
            // isAnswerReceivedCheck
            // 
            this.isAnswerReceivedCheck.AutoSize = true;
            this.isAnswerReceivedCheck.Location = new System.Drawing.Point(11, 77);
            this.isAnswerReceivedCheck.Name = "chbIsAnswerReceived";
            this.isAnswerReceivedCheck.Size = new System.Drawing.Size(154, 17);
            this.isAnswerReceivedCheck.TabIndex = 9;
            this.isAnswerReceivedCheck.Text = "Получен ответ дебитора";
            this.isAnswerReceivedCheck.UseVisualStyleBackColor = true;
            this.isAnswerReceivedCheck.CheckedChanged += new System.EventHandler(this.chbIsAnswerReceived_CheckedChanged);
            // 
            // isSendCheck
            // 
            this.isSendCheck.AutoSize = true;
            this.isSendCheck.Location = new System.Drawing.Point(11, 50);
            this.isSendCheck.Name = "chbIsSend";
            this.isSendCheck.Size = new System.Drawing.Size(143, 17);
            this.isSendCheck.TabIndex = 8;
            this.isSendCheck.Text = "Претензия отправлена";
            this.isSendCheck.UseVisualStyleBackColor = true;
            // 
            // pretenzionButton
            // 
            this.pretenzionButton.Location = new System.Drawing.Point(11, 11);
            this.pretenzionButton.Name = "btnPretenzion";
            this.pretenzionButton.Size = new System.Drawing.Size(437, 24);
            this.pretenzionButton.TabIndex = 7;
            this.pretenzionButton.Text = "Сформировать претензию";
            this.pretenzionButton.UseVisualStyleBackColor = true;
            this.pretenzionButton.Click += new System.EventHandler(this.btnPretenzion_Click);
            // 
            // buttonPanel
            // 
            this.buttonPanel.Controls.Add(this.okButton);
            this.buttonPanel.Controls.Add(this.cancelButton);
            this.buttonPanel.Location = new System.Drawing.Point(2, 244);
            this.buttonPanel.Name = "panel3";
            this.buttonPanel.Size = new System.Drawing.Size(460, 35);
            this.buttonPanel.TabIndex = 3;
            // 
            // okButton
            // 
            this.okButton.Location = new System.Drawing.Point(247, 7);
            this.okButton.Name = "btnOk";
            this.okButton.Size = new System.Drawing.Size(99, 24);
            this.okButton.TabIndex = 0;
            this.okButton.Text = "ОК";
            this.okButton.UseVisualStyleBackColor = true;
            this.okButton.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // cancelButton
            // 
            this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.cancelButton.Location = new System.Drawing.Point(350, 7);
            this.cancelButton.Name = "btnCancel";
            this.cancelButton.Size = new System.Drawing.Size(99, 24);
            this.cancelButton.TabIndex = 1;
            this.cancelButton.Text = "Отмена";
            this.cancelButton.UseVisualStyleBackColor = true;
            // 
            // answerReceivedDatePicker
            // 
            this.answerReceivedDatePicker.DateFormat = OBVEVO.Common.Util.DateFormat.Short;
            this.answerReceivedDatePicker.Location = new System.Drawing.Point(328, 77);
            this.answerReceivedDatePicker.Name = "dpAnswerReceivedDate";
            this.answerReceivedDatePicker.Size = new System.Drawing.Size(16, 16);
            this.answerReceivedDatePicker.TabIndex = 18;
            // 
            // sendDatePicker
            // 
            this.sendDatePicker.DateFormat = OBVEVO.Common.Util.DateFormat.Short;
            this.sendDatePicker.Location = new System.Drawing.Point(328, 51);
            this.sendDatePicker.Name = "dpDateSend";
            this.sendDatePicker.Size = new System.Drawing.Size(16, 16);
            this.sendDatePicker.TabIndex = 17;
            // 
            // approvedSummTextBox
            // 
            this.approvedSummTextBox.Location = new System.Drawing.Point(227, 104);
            this.approvedSummTextBox.Name = "txtApprovedSumm";
            this.approvedSummTextBox.Size = new System.Drawing.Size(117, 21);
            this.approvedSummTextBox.TabIndex = 13;
            this.approvedSummTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // FormPretenzionProps
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(462, 282);
            this.Controls.Add(this.buttonPanel);
            this.Controls.Add(this.mainPanel);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormPretenzionProps";
            this.ShowIcon = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Претензионная работа";
            this.Load += new System.EventHandler(this.FormPretenzionProps_Load);
            this.mainPanel.ResumeLayout(false);
            this.mainPanel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iconQuestion)).EndInit();
            this.buttonPanel.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

        private System.ComponentModel.IContainer components = null;
        internal System.Windows.Forms.Panel mainPanel;
        internal OBVEVO.Common.DatePicker answerReceivedDatePicker;
        internal OBVEVO.Common.DatePicker sendDatePicker;
        internal System.Windows.Forms.Label currencyLabel;
        internal System.Windows.Forms.TextBox notesTextBox;
        internal System.Windows.Forms.Label notesLabel;
        internal OBVEVO.Common.CurrencyTextBox approvedSummTextBox;
        internal System.Windows.Forms.Label debtorConfirmLabel;
        internal System.Windows.Forms.MaskedTextBox answerReceivedDateBox;
        internal System.Windows.Forms.MaskedTextBox sendDateBox;
        /// <summary>
        /// Its state drives whether the answer date box, its picker and the approved sum are
        /// enabled.
        /// </summary>
        internal System.Windows.Forms.CheckBox isAnswerReceivedCheck;
        internal System.Windows.Forms.CheckBox isSendCheck;
        internal System.Windows.Forms.Button pretenzionButton;
        internal System.Windows.Forms.Panel buttonPanel;
        internal System.Windows.Forms.Button cancelButton;
        internal System.Windows.Forms.Button okButton;
        private System.Windows.Forms.CheckBox cbShowNotesInReport;
        public System.Windows.Forms.PictureBox iconQuestion;
        private System.Windows.Forms.ToolTip tltpHelp;
    }
}
