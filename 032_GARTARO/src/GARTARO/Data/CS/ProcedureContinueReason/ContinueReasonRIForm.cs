/*
 * Shows a modal dialog of checkboxes, one per reason for extending the procedure term, and keeps
 * the combined choice in the flags value _reasons. The constructor builds the checkbox-to-flag
 * map, then restores an earlier selection by checking the mapped boxes. After that, each
 * CheckedChanged event ORs a flag in or XORs it out through ContinueReasonChanged, and the custom
 * checkbox also enables the free-text box. FormulationText passes the current flags and custom
 * text to the shared helper with the Recorded procedure type, so the RI creator builds the
 * wording.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using GARTARO.Data.CS.ProcedureContinueReason.Internal;
using GARTARO.Data.CS.ProcedureContinueReason.Formulation;
using OBVEVO.UIBase;

namespace GARTARO.Data.CS.ProcedureContinueReason
{  
    /// <summary>
    /// Форма выбора причины продления срока процедуры
    /// </summary>
    internal class ContinueReasonRIForm : BaseProcedureContinueForm<ContinueReasonRI>
    {
        /// <summary>
        /// Owns the tooltip, so Dispose releases the tooltip along with the form.
        /// </summary>
        private System.ComponentModel.IContainer components;



        private SplitContainer splitContainer1;

        private Button btnOk;

        private Button btnCancel;

        private FlowLayoutPanel flowLayoutPanel1;

        private Label label1;

        CheckBox cbNoResponse;

        CheckBox cbMeasuresForSearchProperty;

        CheckBox cbAccessProperty;

        CheckBox cbDivisionAcquiredProperty;

        CheckBox cbRealizationProperty;

        CheckBox cbImpossibleAnalyzeDeals;

        CheckBox cbChallengingDeals;

        CheckBox cbCreditorsMeeting;

        CheckBox cbClaimNotConsidered;

        CheckBox cbNotPayCreditors;

        CheckBox cbReleasePerformance;

        private FlowLayoutPanel flpCustom;

        CheckBox cbCustomReason;

        private PictureBox pbQuestion;

        private TextBox tbCustomReason;

        private ToolTip toolTip;

        private Label divider;

        public ContinueReasonRIForm(ContinueReasonRI reason = ContinueReasonRI.None, string customReason = "")
        {
            this.InitializeComponent();
            _reasons = reason;
            // The map must exist before any box is checked below, because each checkbox handler
            // looks up its flag here. Every checkbox on the form, the custom one included, has
            // exactly one entry.
            this._dicCheckboxReasons = new Dictionary<CheckBox, ContinueReasonRI>()
            {
                { this.cbNoResponse, ContinueReasonRI.NoResponse },
                { this.cbMeasuresForSearchProperty, ContinueReasonRI.MeasuresForSearchProperty },
                { this.cbAccessProperty, ContinueReasonRI.AccessProperty },
                { this.cbDivisionAcquiredProperty, ContinueReasonRI.DivisionAcquiredProperty },
                { this.cbRealizationProperty, ContinueReasonRI.RealizationProperty },
                { this.cbImpossibleAnalyzeDeals, ContinueReasonRI.ImpossibleAnalyzeDeals },
                { this.cbChallengingDeals, ContinueReasonRI.ChallengingDeals },
                { this.cbCreditorsMeeting, ContinueReasonRI.CreditorsMeeting },
                { this.cbClaimNotConsidered, ContinueReasonRI.ClaimNotConsidered },
                { this.cbNotPayCreditors, ContinueReasonRI.NotPayCreditors },
                { this.cbReleasePerformance, ContinueReasonRI.ReleasePerformance },
                { this.cbCustomReason, ContinueReasonRI.Custom }
            };

            if (_reasons != ContinueReasonRI.None)
            {
                foreach(var item in _dicCheckboxReasons)    
                {
                    // Setting Checked raises CheckedChanged, which ORs in a flag that _reasons
                    // already holds, so the value stays the same. For example, NoResponse | Custom
                    // checks those two boxes, enables the text box through the custom handler, and
                    // makes SelectedReasonCount 2.
                    item.Key.Checked = _reasons.HasFlag(item.Value);
                }
                
                // Stored custom text is restored only when the Custom flag is set; otherwise the
                // text box stays empty.
                if(_reasons.HasFlag(ContinueReasonRI.Custom))
                    this.tbCustomReason.Text = customReason; 
            }

            this.pbQuestion.Image = IconList.GetImage("help_icon.png");
            this.toolTip.SetToolTip(this.pbQuestion, "При указании своего варианта он будет размещен в тексте заявления после слов: «До настоящего времени" + Environment.NewLine
                                          + "не все мероприятия процедуры реализации имущества гражданина, предусмотренные" + Environment.NewLine
                                          + "Федеральным законом от 26.10.2002 N 127-ФЗ «О несостоятельности (банкротстве)», завершены, а именно:»." + Environment.NewLine
                                          + Environment.NewLine
                                          + "В случае, если свой вариант причины продления будет указан Вами дополнительно к" + Environment.NewLine
                                          + "предложенным, то он будет размещен в тексте ходатайства в виде отдельного абзаца после слов:" + Environment.NewLine
                                          + "«Кроме того, необходимость продления срока процедуры реализации имущества гражданина обусловлена тем, что»." + Environment.NewLine
                                          + Environment.NewLine
                                          + "При указании своего варианта точку в конце предложения ставить не нужно.");
        }


        /// <summary>
        /// Counts checked boxes rather than set bits, so the custom choice counts as one reason
        /// like the others.
        /// </summary>
        public override int SelectedReasonCount =>           _dicCheckboxReasons.Keys.Count(g => g.Checked);
        

        /// <summary>
        /// Reads the live flags and text box on every access, so the wording reflects the state at
        /// call time; ", " joins the chosen formulations.
        /// </summary>
        public override string FormulationText => ProcedureContinueReasonHelper.GetTextByContinueReason(Common.ManagerProcedureType.Recorded, _reasons, this.tbCustomReason.Text, ", ");
        

        public override string CustomText => tbCustomReason.Text;
        

        protected override void ContinueReasonChanged(object sender, EventArgs e)
        {
            var cb = sender as CheckBox;
            // Checking adds the box's flag. Unchecking clears it with XOR, which relies on the
            // flag having been set when the box was checked.
            if (cb.Checked)
            {
                _reasons = _reasons | _dicCheckboxReasons[cb];
            }
            else
            {
                _reasons = _reasons ^ _dicCheckboxReasons[cb];
            }
        }

        private void cbCustomReason_CheckedChanged(object sender, EventArgs e)
        {
            // The text box is editable only while the custom reason is checked; the flag update is
            // shared with the other boxes.
            this.tbCustomReason.Enabled = this.cbCustomReason.Checked;
            ContinueReasonChanged(sender, e);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null) 
            { 
                this.components.Dispose(); 
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// OK and Cancel close the dialog through their DialogResult values and are also the form's
        /// accept and cancel buttons. The custom text box starts disabled until its checkbox is
        /// ticked.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.toolTip = new System.Windows.Forms.ToolTip(this.components);
            this.btnOk  = new Button();
            this.btnCancel = new Button();
            this.splitContainer1 = new SplitContainer();
            this.flowLayoutPanel1 = new FlowLayoutPanel();
            this.label1 = new Label();
            this.cbNoResponse = new CheckBox();
            this.cbMeasuresForSearchProperty = new CheckBox();
            this.cbAccessProperty = new CheckBox();
            this.cbDivisionAcquiredProperty = new CheckBox();
            this.cbRealizationProperty = new CheckBox();
            this.cbImpossibleAnalyzeDeals = new CheckBox();
            this.cbChallengingDeals = new CheckBox();
            this.cbCreditorsMeeting = new CheckBox();
            this.cbClaimNotConsidered = new CheckBox();
            this.cbNotPayCreditors = new CheckBox();
            this.cbReleasePerformance = new CheckBox();
            this.flpCustom = new FlowLayoutPanel();
            this.cbCustomReason = new CheckBox();
            this.pbQuestion = new PictureBox();
            this.tbCustomReason = new TextBox();
            this.divider = new Label();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.flowLayoutPanel1.SuspendLayout();
            this.flpCustom.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbQuestion)).BeginInit();
            this.SuspendLayout();

            // 
            // toolTip
            // 
            this.toolTip.AutomaticDelay = 0;
            this.toolTip.AutoPopDelay = 32000;
            this.toolTip.InitialDelay = 0;
            this.toolTip.ReshowDelay = 0;
            // 
            // btnOk
            // 
            this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOk.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.btnOk.Location = new System.Drawing.Point(547, 10);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(75, 27);
            this.btnOk.TabIndex = 3;
            this.btnOk.Text = "ОК";
            this.btnOk.UseVisualStyleBackColor = true;
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.btnCancel.Location = new System.Drawing.Point(628, 10);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 27);
            this.btnCancel.TabIndex = 2;
            this.btnCancel.Text = "Отмена";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // splitContainer1
            // 
            this.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer1.IsSplitterFixed = true;
            this.splitContainer1.Location = new System.Drawing.Point(0, 0);
            this.splitContainer1.Name = "splitContainer1";
            this.splitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.flowLayoutPanel1);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.divider);
            this.splitContainer1.Panel2.Controls.Add(this.btnOk);
            this.splitContainer1.Panel2.Controls.Add(this.btnCancel);
            this.splitContainer1.Size = new System.Drawing.Size(737, 493);
            this.splitContainer1.SplitterDistance = 442;
            this.splitContainer1.TabIndex = 0;
            // 
            // flowLayoutPanel1
            // 
            this.flowLayoutPanel1.Controls.Add(this.label1);
            this.flowLayoutPanel1.Controls.Add(this.cbNoResponse);
            this.flowLayoutPanel1.Controls.Add(this.cbMeasuresForSearchProperty);
            this.flowLayoutPanel1.Controls.Add(this.cbAccessProperty);
            this.flowLayoutPanel1.Controls.Add(this.cbDivisionAcquiredProperty);
            this.flowLayoutPanel1.Controls.Add(this.cbRealizationProperty);
            this.flowLayoutPanel1.Controls.Add(this.cbImpossibleAnalyzeDeals);
            this.flowLayoutPanel1.Controls.Add(this.cbChallengingDeals);
            this.flowLayoutPanel1.Controls.Add(this.cbCreditorsMeeting);
            this.flowLayoutPanel1.Controls.Add(this.cbClaimNotConsidered);
            this.flowLayoutPanel1.Controls.Add(this.cbNotPayCreditors);
            this.flowLayoutPanel1.Controls.Add(this.cbReleasePerformance);
            this.flowLayoutPanel1.Controls.Add(this.flpCustom);
            this.flowLayoutPanel1.Controls.Add(this.tbCustomReason);
            this.flowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.flowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.TopDown;
            this.flowLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.flowLayoutPanel1.Name = "flowLayoutPanel1";
            this.flowLayoutPanel1.Padding = new System.Windows.Forms.Padding(10, 15, 0, 0);
            this.flowLayoutPanel1.Size = new System.Drawing.Size(737, 442);
            this.flowLayoutPanel1.TabIndex = 0;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Verdana", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.label1.Location = new System.Drawing.Point(13, 15);
            this.label1.Margin = new System.Windows.Forms.Padding(3, 0, 3, 3);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(418, 18);
            this.label1.TabIndex = 2;
            this.label1.Text = "Выберите причину продления срока процедуры:";
            // 
            // cbNoResponse
            // 
            this.cbNoResponse.AutoSize = true;
            this.cbNoResponse.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
            this.cbNoResponse.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.cbNoResponse.Location = new System.Drawing.Point(35, 39);
            this.cbNoResponse.Margin = new System.Windows.Forms.Padding(25, 3, 3, 3);
            this.cbNoResponse.Name = "cbNoResponse";
            this.cbNoResponse.Size = new System.Drawing.Size(438, 20);
            this.cbNoResponse.TabIndex = 3;
            this.cbNoResponse.Text = "не предоставлены все ответы на запросы в государственные органы";
            this.cbNoResponse.UseVisualStyleBackColor = true;
            this.cbNoResponse.CheckedChanged += new System.EventHandler(this.ContinueReasonChanged);
            // 
            // cbMeasuresForSearchProperty
            // 
            this.cbMeasuresForSearchProperty.AutoSize = true;
            this.cbMeasuresForSearchProperty.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
            this.cbMeasuresForSearchProperty.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.cbMeasuresForSearchProperty.Location = new System.Drawing.Point(35, 65);
            this.cbMeasuresForSearchProperty.Margin = new System.Windows.Forms.Padding(25, 3, 3, 3);
            this.cbMeasuresForSearchProperty.Name = "cbMeasuresForSearchProperty";
            this.cbMeasuresForSearchProperty.Size = new System.Drawing.Size(313, 20);
            this.cbMeasuresForSearchProperty.TabIndex = 4;
            this.cbMeasuresForSearchProperty.Text = "проводятся мероприятия по розыску имущества";
            this.cbMeasuresForSearchProperty.UseVisualStyleBackColor = true;
            this.cbMeasuresForSearchProperty.CheckedChanged += new System.EventHandler(this.ContinueReasonChanged);
            // 
            // cbAccessProperty
            // 
            this.cbAccessProperty.AutoSize = true;
            this.cbAccessProperty.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
            this.cbAccessProperty.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.cbAccessProperty.Location = new System.Drawing.Point(35, 91);
            this.cbAccessProperty.Margin = new System.Windows.Forms.Padding(25, 3, 3, 3);
            this.cbAccessProperty.Name = "cbAccessProperty";
            this.cbAccessProperty.Size = new System.Drawing.Size(267, 20);
            this.cbAccessProperty.TabIndex = 5;
            this.cbAccessProperty.Text = "необходимо провести оценку имущества";
            this.cbAccessProperty.UseVisualStyleBackColor = true;
            this.cbAccessProperty.CheckedChanged += new System.EventHandler(this.ContinueReasonChanged);
            // 
            // cbDivisionAcquiredProperty
            // 
            this.cbDivisionAcquiredProperty.AutoSize = true;
            this.cbDivisionAcquiredProperty.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
            this.cbDivisionAcquiredProperty.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.cbDivisionAcquiredProperty.Location = new System.Drawing.Point(35, 117);
            this.cbDivisionAcquiredProperty.Margin = new System.Windows.Forms.Padding(25, 3, 3, 3);
            this.cbDivisionAcquiredProperty.Name = "cbDivisionAcquiredProperty";
            this.cbDivisionAcquiredProperty.Size = new System.Drawing.Size(416, 20);
            this.cbDivisionAcquiredProperty.TabIndex = 6;
            this.cbDivisionAcquiredProperty.Text = "рассматривается дело о разделе совместно нажитого имущества";
            this.cbDivisionAcquiredProperty.UseVisualStyleBackColor = true;
            this.cbDivisionAcquiredProperty.CheckedChanged += new System.EventHandler(this.ContinueReasonChanged);
            // 
            // cbRealizationProperty
            // 
            this.cbRealizationProperty.AutoSize = true;
            this.cbRealizationProperty.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
            this.cbRealizationProperty.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.cbRealizationProperty.Location = new System.Drawing.Point(35, 143);
            this.cbRealizationProperty.Margin = new System.Windows.Forms.Padding(25, 3, 3, 3);
            this.cbRealizationProperty.Name = "cbRealizationProperty";
            this.cbRealizationProperty.Size = new System.Drawing.Size(416, 20);
            this.cbRealizationProperty.TabIndex = 7;
            this.cbRealizationProperty.Text = "проводятся мероприятия по реализации выявленного имущества";
            this.cbRealizationProperty.UseVisualStyleBackColor = true;
            this.cbRealizationProperty.CheckedChanged += new System.EventHandler(this.ContinueReasonChanged);
            // 
            // cbImpossibleAnalyzeDeals
            // 
            this.cbImpossibleAnalyzeDeals.AutoSize = true;
            this.cbImpossibleAnalyzeDeals.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
            this.cbImpossibleAnalyzeDeals.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.cbImpossibleAnalyzeDeals.Location = new System.Drawing.Point(35, 169);
            this.cbImpossibleAnalyzeDeals.Margin = new System.Windows.Forms.Padding(25, 3, 3, 3);
            this.cbImpossibleAnalyzeDeals.Name = "cbImpossibleAnalyzeDeals";
            this.cbImpossibleAnalyzeDeals.Size = new System.Drawing.Size(321, 20);
            this.cbImpossibleAnalyzeDeals.TabIndex = 8;
            this.cbImpossibleAnalyzeDeals.Text = "невозможно произвести анализ сделок должника";
            this.cbImpossibleAnalyzeDeals.UseVisualStyleBackColor = true;
            this.cbImpossibleAnalyzeDeals.CheckedChanged += new System.EventHandler(this.ContinueReasonChanged);
            // 
            // cbChallengingDeals
            // 
            this.cbChallengingDeals.AutoSize = true;
            this.cbChallengingDeals.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
            this.cbChallengingDeals.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.cbChallengingDeals.Location = new System.Drawing.Point(35, 195);
            this.cbChallengingDeals.Margin = new System.Windows.Forms.Padding(25, 3, 3, 3);
            this.cbChallengingDeals.Name = "cbChallengingDeals";
            this.cbChallengingDeals.Size = new System.Drawing.Size(301, 20);
            this.cbChallengingDeals.TabIndex = 9;
            this.cbChallengingDeals.Text = "выявлены основания для оспаривания сделок";
            this.cbChallengingDeals.UseVisualStyleBackColor = true;
            this.cbChallengingDeals.CheckedChanged += new System.EventHandler(this.ContinueReasonChanged);
            // 
            // cbCreditorsMeeting
            // 
            this.cbCreditorsMeeting.AutoSize = true;
            this.cbCreditorsMeeting.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
            this.cbCreditorsMeeting.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.cbCreditorsMeeting.Location = new System.Drawing.Point(35, 221);
            this.cbCreditorsMeeting.Margin = new System.Windows.Forms.Padding(25, 3, 3, 3);
            this.cbCreditorsMeeting.Name = "cbCreditorsMeeting";
            this.cbCreditorsMeeting.Size = new System.Drawing.Size(285, 20);
            this.cbCreditorsMeeting.TabIndex = 10;
            this.cbCreditorsMeeting.Text = "необходимо провести собрание кредиторов";
            this.cbCreditorsMeeting.UseVisualStyleBackColor = true;
            this.cbCreditorsMeeting.CheckedChanged += new System.EventHandler(this.ContinueReasonChanged);
            // 
            // cbClaimNotConsidered
            // 
            this.cbClaimNotConsidered.AutoSize = true;
            this.cbClaimNotConsidered.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
            this.cbClaimNotConsidered.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.cbClaimNotConsidered.Location = new System.Drawing.Point(35, 247);
            this.cbClaimNotConsidered.Margin = new System.Windows.Forms.Padding(25, 3, 3, 3);
            this.cbClaimNotConsidered.Name = "cbClaimNotConsidered";
            this.cbClaimNotConsidered.Size = new System.Drawing.Size(257, 20);
            this.cbClaimNotConsidered.TabIndex = 11;
            this.cbClaimNotConsidered.Text = "не рассмотрено требование кредитора";
            this.cbClaimNotConsidered.UseVisualStyleBackColor = true;
            this.cbClaimNotConsidered.CheckedChanged += new System.EventHandler(this.ContinueReasonChanged);
            // 
            // cbNotPayCreditors
            // 
            this.cbNotPayCreditors.AutoSize = true;
            this.cbNotPayCreditors.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
            this.cbNotPayCreditors.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.cbNotPayCreditors.Location = new System.Drawing.Point(35, 273);
            this.cbNotPayCreditors.Margin = new System.Windows.Forms.Padding(25, 3, 3, 3);
            this.cbNotPayCreditors.Name = "cbNotPayCreditors";
            this.cbNotPayCreditors.Size = new System.Drawing.Size(307, 20);
            this.cbNotPayCreditors.TabIndex = 12;
            this.cbNotPayCreditors.Text = "необходимо завершить расчеты с кредиторами";
            this.cbNotPayCreditors.UseVisualStyleBackColor = true;
            this.cbNotPayCreditors.CheckedChanged += new System.EventHandler(this.ContinueReasonChanged);
            // 
            // cbReleasePerformance
            // 
            this.cbReleasePerformance.AutoSize = true;
            this.cbReleasePerformance.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
            this.cbReleasePerformance.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.cbReleasePerformance.Location = new System.Drawing.Point(35, 299);
            this.cbReleasePerformance.Margin = new System.Windows.Forms.Padding(25, 3, 3, 3);
            this.cbReleasePerformance.Name = "cbReleasePerformance";
            this.cbReleasePerformance.Size = new System.Drawing.Size(601, 20);
            this.cbReleasePerformance.TabIndex = 13;
            this.cbReleasePerformance.Text = "подано ходатайство об освобождении финансового управляющего от исполнения обязанностей" +
    "\r\n";
            this.cbReleasePerformance.UseVisualStyleBackColor = true;
            this.cbReleasePerformance.CheckedChanged += new System.EventHandler(this.ContinueReasonChanged);
            // 
            // flpCustom
            // 
            this.flpCustom.Controls.Add(this.cbCustomReason);
            this.flpCustom.Controls.Add(this.pbQuestion);
            this.flpCustom.Dock = System.Windows.Forms.DockStyle.Fill;
            this.flpCustom.Location = new System.Drawing.Point(35, 325);
            this.flpCustom.Margin = new System.Windows.Forms.Padding(25, 3, 3, 3);
            this.flpCustom.Name = "flpCustom";
            this.flpCustom.Size = new System.Drawing.Size(668, 20);
            this.flpCustom.TabIndex = 19;            
            // 
            // cbCustomReason
            // 
            this.cbCustomReason.AutoSize = true;
            this.cbCustomReason.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.cbCustomReason.Location = new System.Drawing.Point(0, 0);
            this.cbCustomReason.Margin = new System.Windows.Forms.Padding(0);
            this.cbCustomReason.Name = "cbCustomReason";
            this.cbCustomReason.Size = new System.Drawing.Size(105, 20);
            this.cbCustomReason.TabIndex = 9;
            this.cbCustomReason.Text = "свой вариант";
            this.cbCustomReason.UseVisualStyleBackColor = true;
            this.cbCustomReason.CheckedChanged += new System.EventHandler(this.cbCustomReason_CheckedChanged);
            // 
            // pbQuestion
            // 
            this.pbQuestion.Location = new System.Drawing.Point(105, 0);
            this.pbQuestion.Margin = new System.Windows.Forms.Padding(0);
            this.pbQuestion.Name = "pbQuestion";
            this.pbQuestion.Size = new System.Drawing.Size(16, 16);
            this.pbQuestion.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pbQuestion.TabIndex = 16;
            this.pbQuestion.TabStop = false;
            // 
            // tbCustomReason
            // 
            this.tbCustomReason.AcceptsReturn = true;
            this.tbCustomReason.Enabled = false;
            this.tbCustomReason.Location = new System.Drawing.Point(50, 351);
            this.tbCustomReason.Margin = new System.Windows.Forms.Padding(40, 3, 3, 3);
            this.tbCustomReason.Multiline = true;
            this.tbCustomReason.Name = "tbCustomReason";
            this.tbCustomReason.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.tbCustomReason.Size = new System.Drawing.Size(653, 49);
            this.tbCustomReason.TabIndex = 18;
            // 
            // divider
            // 
            this.divider.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.divider.Location = new System.Drawing.Point(1, 2);
            this.divider.Name = "divider";
            this.divider.Size = new System.Drawing.Size(736, 2);
            this.divider.TabIndex = 4;
            // 
            // FormProcedureContinueReasonRI
            // 
            this.AcceptButton = this.btnOk;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.ButtonHighlight;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(737, 493);
            this.Controls.Add(this.splitContainer1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormProcedureContinueReasonRI";
            this.ShowInTaskbar = false;
            this.Text = "Выбор причины продления процедуры";
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
            this.splitContainer1.ResumeLayout(false);
            this.flowLayoutPanel1.ResumeLayout(false);
            this.flowLayoutPanel1.PerformLayout();
            this.flpCustom.ResumeLayout(false);
            this.flpCustom.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbQuestion)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
