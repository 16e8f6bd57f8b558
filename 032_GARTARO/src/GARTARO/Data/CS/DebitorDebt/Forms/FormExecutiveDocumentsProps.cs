/*
 * Edits the enforcement-document details of a debtor debt in a modal dialog and returns them as a
 * JSON string. One constructor opens it empty. The other deserializes an existing
 * DebtExecutiveDocumentsData JSON and fills the controls from it. Each edit of the three masked
 * date boxes re-runs ValidateControls, which enables OK only while the validator accepts all
 * dates. OK builds a new DebtExecutiveDocumentsData from the controls, stores its JSON in
 * executiveDocumentsData and closes with DialogResult.OK. The two document buttons pick a blank
 * depending on _isPhysical, look up its action for the procedure and open it through the bridge;
 * Load enables them only when _isProcedureKPOrRI is set.
 */
using System;
using System.Windows.Forms;
using OBVEVO.Common.CS;
using static OBVEVO.Common.Util;
using OBVEVO.Data;
using GARTARO.Data.CS.DebitorDebt.Model;
using GARTARO.Domain.DebtorDebt;
using OBVEVO.UIBase;
using Newtonsoft.Json;
using OBVEVO.Data.BO;

namespace GARTARO.Data.CS.DebitorDebt.Forms
{
    public class FormExecutiveDocumentsProps : Form
    {
        /// <summary>
        /// Replaced with a fresh ValidationContext on every ValidateControls call, so it only
        /// reflects the latest check.
        /// </summary>
        protected ValidationContext _validator;
        // Признак физического лица
        private bool _isPhysical;
        // Идентификатор процедуры
        private System.Guid _procedureId;
        // Идентификатор вторичного ключа типа процедуры
        private System.Guid _manProcId;
        // Экземпляр моста дебиторской задолженности
        private IDebtorDebtBridge _debtorDebtBridge;
        // Идентификатор дебиторской задолженности
        private System.Guid _debitorDebtId;
        /// <summary>
        /// Readonly and set in both constructors; read once in the Load handler to enable or
        /// disable the two document buttons.
        /// </summary>
        private readonly bool _isProcedureKPOrRI;

        /// <summary>
        /// Container that owns toolTip1 (it is constructed with it), released in Dispose.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.CheckBox chbIsExecutiveListReceived;
        private System.Windows.Forms.TextBox txtNotes;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.Button btnGenerateStatement;
        private System.Windows.Forms.Label label5;
        /// <summary>
        /// Its Text is saved unchanged into the string ExecutiveListSum, with no parsing here.
        /// </summary>
        private OBVEVO.Common.CurrencyTextBox txtExecutiveListSum;
        private System.Windows.Forms.Label label4;
        private OBVEVO.Common.DatePicker datePicker1;
        private System.Windows.Forms.MaskedTextBox mtbDocDate;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.TextBox txtDocNumber;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.TextBox txtDocSeries;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnOk;
        private System.Windows.Forms.TextBox txtEndReason;
        private System.Windows.Forms.Label lblEndReason;
        private OBVEVO.Common.DatePicker dtpEnforcementProceedingsCompleted;
        private System.Windows.Forms.MaskedTextBox mtbEnforcementProceedingsCompleted;
        private System.Windows.Forms.Label lblEnforcementProceedingsCompleted;
        private System.Windows.Forms.CheckBox chbEnforcementProceedingsCompleted;
        private System.Windows.Forms.Button btnRequestForEnforcementProceedings;
        private System.Windows.Forms.TextBox txtNameOfTheBailiff;
        private System.Windows.Forms.Label lblNameOfTheBailiff;
        private System.Windows.Forms.TextBox txtNumberOfEnforcementProceedings;
        private System.Windows.Forms.Label lblEnforcementProceedingsNumber;
        private OBVEVO.Common.DatePicker dtpDateOfInitiationOfEnforcementProceedings;
        private System.Windows.Forms.MaskedTextBox mtbDateOfInitiationOfEnforcementProceedings;
        private System.Windows.Forms.Label lblDateOfInitiationOfEnforcementProceedings;
        private System.Windows.Forms.CheckBox chbEnforcementProceedingsInitiated;
        private System.Windows.Forms.TableLayoutPanel tplMain;
        private System.Windows.Forms.TableLayoutPanel tlpButtons;
        private System.Windows.Forms.TableLayoutPanel tlpExecutiveDocumentsProps;
        /// <summary>
        /// Mapped to IsNotesShown in both directions; iconQuestion next to it explains where the
        /// note appears.
        /// </summary>
        private System.Windows.Forms.CheckBox cbShowInReport;
        private System.Windows.Forms.PictureBox iconQuestion;
        private System.Windows.Forms.ToolTip toolTip1;

        /// <summary>
        /// Result for the caller: stays string.Empty unless OK is clicked, even when the form was
        /// opened with existing data, so Cancel yields an empty string.
        /// </summary>
        public string executiveDocumentsData = string.Empty;

        /// <summary>
        /// Конструктор для отрытия окна добавления исполнительных документов в дебиторской задолженности.
        /// </summary>
        /// <param name="isPhysical">Физ. лицо или нет</param>
        /// <param name="procedureId">Идентификатор процедуры</param>
        /// <param name="manProcId">Идентификатор вторичного ключа процедуры</param>
        /// <param name="debtorDebtBridge">Экземпляр моста дебиторской задолженности</param>
        public FormExecutiveDocumentsProps(bool isPhysical, System.Guid procedureId, System.Guid manProcId, IDebtorDebtBridge debtorDebtBridge, bool isProcedureKPOrRI, Guid debitorDebtId)
        {
            // InitializeControlsBehavior subscribes to controls created here, so it must run after
            // InitializeComponent.
            InitializeComponent();

            InitializeControlsBehavior();

            _isPhysical = isPhysical;
            _debtorDebtBridge = debtorDebtBridge;
            _manProcId = manProcId;
            _procedureId = procedureId;
            _procedureId = procedureId;
            _debitorDebtId = debitorDebtId;
            _isProcedureKPOrRI = isProcedureKPOrRI;
        }

