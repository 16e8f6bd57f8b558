using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace GARTARO.Data.CS.ProcedureContinueReason {
    partial class ContinueReasonKpForm {
        private IContainer components;
        private SplitContainer splitContainer;
        private FlowLayoutPanel generalFlowPanel;
        private Label label1;
        private CheckBox cbNotFinishedKMActivites;
        private CheckBox cbCheckLocationProblem;
        private CheckBox cbChallengingDeals;
        private CheckBox cbSearchProperty;
        private CheckBox cbCustomReason;
        private TextBox tbCustomReason;
        private Button btnOk;
        private Button btnCancel;
        private Label divider;
        private CheckBox cbNotFinishedSaleProperty;
        private CheckBox cbNeedAuction;
        private CheckBox cbNeedRepeatAuction;
        private CheckBox cbNeedExtraTimeForAuction;
        private CheckBox cbSubsidiaryConsider;
        private CheckBox cbNotPayCreditors;
        private CheckBox cbReleasePerformance;
        private FlowLayoutPanel flpCustom;
        private PictureBox pbQuestion;
        private ToolTip toolTip;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
            this.splitContainer = new System.Windows.Forms.SplitContainer();
            this.generalFlowPanel = new System.Windows.Forms.FlowLayoutPanel();
            this.label1 = new System.Windows.Forms.Label();
            this.cbNotFinishedKMActivites = new System.Windows.Forms.CheckBox();
            this.cbCheckLocationProblem = new System.Windows.Forms.CheckBox();
            this.cbSearchProperty = new System.Windows.Forms.CheckBox();
            this.cbNotFinishedSaleProperty = new System.Windows.Forms.CheckBox();
            this.cbNeedAuction = new System.Windows.Forms.CheckBox();
            this.cbNeedRepeatAuction = new System.Windows.Forms.CheckBox();
            this.cbNeedExtraTimeForAuction = new System.Windows.Forms.CheckBox();
            this.cbChallengingDeals = new System.Windows.Forms.CheckBox();
            this.cbSubsidiaryConsider = new System.Windows.Forms.CheckBox();
            this.cbNotPayCreditors = new System.Windows.Forms.CheckBox();
            this.cbReleasePerformance = new System.Windows.Forms.CheckBox();
            this.flpCustom = new System.Windows.Forms.FlowLayoutPanel();
            this.cbCustomReason = new System.Windows.Forms.CheckBox();
            this.pbQuestion = new System.Windows.Forms.PictureBox();
            this.tbCustomReason = new System.Windows.Forms.TextBox();
            this.divider = new System.Windows.Forms.Label();
            this.btnOk = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.toolTip = new System.Windows.Forms.ToolTip(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer)).BeginInit();
            this.splitContainer.Panel1.SuspendLayout();
            this.splitContainer.Panel2.SuspendLayout();
            this.splitContainer.SuspendLayout();
            this.generalFlowPanel.SuspendLayout();
            this.flpCustom.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbQuestion)).BeginInit();
            this.SuspendLayout();
            // 
            // splitContainer
            // 
            this.splitContainer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer.IsSplitterFixed = true;
            this.splitContainer.Location = new System.Drawing.Point(0, 0);
            this.splitContainer.Margin = new System.Windows.Forms.Padding(0);
            this.splitContainer.Name = "splitContainer";
            this.splitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // splitContainer.Panel1
            // 
            this.splitContainer.Panel1.Controls.Add(this.generalFlowPanel);
            // 
            // splitContainer.Panel2
            // 
            this.splitContainer.Panel2.Controls.Add(this.divider);
            this.splitContainer.Panel2.Controls.Add(this.btnOk);
            this.splitContainer.Panel2.Controls.Add(this.btnCancel);
            this.splitContainer.Size = new System.Drawing.Size(736, 523);
            this.splitContainer.SplitterDistance = 475;
            this.splitContainer.TabIndex = 0;

            // 
            // generalFlowPanel
            // 
            this.generalFlowPanel.AutoSize = true;
            this.generalFlowPanel.Controls.Add(this.label1);
            this.generalFlowPanel.Controls.Add(this.cbNotFinishedKMActivites);
            this.generalFlowPanel.Controls.Add(this.cbCheckLocationProblem);
            this.generalFlowPanel.Controls.Add(this.cbSearchProperty);
            this.generalFlowPanel.Controls.Add(this.cbNotFinishedSaleProperty);
            this.generalFlowPanel.Controls.Add(this.cbNeedAuction);
            this.generalFlowPanel.Controls.Add(this.cbNeedRepeatAuction);
            this.generalFlowPanel.Controls.Add(this.cbNeedExtraTimeForAuction);
            this.generalFlowPanel.Controls.Add(this.cbChallengingDeals);
            this.generalFlowPanel.Controls.Add(this.cbSubsidiaryConsider);
            this.generalFlowPanel.Controls.Add(this.cbNotPayCreditors);
            this.generalFlowPanel.Controls.Add(this.cbReleasePerformance);
            this.generalFlowPanel.Controls.Add(this.flpCustom);
            this.generalFlowPanel.Controls.Add(this.tbCustomReason);
            this.generalFlowPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.generalFlowPanel.FlowDirection = System.Windows.Forms.FlowDirection.TopDown;
            this.generalFlowPanel.Location = new System.Drawing.Point(0, 0);
            this.generalFlowPanel.Margin = new System.Windows.Forms.Padding(0);
            this.generalFlowPanel.Name = "generalFlowPanel";
            this.generalFlowPanel.Padding = new System.Windows.Forms.Padding(10, 15, 0, 0);
            this.generalFlowPanel.Size = new System.Drawing.Size(736, 475);
            this.generalFlowPanel.TabIndex = 2;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Verdana", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.label1.Location = new System.Drawing.Point(13, 15);
            this.label1.Margin = new System.Windows.Forms.Padding(3, 0, 3, 3);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(418, 18);
            this.label1.TabIndex = 1;
            this.label1.Text = "Выберите причину продления срока процедуры:";
            // 
            // cbNotFinishedKMActivites
            // 
            this.cbNotFinishedKMActivites.AutoSize = true;
            this.cbNotFinishedKMActivites.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.cbNotFinishedKMActivites.Location = new System.Drawing.Point(35, 39);
            this.cbNotFinishedKMActivites.Margin = new System.Windows.Forms.Padding(25, 3, 3, 3);
            this.cbNotFinishedKMActivites.Name = "cbNotFinishedKMActivites";
            this.cbNotFinishedKMActivites.Size = new System.Drawing.Size(420, 20);
            this.cbNotFinishedKMActivites.TabIndex = 0;
            this.cbNotFinishedKMActivites.Text = "не завершены мероприятия по формированию конкурсной массы:";
            this.cbNotFinishedKMActivites.UseVisualStyleBackColor = true;
            this.cbNotFinishedKMActivites.CheckedChanged += new System.EventHandler(this.GroupCheckedChanged);
            // 
            // cbCheckLocationProblem
            // 
            this.cbCheckLocationProblem.AutoSize = true;
            this.cbCheckLocationProblem.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
            this.cbCheckLocationProblem.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.cbCheckLocationProblem.Location = new System.Drawing.Point(60, 65);
            this.cbCheckLocationProblem.Margin = new System.Windows.Forms.Padding(50, 3, 3, 3);
            this.cbCheckLocationProblem.Name = "cbCheckLocationProblem";
            this.cbCheckLocationProblem.Size = new System.Drawing.Size(593, 20);
            this.cbCheckLocationProblem.TabIndex = 2;
            this.cbCheckLocationProblem.Text = "возникли трудности по установлению местонахождения имущества и материальных ценностей";
            this.cbCheckLocationProblem.UseVisualStyleBackColor = true;
            this.cbCheckLocationProblem.CheckedChanged += new System.EventHandler(this.SubGroupCheckedChanged);
            // 
            // cbSearchProperty
            // 
            this.cbSearchProperty.AutoSize = true;
            this.cbSearchProperty.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
            this.cbSearchProperty.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.cbSearchProperty.Location = new System.Drawing.Point(60, 91);
            this.cbSearchProperty.Margin = new System.Windows.Forms.Padding(50, 3, 3, 3);
            this.cbSearchProperty.Name = "cbSearchProperty";
            this.cbSearchProperty.Size = new System.Drawing.Size(602, 36);
            this.cbSearchProperty.TabIndex = 4;
            this.cbSearchProperty.Text = "необходимо принять меры, направленные на поиск, выявление и возврат имущества должника,\r\nнаходящегося у третьих лиц";
            this.cbSearchProperty.UseVisualStyleBackColor = true;
            this.cbSearchProperty.CheckedChanged += new System.EventHandler(this.SubGroupCheckedChanged);
            // 
            // cbNotFinishedSaleProperty
            // 
            this.cbNotFinishedSaleProperty.AutoSize = true;
            this.cbNotFinishedSaleProperty.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.cbNotFinishedSaleProperty.Location = new System.Drawing.Point(35, 133);
            this.cbNotFinishedSaleProperty.Margin = new System.Windows.Forms.Padding(25, 3, 3, 3);
            this.cbNotFinishedSaleProperty.Name = "cbNotFinishedSaleProperty";
            this.cbNotFinishedSaleProperty.Size = new System.Drawing.Size(357, 20);
            this.cbNotFinishedSaleProperty.TabIndex = 11;
            this.cbNotFinishedSaleProperty.Text = "не завершены мероприятия по реализации имущества:";
            this.cbNotFinishedSaleProperty.UseVisualStyleBackColor = true;
            this.cbNotFinishedSaleProperty.CheckedChanged += new System.EventHandler(this.GroupCheckedChanged);
            // 
            // cbNeedAuction
            // 
            this.cbNeedAuction.AutoSize = true;
            this.cbNeedAuction.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
            this.cbNeedAuction.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.cbNeedAuction.Location = new System.Drawing.Point(60, 159);
            this.cbNeedAuction.Margin = new System.Windows.Forms.Padding(50, 3, 3, 3);
            this.cbNeedAuction.Name = "cbNeedAuction";
            this.cbNeedAuction.Size = new System.Drawing.Size(190, 20);
            this.cbNeedAuction.TabIndex = 12;
            this.cbNeedAuction.Text = "необходимо провести торги";
            this.cbNeedAuction.UseVisualStyleBackColor = true;
            this.cbNeedAuction.CheckedChanged += new System.EventHandler(this.SubGroupCheckedChanged);
            // 
            // cbNeedRepeatAuction
            // 
            this.cbNeedRepeatAuction.AutoSize = true;
            this.cbNeedRepeatAuction.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
            this.cbNeedRepeatAuction.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.cbNeedRepeatAuction.Location = new System.Drawing.Point(60, 185);
            this.cbNeedRepeatAuction.Margin = new System.Windows.Forms.Padding(50, 3, 3, 3);
            this.cbNeedRepeatAuction.Name = "cbNeedRepeatAuction";
            this.cbNeedRepeatAuction.Size = new System.Drawing.Size(258, 20);
            this.cbNeedRepeatAuction.TabIndex = 13;
            this.cbNeedRepeatAuction.Text = "необходимо провести повторные торги";
            this.cbNeedRepeatAuction.UseVisualStyleBackColor = true;
            this.cbNeedRepeatAuction.CheckedChanged += new System.EventHandler(this.SubGroupCheckedChanged);
            // 
            // cbNeedExtraTimeForAuction
            // 
            this.cbNeedExtraTimeForAuction.AutoSize = true;
            this.cbNeedExtraTimeForAuction.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
            this.cbNeedExtraTimeForAuction.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.cbNeedExtraTimeForAuction.Location = new System.Drawing.Point(60, 211);
            this.cbNeedExtraTimeForAuction.Margin = new System.Windows.Forms.Padding(50, 3, 3, 3);
            this.cbNeedExtraTimeForAuction.Name = "cbNeedExtraTimeForAuction";
            this.cbNeedExtraTimeForAuction.Size = new System.Drawing.Size(568, 36);
            this.cbNeedExtraTimeForAuction.TabIndex = 14;
            this.cbNeedExtraTimeForAuction.Text = "требуется больше времени для проведения оценки имущества и организации торгов из-за\r\nтерриториальной отдаленности имущества";
            this.cbNeedExtraTimeForAuction.UseVisualStyleBackColor = true;
            this.cbNeedExtraTimeForAuction.CheckedChanged += new System.EventHandler(this.SubGroupCheckedChanged);
            // 
            // cbChallengingDeals
            // 
            this.cbChallengingDeals.AutoSize = true;
            this.cbChallengingDeals.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.cbChallengingDeals.Location = new System.Drawing.Point(35, 253);
            this.cbChallengingDeals.Margin = new System.Windows.Forms.Padding(25, 3, 3, 3);
            this.cbChallengingDeals.Name = "cbChallengingDeals";
            this.cbChallengingDeals.Size = new System.Drawing.Size(292, 20);
            this.cbChallengingDeals.TabIndex = 6;
            this.cbChallengingDeals.Text = "имеются основания для оспаривания сделок";
            this.cbChallengingDeals.UseVisualStyleBackColor = true;
            this.cbChallengingDeals.CheckedChanged += new System.EventHandler(this.ContinueReasonChanged);
            // 
            // cbSubsidiaryConsider
            // 
            this.cbSubsidiaryConsider.AutoSize = true;
            this.cbSubsidiaryConsider.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.cbSubsidiaryConsider.Location = new System.Drawing.Point(35, 279);
            this.cbSubsidiaryConsider.Margin = new System.Windows.Forms.Padding(25, 3, 3, 3);
            this.cbSubsidiaryConsider.Name = "cbSubsidiaryConsider";
            this.cbSubsidiaryConsider.Size = new System.Drawing.Size(476, 20);
            this.cbSubsidiaryConsider.TabIndex = 15;
            this.cbSubsidiaryConsider.Text = "имеются основания для привлечения КДЛ к субсидиарной ответственности";
            this.cbSubsidiaryConsider.UseVisualStyleBackColor = true;
            this.cbSubsidiaryConsider.CheckedChanged += new System.EventHandler(this.ContinueReasonChanged);
            // 
            // cbNotPayCreditors
            // 
            this.cbNotPayCreditors.AutoSize = true;
            this.cbNotPayCreditors.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.cbNotPayCreditors.Location = new System.Drawing.Point(35, 305);
            this.cbNotPayCreditors.Margin = new System.Windows.Forms.Padding(25, 3, 3, 3);
            this.cbNotPayCreditors.Name = "cbNotPayCreditors";
            this.cbNotPayCreditors.Size = new System.Drawing.Size(254, 20);
            this.cbNotPayCreditors.TabIndex = 7;
            this.cbNotPayCreditors.Text = "не завершены расчеты с кредиторами";
            this.cbNotPayCreditors.UseVisualStyleBackColor = true;
            this.cbNotPayCreditors.CheckedChanged += new System.EventHandler(this.ContinueReasonChanged);
            // 
            // cbReleasePerformance
            // 
            this.cbReleasePerformance.AutoSize = true;
            this.cbReleasePerformance.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.cbReleasePerformance.Location = new System.Drawing.Point(35, 331);
            this.cbReleasePerformance.Margin = new System.Windows.Forms.Padding(25, 3, 3, 3);
            this.cbReleasePerformance.Name = "cbReleasePerformance";
            this.cbReleasePerformance.Size = new System.Drawing.Size(595, 20);
            this.cbReleasePerformance.TabIndex = 8;
            this.cbReleasePerformance.Text = "подано ходатайство об освобождении конкурсного управляющего от исполнения обязанностей";
            this.cbReleasePerformance.UseVisualStyleBackColor = true;
            this.cbReleasePerformance.CheckedChanged += new System.EventHandler(this.ContinueReasonChanged);
            // 
            // flpCustom
            // 
            this.flpCustom.Controls.Add(this.cbCustomReason);
            this.flpCustom.Controls.Add(this.pbQuestion);
            this.flpCustom.Dock = System.Windows.Forms.DockStyle.Fill;
            this.flpCustom.Location = new System.Drawing.Point(35, 357);
            this.flpCustom.Margin = new System.Windows.Forms.Padding(25, 3, 3, 3);
            this.flpCustom.Name = "flpCustom";
            this.flpCustom.Size = new System.Drawing.Size(668, 20);
            this.flpCustom.TabIndex = 17;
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
            this.tbCustomReason.Location = new System.Drawing.Point(50, 383);
            this.tbCustomReason.Margin = new System.Windows.Forms.Padding(40, 3, 3, 3);
            this.tbCustomReason.Multiline = true;
            this.tbCustomReason.Name = "tbCustomReason";
            this.tbCustomReason.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.tbCustomReason.Size = new System.Drawing.Size(653, 49);
            this.tbCustomReason.TabIndex = 10;
            // 
            // divider
            // 
            this.divider.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.divider.Location = new System.Drawing.Point(0, 0);
            this.divider.Name = "divider";
            this.divider.Size = new System.Drawing.Size(736, 2);
            this.divider.TabIndex = 2;
            // 
            // btnOk
            // 
            this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOk.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.btnOk.Location = new System.Drawing.Point(547, 8);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(75, 27);
            this.btnOk.TabIndex = 1;
            this.btnOk.Text = "ОК";
            this.btnOk.UseVisualStyleBackColor = true;
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.btnCancel.Location = new System.Drawing.Point(628, 8);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 27);
            this.btnCancel.TabIndex = 0;
            this.btnCancel.Text = "Отмена";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // toolTip
            // 
            this.toolTip.AutomaticDelay = 0;
            this.toolTip.AutoPopDelay = 32000;
            this.toolTip.InitialDelay = 0;
            this.toolTip.ReshowDelay = 0;
            // 
            // ContinueReasonKpForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.ButtonHighlight;
            this.ClientSize = new System.Drawing.Size(736, 523);
            this.Controls.Add(this.splitContainer);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormProcedureContinueReasonKP";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Выбор причины продления процедуры";
            this.splitContainer.Panel1.ResumeLayout(false);
            this.splitContainer.Panel1.PerformLayout();
            this.splitContainer.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer)).EndInit();
            this.splitContainer.ResumeLayout(false);
            this.generalFlowPanel.ResumeLayout(false);
            this.generalFlowPanel.PerformLayout();
            this.flpCustom.ResumeLayout(false);
            this.flpCustom.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbQuestion)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion
    }
}
