using System;
using System.Windows.Forms;
using App.Resources;

namespace App.Storage
{
    public partial class DebtorAccountForm : System.Windows.Forms.Form
    {
        #region Windows Form Designer generated code
        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components != null)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        //Required by the Windows Form Designer
        private System.ComponentModel.IContainer components;

        private Label withEventsField_Label1;
        private ComboBox withEventsField_cmbMakingDebtorAccount;
        private ComboBox withEventsField_cmbDebtorAccountForRest;
        private Label withEventsField_Label2;
        private TableLayoutPanel withEventsField_tlpMain;
        private Panel withEventsField_Panel2;
        private Panel withEventsField_Panel1;
        private Button withEventsField_btnCancel;
        private Button withEventsField_btnOk;

        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.SetLabel1(new System.Windows.Forms.Label());
            this.SetCmbMakingDebtorAccount(new System.Windows.Forms.ComboBox());
            this.SetCmbDebtorAccountForRest(new System.Windows.Forms.ComboBox());
            this.SetLabel2(new System.Windows.Forms.Label());
            this.SetTlpMain(new System.Windows.Forms.TableLayoutPanel());
            this.SetPanel2(new System.Windows.Forms.Panel());
            this.SetBtnOk(new System.Windows.Forms.Button());
            this.SetBtnCancel(new System.Windows.Forms.Button());
            this.SetPanel1(new System.Windows.Forms.Panel());
            this.GetTlpMain().SuspendLayout();
            this.GetPanel2().SuspendLayout();
            this.GetPanel1().SuspendLayout();
            this.SuspendLayout();
            // 
            // Label1
            // 
            this.GetLabel1().AutoSize = true;
            this.GetLabel1().Font = new System.Drawing.Font(StringTable.GetFontName(), 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.GetLabel1().Location = new System.Drawing.Point(18, 15);
            this.GetLabel1().Name = StringTable.CachedString861();
            this.GetLabel1().Size = new System.Drawing.Size(244, 16);
            this.GetLabel1().TabIndex = 0;
            this.GetLabel1().Text = StringTable.LblAccountMB_Text();
            // 
            // cmbMakingDebtorAccount
            // 
            this.GetCmbMakingDebtorAccount().DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.GetCmbMakingDebtorAccount().Font = new System.Drawing.Font(StringTable.GetFontName(), 9.75F);
            this.GetCmbMakingDebtorAccount().FormattingEnabled = true;
            this.GetCmbMakingDebtorAccount().Location = new System.Drawing.Point(18, 37);
            this.GetCmbMakingDebtorAccount().Name = StringTable.CmbMakingDebtorAccount_Name();
            this.GetCmbMakingDebtorAccount().Size = new System.Drawing.Size(480, 24);
            this.GetCmbMakingDebtorAccount().TabIndex = 3;
            // 
            // cmbDebtorAccountForRest
            // 
            this.GetCmbDebtorAccountForRest().DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.GetCmbDebtorAccountForRest().Font = new System.Drawing.Font(StringTable.GetFontName(), 9.75F);
            this.GetCmbDebtorAccountForRest().FormattingEnabled = true;
            this.GetCmbDebtorAccountForRest().Location = new System.Drawing.Point(18, 90);
            this.GetCmbDebtorAccountForRest().Name = StringTable.CmbDebtorAccountForRest_Name();
            this.GetCmbDebtorAccountForRest().Size = new System.Drawing.Size(480, 24);
            this.GetCmbDebtorAccountForRest().TabIndex = 4;
            // 
            // Label2
            // 
            this.GetLabel2().AutoSize = true;
            this.GetLabel2().Font = new System.Drawing.Font(StringTable.GetFontName(), 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.GetLabel2().Location = new System.Drawing.Point(18, 69);
            this.GetLabel2().Name = StringTable.CachedString854();
            this.GetLabel2().Size = new System.Drawing.Size(335, 16);
            this.GetLabel2().TabIndex = 0;
            this.GetLabel2().Text = StringTable.LblAccountForRest_Text();
            // 
            // tlpMain
            // 
            this.GetTlpMain().ColumnCount = 1;
            this.GetTlpMain().ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.GetTlpMain().Controls.Add(this.GetPanel2(), 0, 1);
            this.GetTlpMain().Controls.Add(this.GetPanel1(), 0, 0);
            this.GetTlpMain().Dock = System.Windows.Forms.DockStyle.Fill;
            this.GetTlpMain().Location = new System.Drawing.Point(0, 0);
            this.GetTlpMain().Margin = new System.Windows.Forms.Padding(0);
            this.GetTlpMain().Name = StringTable.TlpMain_Name();
            this.GetTlpMain().RowCount = 2;
            this.GetTlpMain().RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.GetTlpMain().RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 45F));
            this.GetTlpMain().Size = new System.Drawing.Size(517, 179);
            this.GetTlpMain().TabIndex = 0;
            // 
            // Panel2
            // 
            this.GetPanel2().BackColor = System.Drawing.SystemColors.Control;
            this.GetPanel2().Controls.Add(this.GetBtnOk());
            this.GetPanel2().Controls.Add(this.GetBtnCancel());
            this.GetPanel2().Dock = System.Windows.Forms.DockStyle.Fill;
            this.GetPanel2().Location = new System.Drawing.Point(0, 134);
            this.GetPanel2().Margin = new System.Windows.Forms.Padding(0);
            this.GetPanel2().Name = StringTable.PnlWrap_Name();
            this.GetPanel2().Size = new System.Drawing.Size(517, 45);
            this.GetPanel2().TabIndex = 1;
            // 
            // btnOk
            // 
            this.GetBtnOk().Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.GetBtnOk().DialogResult = System.Windows.Forms.DialogResult.Yes;
            this.GetBtnOk().Font = new System.Drawing.Font(StringTable.GetFontName(), 9.75F);
            this.GetBtnOk().Location = new System.Drawing.Point(83, 13);
            this.GetBtnOk().Name = StringTable.CachedString864();
            this.GetBtnOk().Size = new System.Drawing.Size(199, 23);
            this.GetBtnOk().TabIndex = 1;
            this.GetBtnOk().Text = StringTable.BtnOk_Text();
            this.GetBtnOk().UseVisualStyleBackColor = true;
            // 
            // btnCancel
            // 
            this.GetBtnCancel().Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.GetBtnCancel().DialogResult = System.Windows.Forms.DialogResult.No;
            this.GetBtnCancel().Font = new System.Drawing.Font(StringTable.GetFontName(), 9.75F);
            this.GetBtnCancel().Location = new System.Drawing.Point(288, 13);
            this.GetBtnCancel().Name = StringTable.BtnCancel_Name();
            this.GetBtnCancel().Size = new System.Drawing.Size(220, 23);
            this.GetBtnCancel().TabIndex = 2;
            this.GetBtnCancel().Text = StringTable.BtnCancel_Text();
            this.GetBtnCancel().UseVisualStyleBackColor = true;
            // 
            // Panel1
            // 
            this.GetPanel1().Controls.Add(this.GetLabel1());
            this.GetPanel1().Controls.Add(this.GetCmbDebtorAccountForRest());
            this.GetPanel1().Controls.Add(this.GetCmbMakingDebtorAccount());
            this.GetPanel1().Controls.Add(this.GetLabel2());
            this.GetPanel1().Dock = System.Windows.Forms.DockStyle.Fill;
            this.GetPanel1().Location = new System.Drawing.Point(0, 0);
            this.GetPanel1().Margin = new System.Windows.Forms.Padding(0);
            this.GetPanel1().Name = StringTable.CachedString863();
            this.GetPanel1().Size = new System.Drawing.Size(517, 134);
            this.GetPanel1().TabIndex = 0;
            // 
            // DebtorAccountForm
            // 
            this.AcceptButton = this.GetBtnOk();
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.CancelButton = this.GetBtnCancel();
            this.ClientSize = new System.Drawing.Size(517, 179);
            this.Controls.Add(this.GetTlpMain());
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringTable.Name();
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = StringTable.Text();
            this.GetTlpMain().ResumeLayout(false);
            this.GetPanel2().ResumeLayout(false);
            this.GetPanel1().ResumeLayout(false);
            this.GetPanel1().PerformLayout();
            this.ResumeLayout(false);

        }
        internal virtual Label GetLabel1()
        {
            return withEventsField_Label1;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        internal virtual void SetLabel1(Label value)
        {
            withEventsField_Label1 = value;
        }

        internal virtual ComboBox GetCmbMakingDebtorAccount()
        {
            return withEventsField_cmbMakingDebtorAccount;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        internal virtual void SetCmbMakingDebtorAccount(ComboBox value)
        {
            EventHandler handler = this.cmbMakingDebtorAccount_SelectedIndexChanged;
            if (withEventsField_cmbMakingDebtorAccount != null)
            {
                withEventsField_cmbMakingDebtorAccount.SelectedIndexChanged -= handler;
            }
            withEventsField_cmbMakingDebtorAccount = value;
            if (withEventsField_cmbMakingDebtorAccount != null)
            {
                withEventsField_cmbMakingDebtorAccount.SelectedIndexChanged += handler;
            }
        }

        internal virtual ComboBox GetCmbDebtorAccountForRest()
        {
            return withEventsField_cmbDebtorAccountForRest;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        internal virtual void SetCmbDebtorAccountForRest(ComboBox value)
        {
            EventHandler handler = this.cmbMakingDebtorAccount_SelectedIndexChanged;
            if (withEventsField_cmbDebtorAccountForRest != null)
            {
                withEventsField_cmbDebtorAccountForRest.SelectedIndexChanged -= handler;
            }
            withEventsField_cmbDebtorAccountForRest = value;
            if (withEventsField_cmbDebtorAccountForRest != null)
            {
                withEventsField_cmbDebtorAccountForRest.SelectedIndexChanged += handler;
            }
        }

        internal virtual Label GetLabel2()
        {
            return withEventsField_Label2;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        internal virtual void SetLabel2(Label value)
        {
            withEventsField_Label2 = value;
        }

        internal virtual TableLayoutPanel GetTlpMain()
        {
            return withEventsField_tlpMain;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        internal virtual void SetTlpMain(TableLayoutPanel value)
        {
            withEventsField_tlpMain = value;
        }

        internal virtual Panel GetPanel2()
        {
            return withEventsField_Panel2;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        internal virtual void SetPanel2(Panel value)
        {
            withEventsField_Panel2 = value;
        }

        internal virtual Panel GetPanel1()
        {
            return withEventsField_Panel1;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        internal virtual void SetPanel1(Panel value)
        {
            withEventsField_Panel1 = value;
        }

        internal virtual Button GetBtnCancel()
        {
            return withEventsField_btnCancel;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        internal virtual void SetBtnCancel(Button value)
        {
            withEventsField_btnCancel = value;
        }

        internal virtual Button GetBtnOk()
        {
            return withEventsField_btnOk;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        internal virtual void SetBtnOk(Button value)
        {
            withEventsField_btnOk = value;
        }


        #endregion

    }
}