        /// <summary>
        /// Конструктор для отрытия окна редактирования исполнительных документов в дебиторской задолженности.
        /// </summary>
        /// <param name="isPhysical">Физ. лицо или нет</param>
        /// <param name="procedureId">Идентификатор процедуры</param>
        /// <param name="manProcId">Идентификатор вторичного ключа процедуры</param>
        /// <param name="debtorDebtBridge">Экземпляр моста дебиторской задолженности</param>
        public FormExecutiveDocumentsProps(string executiveDocumentsData, bool isPhysical, System.Guid procedureId, System.Guid manProcId, IDebtorDebtBridge debtorDebtBridge, bool isProcedureKPOrRI, Guid debitorDebtId)
        {
            // Parsed before any control exists; malformed JSON makes JsonConvert throw here,
            // before any control is created.
            var executiveDocumentsDataJson = JsonConvert.DeserializeObject<DebtExecutiveDocumentsData>(executiveDocumentsData);

            // The TextChanged handlers attached next are already active when the date boxes are
            // filled below, so each assigned date re-runs ValidateControls and OK ends up
            // reflecting the loaded values.
            InitializeComponent();

            InitializeControlsBehavior();

            _isPhysical = isPhysical;
            _debtorDebtBridge = debtorDebtBridge;
            _manProcId = manProcId;
            _procedureId = procedureId;
            _procedureId = procedureId;
            _debitorDebtId = debitorDebtId;
            _isProcedureKPOrRI = isProcedureKPOrRI;

            chbIsExecutiveListReceived.Checked = executiveDocumentsDataJson.IsExecutiveListReceived;
            // An empty stored date is skipped so the masked box keeps its blank mask instead of
            // receiving an empty assignment.
            if (executiveDocumentsDataJson.DocDate != string.Empty)
            {
                mtbDocDate.Text = executiveDocumentsDataJson.DocDate;
            }

            txtDocSeries.Text = executiveDocumentsDataJson.DocSeries;
            txtDocNumber.Text = executiveDocumentsDataJson.DocNumber;
            txtExecutiveListSum.Text = executiveDocumentsDataJson.ExecutiveListSum;
            txtNotes.Text = executiveDocumentsDataJson.Notes;
            chbEnforcementProceedingsInitiated.Checked = executiveDocumentsDataJson.IsEnforcementProceedingsInitiated;
            if (executiveDocumentsDataJson.DateOfInitiationOfEnforcementProceedings != string.Empty)
            {
                mtbDateOfInitiationOfEnforcementProceedings.Text = executiveDocumentsDataJson.DateOfInitiationOfEnforcementProceedings;
            }

            txtNumberOfEnforcementProceedings.Text = executiveDocumentsDataJson.NumberOfEnforcementProceedings;
            txtNameOfTheBailiff.Text = executiveDocumentsDataJson.NameOfTheBailiff;
            chbEnforcementProceedingsCompleted.Checked = executiveDocumentsDataJson.IsEnforcementProceedingsCompleted;
            if (executiveDocumentsDataJson.DateOfCompletionOfTheEnforcementProceedings != string.Empty)
            {
                mtbEnforcementProceedingsCompleted.Text = executiveDocumentsDataJson.DateOfCompletionOfTheEnforcementProceedings;
            }

            txtEndReason.Text = executiveDocumentsDataJson.EndReason;
            // The notes flag is restored last; no handler depends on it, so its position in this
            // sequence does not matter.
            cbShowInReport.Checked = executiveDocumentsDataJson.IsNotesShown;
        }

