namespace GARTARO.Data.CS.ImportBankStatement.Forms
{
    partial class OperationConfirmForm
    {
        /// <summary>
        /// Требуется переменная конструктора.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Освободить все используемые ресурсы.
        /// </summary>
        /// <param name="disposing">истинно, если управляемый ресурс должен быть удален; иначе ложно.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Код, автоматически созданный конструктором форм Windows

        /// <summary>
        /// Требуемый метод для поддержки конструктора — не изменяйте 
        /// содержимое этого метода с помощью редактора кода.
        /// </summary>
        private void InitializeComponent()
        {
            this.btnShowPrevious = new System.Windows.Forms.Button();
            this.btnSaveShowNext = new System.Windows.Forms.Button();
            this.btnSaveClose = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.tblMain = new System.Windows.Forms.TableLayoutPanel();
            this.tblOperation = new System.Windows.Forms.TableLayoutPanel();
            this.tblMain.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnShowPrevious
            // 
            this.btnShowPrevious.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.btnShowPrevious.Location = new System.Drawing.Point(93, 516);
            this.btnShowPrevious.Margin = new System.Windows.Forms.Padding(10, 3, 3, 7);
            this.btnShowPrevious.Name = "btnShowPrevious";
            this.btnShowPrevious.Size = new System.Drawing.Size(75, 23);
            this.btnShowPrevious.TabIndex = 101;
            this.btnShowPrevious.Text = "Назад";
            this.btnShowPrevious.UseVisualStyleBackColor = true;
            this.btnShowPrevious.Click += new System.EventHandler(this.BtnShowPrevious_Click);
            // 
            // btnSaveShowNext
            // 
            this.btnSaveShowNext.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.btnSaveShowNext.Location = new System.Drawing.Point(181, 516);
            this.btnSaveShowNext.Margin = new System.Windows.Forms.Padding(10, 3, 3, 7);
            this.btnSaveShowNext.Name = "btnSaveShowNext";
            this.btnSaveShowNext.Size = new System.Drawing.Size(265, 23);
            this.btnSaveShowNext.TabIndex = 102;
            this.btnSaveShowNext.Text = "Сохранить и показать следующую операцию";
            this.btnSaveShowNext.UseVisualStyleBackColor = true;
            this.btnSaveShowNext.Click += new System.EventHandler(this.btnShowNext_Click);
            // 
            // btnSaveClose
            // 
            this.btnSaveClose.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.btnSaveClose.Location = new System.Drawing.Point(459, 516);
            this.btnSaveClose.Margin = new System.Windows.Forms.Padding(10, 3, 3, 7);
            this.btnSaveClose.Name = "btnSaveClose";
            this.btnSaveClose.Size = new System.Drawing.Size(159, 23);
            this.btnSaveClose.TabIndex = 103;
            this.btnSaveClose.Text = "Сохранить и закрыть";
            this.btnSaveClose.UseVisualStyleBackColor = true;
            this.btnSaveClose.Click += new System.EventHandler(this.btnSaveClose_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.btnCancel.Location = new System.Drawing.Point(631, 516);
            this.btnCancel.Margin = new System.Windows.Forms.Padding(10, 3, 10, 7);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 104;
            this.btnCancel.Text = "Отмена";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // tblMain
            // 
            this.tblMain.AutoSize = true;
            this.tblMain.ColumnCount = 5;
            this.tblMain.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tblMain.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tblMain.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tblMain.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tblMain.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tblMain.Controls.Add(this.btnCancel, 4, 1);
            this.tblMain.Controls.Add(this.btnShowPrevious, 1, 1);
            this.tblMain.Controls.Add(this.btnSaveShowNext, 2, 1);
            this.tblMain.Controls.Add(this.btnSaveClose, 3, 1);
            this.tblMain.Controls.Add(this.tblOperation, 0, 0);
            this.tblMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tblMain.Location = new System.Drawing.Point(0, 0);
            this.tblMain.Name = "tblMain";
            this.tblMain.RowCount = 2;
            this.tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tblMain.Size = new System.Drawing.Size(716, 546);
            this.tblMain.TabIndex = 105;
            // 
            // tblOperation
            // 
            this.tblOperation.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.tblOperation.AutoSize = true;
            this.tblOperation.ColumnCount = 1;
            this.tblMain.SetColumnSpan(this.tblOperation, 5);
            this.tblOperation.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tblOperation.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tblOperation.Location = new System.Drawing.Point(10, 0);
            this.tblOperation.Margin = new System.Windows.Forms.Padding(10, 0, 10, 0);
            this.tblOperation.Name = "tblOperation";
            this.tblOperation.RowCount = 1;
            this.tblOperation.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tblOperation.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 555F));
            this.tblOperation.Size = new System.Drawing.Size(696, 513);
            this.tblOperation.TabIndex = 105;
            // 
            // OperationConfirmForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(716, 546);
            this.Controls.Add(this.tblMain);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormConfirmOperation";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Учёт записей об операции по счету";
            this.tblMain.ResumeLayout(false);
            this.tblMain.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Button btnShowPrevious;
        private System.Windows.Forms.Button btnSaveShowNext;
        private System.Windows.Forms.Button btnSaveClose;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.TableLayoutPanel tblMain;
        private System.Windows.Forms.TableLayoutPanel tblOperation;
    }
}