        /// <summary>
        /// Each date is kept only if ValidationContext.DateIsValid accepts the box; it is then
        /// re-parsed with DateTime.Parse and rewritten by ToShortDateString in the current culture,
        /// otherwise it is stored as string.Empty, the same value the edit constructor treats as
        /// "no date".
        /// </summary>
        public void btnOk_Click(object sender, EventArgs e)
        {
            DebtExecutiveDocumentsData executiveDocumentsDataJson = new DebtExecutiveDocumentsData
            {
                IsExecutiveListReceived = chbIsExecutiveListReceived.Checked,
                DocDate = ValidationContext.DateIsValid(mtbDocDate, false) ? DateTime.Parse(mtbDocDate.Text).ToShortDateString() : string.Empty,
                DocSeries = txtDocSeries.Text,
                DocNumber = txtDocNumber.Text,
                ExecutiveListSum = txtExecutiveListSum.Text,
                Notes = txtNotes.Text,
                IsNotesShown = cbShowInReport.Checked,
                IsEnforcementProceedingsInitiated = chbEnforcementProceedingsInitiated.Checked,
                DateOfInitiationOfEnforcementProceedings = ValidationContext.DateIsValid(mtbDateOfInitiationOfEnforcementProceedings, false) ? DateTime.Parse(mtbDateOfInitiationOfEnforcementProceedings.Text).ToShortDateString() : string.Empty,
                NumberOfEnforcementProceedings = txtNumberOfEnforcementProceedings.Text,
                NameOfTheBailiff = txtNameOfTheBailiff.Text,
                IsEnforcementProceedingsCompleted = chbEnforcementProceedingsCompleted.Checked,
                DateOfCompletionOfTheEnforcementProceedings = ValidationContext.DateIsValid(mtbEnforcementProceedingsCompleted, false) ? DateTime.Parse(mtbEnforcementProceedingsCompleted.Text).ToShortDateString() : string.Empty,
                EndReason = txtEndReason.Text
            };
            // The serialized form is what the edit constructor expects back, so a saved result can
            // be passed straight into it on the next edit.
            executiveDocumentsData = JsonConvert.SerializeObject(executiveDocumentsDataJson);
            // Setting DialogResult tells the caller of ShowDialog that executiveDocumentsData now
            // holds data.
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        public void btnGenerateStatement_Click(object sender, EventArgs e)
        {
            // Blank used for a non-physical debtor; only the two ids in this method are chosen
            // between.
            Guid documentBlankId = new Guid("{000027B1-0000-0000-0000-000000000000}");

            // Для физ.лица используется отдельный бланк документа
            if (_isPhysical)
            {
                documentBlankId = new Guid("{00002956-0000-0000-0000-000000000000}");
            }

            // Finds the action document that uses this blank within the current procedure; with no
            // match the click does nothing and shows no message.
            var actionDocumentDS = ActionDocumentBO.GetByDocumentAndProcedure(_procedureId, documentBlankId);
            if (actionDocumentDS.ActionDocument.Count == 0)
                return;

            // Only the first matching row's action_id is used, and this form is passed along with
            // the procedure key and debt id.
            _debtorDebtBridge.OpenDocumentForm(documentBlankId,
                                               actionDocumentDS.ActionDocument[0].action_id,
                                               _manProcId,
                                               this,
                                               _debitorDebtId);
        }

        /// <summary>
        /// Устанавливает курсор в начало поля, если дата в нем не введена
        /// </summary>
        private void ClearMaskedTextBox(object sender, EventArgs e)
        {
            // Fires on Click and Enter of each date box; a cast that fails leaves mtb null and
            // nothing happens.
            MaskedTextBox mtb = sender as MaskedTextBox;

            // "  .  ." is the Text of a date box with no digits typed: the mask's "/" is shown as
            // the culture's date separator and unfilled positions come back as spaces.
            if (mtb != null && mtb.Text == "  .  .")
            {
                // Deferred with BeginInvoke so the caret is moved after the click or focus
                // handling has placed it, otherwise that handling would override Select(0, 0).
                this.BeginInvoke(new MethodInvoker(delegate
                {
                    mtb.Select(0, 0);
                }));
            }
        }

        private void InitializeControlsBehavior()
        {
            // All three date boxes feed the same validation, so any one invalid date disables OK.
            mtbDocDate.TextChanged += new EventHandler(ValidateControls);
            mtbEnforcementProceedingsCompleted.TextChanged += new EventHandler(ValidateControls);
            mtbDateOfInitiationOfEnforcementProceedings.TextChanged += new EventHandler(ValidateControls);
            // Run once with null arguments to set OK's initial state; ValidateControls ignores
            // both arguments.
            ValidateControls(null, null);
        }

        /// <summary>
        /// Rebuilds the validation from scratch for the three date boxes and copies the overall
        /// Validated result into btnOk.Enabled.
        /// </summary>
        public void ValidateControls(object sender, EventArgs e)
        {
            _validator = new ValidationContext();
            _validator.Initialize();
            _validator.MarkValid(mtbDocDate);
            _validator.ValidateDate(mtbDocDate, false);
            _validator.ValidateDate(mtbDateOfInitiationOfEnforcementProceedings, false);
            _validator.ValidateDate(mtbEnforcementProceedingsCompleted, false);
            btnOk.Enabled = _validator.Validated;
        }

        private void btnRequestForEnforcementProceedings_Click(object sender, EventArgs e)
        {
            // Same flow as btnGenerateStatement_Click, with its own pair of blanks for the
            // progress request.
            Guid documentBlankId = new Guid("{0000298C-0000-0000-0000-000000000000}");

            // Для физ.лица используется отдельный бланк документа
            if (_isPhysical)
            {
                documentBlankId = new Guid("{0000298B-0000-0000-0000-000000000000}");
            }

            var actionDocumentDS = ActionDocumentBO.GetByDocumentAndProcedure(_procedureId, documentBlankId);
            if (actionDocumentDS.ActionDocument.Count == 0)
                return;

            _debtorDebtBridge.OpenDocumentForm(documentBlankId,
                                               actionDocumentDS.ActionDocument[0].action_id,
                                               _manProcId,
                                               this,
                                               _debitorDebtId);
        }

        /// <summary>
        /// Кнопки формирования документов доступны только в процедурах КП и РИ
        /// </summary>
        private void FormKDebtProps_Load(object sender, EventArgs e)
        {
            // Both document buttons follow the single flag; their handlers do no check of their
            // own, so the Enabled state is what keeps them from running for other procedures.
            if (_isProcedureKPOrRI)
            {
                btnGenerateStatement.Enabled = true;
                btnRequestForEnforcementProceedings.Enabled = true;
            }
            else
            {
                btnGenerateStatement.Enabled = false;
                btnRequestForEnforcementProceedings.Enabled = false;
            }

            // Hint setup runs on Load rather than in the constructors, so it happens once the form
            // is first shown.
            InitializeHint();
        }

        private void InitializeHint()
        {
            iconQuestion.Image = IconList.GetImage("help_icon.png");
            // 10000 ms keeps the three-line hint visible for ten seconds instead of the ToolTip's
            // shorter default.
            toolTip1.AutoPopDelay = 10000;

            toolTip1.SetToolTip(
                iconQuestion,
                "При установленной галочке текст примечания отобразиться в таблице с дебиторской задолженностью." 
                    + "\nВ процедурах РИ, УД примечание отобразиться в колонке \"Меры, принятые по взысканию\"." 
                    + "\nВ процедурах КП, ОД, ВУ примечание отобразиться в колонке \"Примечание\".");
        }

        /// <summary>
        /// Disposing components also disposes toolTip1; the child controls are disposed by
        /// base.Dispose.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the layout: tplMain stacks the 9-column, 12-row field grid over the OK/Cancel
        /// row. Column 4 and the last grid row take the spare space. Cancel carries
        /// DialogResult.Cancel and is the form's CancelButton, so Esc closes without touching
        /// executiveDocumentsData; OK is the AcceptButton and is wired to btnOk_Click.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.datePicker1 = new OBVEVO.Common.DatePicker();
            this.chbIsExecutiveListReceived = new System.Windows.Forms.CheckBox();
            this.txtExecutiveListSum = new OBVEVO.Common.CurrencyTextBox();
            this.label5 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.btnGenerateStatement = new System.Windows.Forms.Button();
            this.label1 = new System.Windows.Forms.Label();
            this.txtDocSeries = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.txtDocNumber = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.mtbDocDate = new System.Windows.Forms.MaskedTextBox();
            this.txtEndReason = new System.Windows.Forms.TextBox();
            this.lblEndReason = new System.Windows.Forms.Label();
            this.dtpEnforcementProceedingsCompleted = new OBVEVO.Common.DatePicker();
            this.mtbEnforcementProceedingsCompleted = new System.Windows.Forms.MaskedTextBox();
            this.lblEnforcementProceedingsCompleted = new System.Windows.Forms.Label();
            this.chbEnforcementProceedingsCompleted = new System.Windows.Forms.CheckBox();
            this.btnRequestForEnforcementProceedings = new System.Windows.Forms.Button();
            this.txtNameOfTheBailiff = new System.Windows.Forms.TextBox();
            this.lblNameOfTheBailiff = new System.Windows.Forms.Label();
            this.txtNumberOfEnforcementProceedings = new System.Windows.Forms.TextBox();
            this.lblEnforcementProceedingsNumber = new System.Windows.Forms.Label();
            this.dtpDateOfInitiationOfEnforcementProceedings = new OBVEVO.Common.DatePicker();
            this.mtbDateOfInitiationOfEnforcementProceedings = new System.Windows.Forms.MaskedTextBox();
            this.lblDateOfInitiationOfEnforcementProceedings = new System.Windows.Forms.Label();
            this.chbEnforcementProceedingsInitiated = new System.Windows.Forms.CheckBox();
            this.txtNotes = new System.Windows.Forms.TextBox();
            this.label6 = new System.Windows.Forms.Label();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnOk = new System.Windows.Forms.Button();
            this.tplMain = new System.Windows.Forms.TableLayoutPanel();
            this.tlpExecutiveDocumentsProps = new System.Windows.Forms.TableLayoutPanel();
            this.cbShowInReport = new System.Windows.Forms.CheckBox();
            this.iconQuestion = new System.Windows.Forms.PictureBox();
            this.tlpButtons = new System.Windows.Forms.TableLayoutPanel();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.tplMain.SuspendLayout();
            this.tlpExecutiveDocumentsProps.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iconQuestion)).BeginInit();
            this.tlpButtons.SuspendLayout();
            this.SuspendLayout();
            // 
            // datePicker1
            // 
            this.datePicker1.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.datePicker1.DateFormat = OBVEVO.Common.Util.DateFormat.Short;
            this.datePicker1.Location = new System.Drawing.Point(588, 5);
            this.datePicker1.Name = "datePicker1";
            this.datePicker1.Size = new System.Drawing.Size(16, 16);
            this.datePicker1.TabIndex = 7;
            // 
            // chbIsExecutiveListReceived
            // 
            this.tlpExecutiveDocumentsProps.SetColumnSpan(this.chbIsExecutiveListReceived, 2);
            this.chbIsExecutiveListReceived.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chbIsExecutiveListReceived.Location = new System.Drawing.Point(2, 3);
            this.chbIsExecutiveListReceived.Margin = new System.Windows.Forms.Padding(2, 3, 2, 0);
            this.chbIsExecutiveListReceived.Name = "chbIsExecutiveListReceived";
            this.chbIsExecutiveListReceived.Size = new System.Drawing.Size(200, 24);
            this.chbIsExecutiveListReceived.TabIndex = 0;
            this.chbIsExecutiveListReceived.Text = "Получен исполнительный лист";
            this.chbIsExecutiveListReceived.UseVisualStyleBackColor = true;
            // 
            // txtExecutiveListSum
            // 
            this.tlpExecutiveDocumentsProps.SetColumnSpan(this.txtExecutiveListSum, 3);
            this.txtExecutiveListSum.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtExecutiveListSum.Location = new System.Drawing.Point(257, 30);
            this.txtExecutiveListSum.Name = "txtExecutiveListSum";
            this.txtExecutiveListSum.Size = new System.Drawing.Size(186, 21);
            this.txtExecutiveListSum.TabIndex = 9;
            this.txtExecutiveListSum.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.tlpExecutiveDocumentsProps.SetColumnSpan(this.label5, 2);
            this.label5.Dock = System.Windows.Forms.DockStyle.Fill;
            this.label5.Location = new System.Drawing.Point(448, 29);
            this.label5.Margin = new System.Windows.Forms.Padding(2, 2, 5, 2);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(132, 23);
            this.label5.TabIndex = 10;
            this.label5.Text = "рублей";
            this.label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.tlpExecutiveDocumentsProps.SetColumnSpan(this.label4, 3);
            this.label4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.label4.Location = new System.Drawing.Point(25, 27);
            this.label4.Margin = new System.Windows.Forms.Padding(25, 0, 3, 0);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(226, 27);
            this.label4.TabIndex = 8;
            this.label4.Text = "Сумма долга по исполнительному листу";
            this.label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnGenerateStatement
            // 
            this.tlpExecutiveDocumentsProps.SetColumnSpan(this.btnGenerateStatement, 7);
            this.btnGenerateStatement.Dock = System.Windows.Forms.DockStyle.Fill;
            this.btnGenerateStatement.Location = new System.Drawing.Point(25, 57);
            this.btnGenerateStatement.Margin = new System.Windows.Forms.Padding(25, 3, 3, 15);
            this.btnGenerateStatement.Name = "btnGenerateStatement";
            this.btnGenerateStatement.Size = new System.Drawing.Size(455, 23);
            this.btnGenerateStatement.TabIndex = 11;
            this.btnGenerateStatement.Text = "Сформировать заявление о возбуждении исполнительного производства ";
            this.btnGenerateStatement.UseVisualStyleBackColor = true;
            this.btnGenerateStatement.Click += new System.EventHandler(this.btnGenerateStatement_Click);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.label1.Location = new System.Drawing.Point(206, 2);
            this.label1.Margin = new System.Windows.Forms.Padding(2);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(46, 23);
            this.label1.TabIndex = 1;
            this.label1.Text = "Серия";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // txtDocSeries
            // 
            this.txtDocSeries.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtDocSeries.Location = new System.Drawing.Point(257, 3);
            this.txtDocSeries.Name = "txtDocSeries";
            this.txtDocSeries.Size = new System.Drawing.Size(40, 21);
            this.txtDocSeries.TabIndex = 2;
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.label2.Location = new System.Drawing.Point(302, 2);
            this.label2.Margin = new System.Windows.Forms.Padding(2);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(38, 23);
            this.label2.TabIndex = 3;
            this.label2.Text = "Номер";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // txtDocNumber
            // 
            this.txtDocNumber.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtDocNumber.Location = new System.Drawing.Point(345, 3);
            this.txtDocNumber.Name = "txtDocNumber";
            this.txtDocNumber.Size = new System.Drawing.Size(98, 21);
            this.txtDocNumber.TabIndex = 4;
            this.txtDocNumber.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.label3.Location = new System.Drawing.Point(448, 2);
            this.label3.Margin = new System.Windows.Forms.Padding(2);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(33, 23);
            this.label3.TabIndex = 5;
            this.label3.Text = "Дата";
            this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // mtbDocDate
            // 
            this.mtbDocDate.Location = new System.Drawing.Point(486, 3);
            this.mtbDocDate.Mask = "00/00/0000";
            this.mtbDocDate.Name = "mtbDocDate";
            this.mtbDocDate.Size = new System.Drawing.Size(96, 21);
            this.mtbDocDate.TabIndex = 6;
            this.mtbDocDate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.mtbDocDate.Click += new System.EventHandler(this.ClearMaskedTextBox);
            this.mtbDocDate.Enter += new System.EventHandler(this.ClearMaskedTextBox);
            // 
            // txtEndReason
            // 
            this.tlpExecutiveDocumentsProps.SetColumnSpan(this.txtEndReason, 8);
            this.txtEndReason.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtEndReason.Location = new System.Drawing.Point(156, 247);
            this.txtEndReason.Name = "txtEndReason";
            this.txtEndReason.Size = new System.Drawing.Size(448, 21);
            this.txtEndReason.TabIndex = 28;
            // 
            // lblEndReason
            // 
            this.lblEndReason.AutoSize = true;
            this.lblEndReason.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblEndReason.Location = new System.Drawing.Point(25, 246);
            this.lblEndReason.Margin = new System.Windows.Forms.Padding(25, 2, 5, 2);
            this.lblEndReason.Name = "lblEndReason";
            this.lblEndReason.Size = new System.Drawing.Size(123, 23);
            this.lblEndReason.TabIndex = 27;
            this.lblEndReason.Text = "Основание окончания:";
            this.lblEndReason.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // dtpEnforcementProceedingsCompleted
            // 
            this.dtpEnforcementProceedingsCompleted.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.dtpEnforcementProceedingsCompleted.DateFormat = OBVEVO.Common.Util.DateFormat.Short;
            this.dtpEnforcementProceedingsCompleted.Location = new System.Drawing.Point(588, 222);
            this.dtpEnforcementProceedingsCompleted.Name = "dtpEnforcementProceedingsCompleted";
            this.dtpEnforcementProceedingsCompleted.Size = new System.Drawing.Size(16, 16);
            this.dtpEnforcementProceedingsCompleted.TabIndex = 26;
            // 
            // mtbEnforcementProceedingsCompleted
            // 
            this.mtbEnforcementProceedingsCompleted.Location = new System.Drawing.Point(486, 220);
            this.mtbEnforcementProceedingsCompleted.Mask = "00/00/0000";
            this.mtbEnforcementProceedingsCompleted.Name = "mtbEnforcementProceedingsCompleted";
            this.mtbEnforcementProceedingsCompleted.Size = new System.Drawing.Size(96, 21);
            this.mtbEnforcementProceedingsCompleted.TabIndex = 25;
            this.mtbEnforcementProceedingsCompleted.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.mtbEnforcementProceedingsCompleted.Click += new System.EventHandler(this.ClearMaskedTextBox);
            this.mtbEnforcementProceedingsCompleted.Enter += new System.EventHandler(this.ClearMaskedTextBox);
            // 
            // lblEnforcementProceedingsCompleted
            // 
            this.lblEnforcementProceedingsCompleted.AutoSize = true;
            this.lblEnforcementProceedingsCompleted.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblEnforcementProceedingsCompleted.Location = new System.Drawing.Point(448, 219);
            this.lblEnforcementProceedingsCompleted.Margin = new System.Windows.Forms.Padding(2);
            this.lblEnforcementProceedingsCompleted.Name = "lblEnforcementProceedingsCompleted";
            this.lblEnforcementProceedingsCompleted.Size = new System.Drawing.Size(33, 23);
            this.lblEnforcementProceedingsCompleted.TabIndex = 24;
            this.lblEnforcementProceedingsCompleted.Text = "Дата";
            this.lblEnforcementProceedingsCompleted.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // chbEnforcementProceedingsCompleted
            // 
            this.tlpExecutiveDocumentsProps.SetColumnSpan(this.chbEnforcementProceedingsCompleted, 6);
            this.chbEnforcementProceedingsCompleted.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chbEnforcementProceedingsCompleted.Location = new System.Drawing.Point(2, 220);
            this.chbEnforcementProceedingsCompleted.Margin = new System.Windows.Forms.Padding(2, 3, 2, 0);
            this.chbEnforcementProceedingsCompleted.Name = "chbEnforcementProceedingsCompleted";
            this.chbEnforcementProceedingsCompleted.Size = new System.Drawing.Size(442, 24);
            this.chbEnforcementProceedingsCompleted.TabIndex = 23;
            this.chbEnforcementProceedingsCompleted.Text = "Исполнительное производство окончено/прекращено";
            this.chbEnforcementProceedingsCompleted.UseVisualStyleBackColor = true;
            // 
            // btnRequestForEnforcementProceedings
            // 
            this.tlpExecutiveDocumentsProps.SetColumnSpan(this.btnRequestForEnforcementProceedings, 7);
            this.btnRequestForEnforcementProceedings.Dock = System.Windows.Forms.DockStyle.Fill;
            this.btnRequestForEnforcementProceedings.Location = new System.Drawing.Point(25, 179);
            this.btnRequestForEnforcementProceedings.Margin = new System.Windows.Forms.Padding(25, 3, 3, 15);
            this.btnRequestForEnforcementProceedings.Name = "btnRequestForEnforcementProceedings";
            this.btnRequestForEnforcementProceedings.Size = new System.Drawing.Size(455, 23);
            this.btnRequestForEnforcementProceedings.TabIndex = 22;
            this.btnRequestForEnforcementProceedings.Text = "Сформировать запрос о ходе исполнительного производства";
            this.btnRequestForEnforcementProceedings.UseVisualStyleBackColor = true;
            this.btnRequestForEnforcementProceedings.Click += new System.EventHandler(this.btnRequestForEnforcementProceedings_Click);
            // 
            // txtNameOfTheBailiff
            // 
            this.tlpExecutiveDocumentsProps.SetColumnSpan(this.txtNameOfTheBailiff, 6);
            this.txtNameOfTheBailiff.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtNameOfTheBailiff.Location = new System.Drawing.Point(257, 152);
            this.txtNameOfTheBailiff.Name = "txtNameOfTheBailiff";
            this.txtNameOfTheBailiff.Size = new System.Drawing.Size(347, 21);
            this.txtNameOfTheBailiff.TabIndex = 21;
            // 
            // lblNameOfTheBailiff
            // 
            this.lblNameOfTheBailiff.AutoSize = true;
            this.tlpExecutiveDocumentsProps.SetColumnSpan(this.lblNameOfTheBailiff, 3);
            this.lblNameOfTheBailiff.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblNameOfTheBailiff.Location = new System.Drawing.Point(25, 149);
            this.lblNameOfTheBailiff.Margin = new System.Windows.Forms.Padding(25, 0, 3, 0);
            this.lblNameOfTheBailiff.Name = "lblNameOfTheBailiff";
            this.lblNameOfTheBailiff.Size = new System.Drawing.Size(226, 27);
            this.lblNameOfTheBailiff.TabIndex = 20;
            this.lblNameOfTheBailiff.Text = "ФИО судебного пристава-исполнителя";
            this.lblNameOfTheBailiff.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtNumberOfEnforcementProceedings
            // 
            this.tlpExecutiveDocumentsProps.SetColumnSpan(this.txtNumberOfEnforcementProceedings, 3);
            this.txtNumberOfEnforcementProceedings.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtNumberOfEnforcementProceedings.Location = new System.Drawing.Point(257, 125);
            this.txtNumberOfEnforcementProceedings.MaxLength = 100;
            this.txtNumberOfEnforcementProceedings.Name = "txtNumberOfEnforcementProceedings";
            this.txtNumberOfEnforcementProceedings.Size = new System.Drawing.Size(186, 21);
            this.txtNumberOfEnforcementProceedings.TabIndex = 19;
            // 
            // lblEnforcementProceedingsNumber
            // 
            this.lblEnforcementProceedingsNumber.AutoSize = true;
            this.tlpExecutiveDocumentsProps.SetColumnSpan(this.lblEnforcementProceedingsNumber, 3);
            this.lblEnforcementProceedingsNumber.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblEnforcementProceedingsNumber.Location = new System.Drawing.Point(25, 122);
            this.lblEnforcementProceedingsNumber.Margin = new System.Windows.Forms.Padding(25, 0, 3, 0);
            this.lblEnforcementProceedingsNumber.Name = "lblEnforcementProceedingsNumber";
            this.lblEnforcementProceedingsNumber.Size = new System.Drawing.Size(226, 27);
            this.lblEnforcementProceedingsNumber.TabIndex = 18;
            this.lblEnforcementProceedingsNumber.Text = "Номер исполнительного производства";
            this.lblEnforcementProceedingsNumber.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // dtpDateOfInitiationOfEnforcementProceedings
            // 
            this.dtpDateOfInitiationOfEnforcementProceedings.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.dtpDateOfInitiationOfEnforcementProceedings.DateFormat = OBVEVO.Common.Util.DateFormat.Short;
            this.dtpDateOfInitiationOfEnforcementProceedings.Location = new System.Drawing.Point(588, 100);
            this.dtpDateOfInitiationOfEnforcementProceedings.Name = "dtpDateOfInitiationOfEnforcementProceedings";
            this.dtpDateOfInitiationOfEnforcementProceedings.Size = new System.Drawing.Size(16, 16);
            this.dtpDateOfInitiationOfEnforcementProceedings.TabIndex = 17;
            // 
            // mtbDateOfInitiationOfEnforcementProceedings
            // 
            this.mtbDateOfInitiationOfEnforcementProceedings.Location = new System.Drawing.Point(486, 98);
            this.mtbDateOfInitiationOfEnforcementProceedings.Mask = "00/00/0000";
            this.mtbDateOfInitiationOfEnforcementProceedings.Name = "mtbDateOfInitiationOfEnforcementProceedings";
            this.mtbDateOfInitiationOfEnforcementProceedings.Size = new System.Drawing.Size(96, 21);
            this.mtbDateOfInitiationOfEnforcementProceedings.TabIndex = 16;
            this.mtbDateOfInitiationOfEnforcementProceedings.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.mtbDateOfInitiationOfEnforcementProceedings.Click += new System.EventHandler(this.ClearMaskedTextBox);
            this.mtbDateOfInitiationOfEnforcementProceedings.Enter += new System.EventHandler(this.ClearMaskedTextBox);
            // 
            // lblDateOfInitiationOfEnforcementProceedings
            // 
            this.lblDateOfInitiationOfEnforcementProceedings.AutoSize = true;
            this.lblDateOfInitiationOfEnforcementProceedings.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblDateOfInitiationOfEnforcementProceedings.Location = new System.Drawing.Point(448, 97);
            this.lblDateOfInitiationOfEnforcementProceedings.Margin = new System.Windows.Forms.Padding(2);
            this.lblDateOfInitiationOfEnforcementProceedings.Name = "lblDateOfInitiationOfEnforcementProceedings";
            this.lblDateOfInitiationOfEnforcementProceedings.Size = new System.Drawing.Size(33, 23);
            this.lblDateOfInitiationOfEnforcementProceedings.TabIndex = 15;
            this.lblDateOfInitiationOfEnforcementProceedings.Text = "Дата";
            this.lblDateOfInitiationOfEnforcementProceedings.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // chbEnforcementProceedingsInitiated
            // 
            this.tlpExecutiveDocumentsProps.SetColumnSpan(this.chbEnforcementProceedingsInitiated, 6);
            this.chbEnforcementProceedingsInitiated.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chbEnforcementProceedingsInitiated.Location = new System.Drawing.Point(2, 98);
            this.chbEnforcementProceedingsInitiated.Margin = new System.Windows.Forms.Padding(2, 3, 2, 0);
            this.chbEnforcementProceedingsInitiated.Name = "chbEnforcementProceedingsInitiated";
            this.chbEnforcementProceedingsInitiated.Size = new System.Drawing.Size(442, 24);
            this.chbEnforcementProceedingsInitiated.TabIndex = 14;
            this.chbEnforcementProceedingsInitiated.Text = "Исполнительное производство возбуждено";
            this.chbEnforcementProceedingsInitiated.UseVisualStyleBackColor = true;
            // 
            // txtNotes
            // 
            this.tlpExecutiveDocumentsProps.SetColumnSpan(this.txtNotes, 9);
            this.txtNotes.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtNotes.Location = new System.Drawing.Point(3, 311);
            this.txtNotes.Margin = new System.Windows.Forms.Padding(3, 0, 3, 3);
            this.txtNotes.Multiline = true;
            this.txtNotes.Name = "txtNotes";
            this.txtNotes.Size = new System.Drawing.Size(601, 70);
            this.txtNotes.TabIndex = 13;
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Dock = System.Windows.Forms.DockStyle.Fill;
            this.label6.Location = new System.Drawing.Point(2, 296);
            this.label6.Margin = new System.Windows.Forms.Padding(2, 25, 2, 2);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(149, 13);
            this.label6.TabIndex = 12;
            this.label6.Text = "Примечание";
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(542, 5);
            this.btnCancel.Margin = new System.Windows.Forms.Padding(5, 5, 10, 10);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 1;
            this.btnCancel.Text = "Отмена";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // btnOk
            // 
            this.btnOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOk.Location = new System.Drawing.Point(457, 5);
            this.btnOk.Margin = new System.Windows.Forms.Padding(5, 5, 5, 10);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(75, 23);
            this.btnOk.TabIndex = 0;
            this.btnOk.Text = "ОК";
            this.btnOk.UseVisualStyleBackColor = true;
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // tplMain
            // 
            this.tplMain.AutoSize = true;
            this.tplMain.ColumnCount = 1;
            this.tplMain.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tplMain.Controls.Add(this.tlpExecutiveDocumentsProps, 0, 0);
            this.tplMain.Controls.Add(this.tlpButtons, 0, 1);
            this.tplMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tplMain.Location = new System.Drawing.Point(0, 0);
            this.tplMain.Margin = new System.Windows.Forms.Padding(0);
            this.tplMain.Name = "tplMain";
            this.tplMain.RowCount = 2;
            this.tplMain.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tplMain.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tplMain.Size = new System.Drawing.Size(627, 462);
            this.tplMain.TabIndex = 2;
            // 
            // tlpExecutiveDocumentsProps
            // 
            this.tlpExecutiveDocumentsProps.AutoSize = true;
            this.tlpExecutiveDocumentsProps.ColumnCount = 9;
            this.tlpExecutiveDocumentsProps.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tlpExecutiveDocumentsProps.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tlpExecutiveDocumentsProps.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tlpExecutiveDocumentsProps.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tlpExecutiveDocumentsProps.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tlpExecutiveDocumentsProps.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tlpExecutiveDocumentsProps.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tlpExecutiveDocumentsProps.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tlpExecutiveDocumentsProps.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tlpExecutiveDocumentsProps.Controls.Add(this.txtNotes, 0, 10);
            this.tlpExecutiveDocumentsProps.Controls.Add(this.label6, 0, 9);
            this.tlpExecutiveDocumentsProps.Controls.Add(this.txtEndReason, 1, 8);
            this.tlpExecutiveDocumentsProps.Controls.Add(this.lblEnforcementProceedingsCompleted, 6, 7);
            this.tlpExecutiveDocumentsProps.Controls.Add(this.lblEndReason, 0, 8);
            this.tlpExecutiveDocumentsProps.Controls.Add(this.mtbEnforcementProceedingsCompleted, 7, 7);
            this.tlpExecutiveDocumentsProps.Controls.Add(this.dtpEnforcementProceedingsCompleted, 8, 7);
            this.tlpExecutiveDocumentsProps.Controls.Add(this.btnRequestForEnforcementProceedings, 0, 6);
            this.tlpExecutiveDocumentsProps.Controls.Add(this.txtNameOfTheBailiff, 3, 5);
            this.tlpExecutiveDocumentsProps.Controls.Add(this.lblNameOfTheBailiff, 0, 5);
            this.tlpExecutiveDocumentsProps.Controls.Add(this.btnGenerateStatement, 0, 2);
            this.tlpExecutiveDocumentsProps.Controls.Add(this.chbEnforcementProceedingsCompleted, 0, 7);
            this.tlpExecutiveDocumentsProps.Controls.Add(this.txtNumberOfEnforcementProceedings, 3, 4);
            this.tlpExecutiveDocumentsProps.Controls.Add(this.label5, 6, 1);
            this.tlpExecutiveDocumentsProps.Controls.Add(this.txtExecutiveListSum, 3, 1);
            this.tlpExecutiveDocumentsProps.Controls.Add(this.chbIsExecutiveListReceived, 0, 0);
            this.tlpExecutiveDocumentsProps.Controls.Add(this.datePicker1, 8, 0);
            this.tlpExecutiveDocumentsProps.Controls.Add(this.label4, 0, 1);
            this.tlpExecutiveDocumentsProps.Controls.Add(this.mtbDocDate, 7, 0);
            this.tlpExecutiveDocumentsProps.Controls.Add(this.label3, 6, 0);
            this.tlpExecutiveDocumentsProps.Controls.Add(this.txtDocNumber, 5, 0);
            this.tlpExecutiveDocumentsProps.Controls.Add(this.label2, 4, 0);
            this.tlpExecutiveDocumentsProps.Controls.Add(this.label1, 2, 0);
            this.tlpExecutiveDocumentsProps.Controls.Add(this.txtDocSeries, 3, 0);
            this.tlpExecutiveDocumentsProps.Controls.Add(this.chbEnforcementProceedingsInitiated, 0, 3);
            this.tlpExecutiveDocumentsProps.Controls.Add(this.dtpDateOfInitiationOfEnforcementProceedings, 8, 3);
            this.tlpExecutiveDocumentsProps.Controls.Add(this.mtbDateOfInitiationOfEnforcementProceedings, 7, 3);
            this.tlpExecutiveDocumentsProps.Controls.Add(this.lblDateOfInitiationOfEnforcementProceedings, 6, 3);
            this.tlpExecutiveDocumentsProps.Controls.Add(this.lblEnforcementProceedingsNumber, 0, 4);
            this.tlpExecutiveDocumentsProps.Controls.Add(this.cbShowInReport, 0, 11);
            this.tlpExecutiveDocumentsProps.Controls.Add(this.iconQuestion, 3, 11);
            this.tlpExecutiveDocumentsProps.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tlpExecutiveDocumentsProps.Location = new System.Drawing.Point(10, 10);
            this.tlpExecutiveDocumentsProps.Margin = new System.Windows.Forms.Padding(10, 10, 10, 5);
            this.tlpExecutiveDocumentsProps.Name = "tlpExecutiveDocumentsProps";
            this.tlpExecutiveDocumentsProps.RowCount = 12;
            this.tlpExecutiveDocumentsProps.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tlpExecutiveDocumentsProps.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tlpExecutiveDocumentsProps.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tlpExecutiveDocumentsProps.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tlpExecutiveDocumentsProps.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tlpExecutiveDocumentsProps.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tlpExecutiveDocumentsProps.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tlpExecutiveDocumentsProps.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tlpExecutiveDocumentsProps.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tlpExecutiveDocumentsProps.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tlpExecutiveDocumentsProps.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tlpExecutiveDocumentsProps.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tlpExecutiveDocumentsProps.Size = new System.Drawing.Size(607, 409);
            this.tlpExecutiveDocumentsProps.TabIndex = 3;
            // 
            // cbShowInReport
            // 
            this.cbShowInReport.AutoSize = true;
            this.tlpExecutiveDocumentsProps.SetColumnSpan(this.cbShowInReport, 3);
            this.cbShowInReport.Location = new System.Drawing.Point(3, 387);
            this.cbShowInReport.Name = "cbShowInReport";
            this.cbShowInReport.Size = new System.Drawing.Size(248, 17);
            this.cbShowInReport.TabIndex = 29;
            this.cbShowInReport.Text = "Показывать текст примечания в отчете АУ";
            this.cbShowInReport.UseVisualStyleBackColor = true;
            // 
            // iconQuestion
            // 
            this.iconQuestion.Location = new System.Drawing.Point(257, 387);
            this.iconQuestion.Name = "iconQuestion";
            this.iconQuestion.Size = new System.Drawing.Size(16, 16);
            this.iconQuestion.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.iconQuestion.TabIndex = 30;
            this.iconQuestion.TabStop = false;
            // 
            // tlpButtons
            // 
            this.tlpButtons.AutoSize = true;
            this.tlpButtons.ColumnCount = 2;
            this.tlpButtons.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tlpButtons.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tlpButtons.Controls.Add(this.btnOk, 0, 0);
            this.tlpButtons.Controls.Add(this.btnCancel, 1, 0);
            this.tlpButtons.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tlpButtons.Location = new System.Drawing.Point(0, 424);
            this.tlpButtons.Margin = new System.Windows.Forms.Padding(0);
            this.tlpButtons.Name = "tlpButtons";
            this.tlpButtons.RowCount = 1;
            this.tlpButtons.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tlpButtons.Size = new System.Drawing.Size(627, 38);
            this.tlpButtons.TabIndex = 0;
            // 
            // FormExecutiveDocumentsProps
            // 
            this.AcceptButton = this.btnOk;
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoSize = true;
            this.AutoValidate = System.Windows.Forms.AutoValidate.EnablePreventFocusChange;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(627, 462);
            this.Controls.Add(this.tplMain);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormExecutiveDocumentsProps";
            this.ShowIcon = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Исполнительные документы";
            this.Load += new System.EventHandler(this.FormKDebtProps_Load);
            this.tplMain.ResumeLayout(false);
            this.tplMain.PerformLayout();
            this.tlpExecutiveDocumentsProps.ResumeLayout(false);
            this.tlpExecutiveDocumentsProps.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iconQuestion)).EndInit();
            this.tlpButtons.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
