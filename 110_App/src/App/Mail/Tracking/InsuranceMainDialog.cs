/*
 * A modal dialog that lists insurer contracts through the WPF UCInsuranceMain control. Its
 * constructor loads the contracts for the given id into ContractStore, and it can append one extra
 * entry, before the hosted control is built and reads them.
 */
namespace App.Mail.Tracking;

using System;
using App.Dialogs2;
using GARTARO.Data.CS.Managers.Insurance.Controls;

public class InsuranceMainDialog : global::System.Windows.Forms.Form {
    public InsuranceMainDialog(string fid, string instTitle, string instNumber)
    {
        // Loading and the optional append must come before InitializeComponent, because
        // UCInsuranceMain's constructor reads ContractStore.
        ContractStore.LoadContracts(fid);
        // An entry is added when either the title or the number is non-empty; the missing one
        // becomes an empty string.
        if (!string.IsNullOrEmpty(instTitle) || !string.IsNullOrEmpty(instNumber)) {
            var model = new ContractEntry();
            model.SetTitle(instTitle ?? string.Empty);
            model.SetNumber(instNumber ?? string.Empty);
            // Both dates are DateTime.MinValue, so once the list control sorts by descending start
            // this entry comes last.
            model.SetEnd(DateTime.MinValue);
            model.SetStart(DateTime.MinValue);
            ContractStore.GetContracts().Add(model);
        }
        this.InitializeComponent();
    }

    private void OkButton_Click(object sender, System.EventArgs e) {
        // Setting DialogResult on a modal form closes it and returns OK from ShowDialog.
        this.DialogResult = global::System.Windows.Forms.DialogResult.OK;
    }

    private void Cancel_Click(object sender, System.EventArgs e)
    {
        this.Close();
    }
    protected override void Dispose(bool disposing)
    {
        if (disposing && this.components != null) {
            this.components.Dispose();
        }
        base.Dispose(disposing);
    }

    private void InitializeComponent() {
        this.btnOk = new global::System.Windows.Forms.Button();
        this.btnCancel = new global::System.Windows.Forms.Button();
        this.elementHost = new global::System.Windows.Forms.Integration.ElementHost();
        this.insuranceMain = new GARTARO.Data.CS.Managers.Insurance.Controls.UCInsuranceMain();
        this.buttonsPanel = new global::System.Windows.Forms.Panel();
        this.buttonsPanel.SuspendLayout();
        base.SuspendLayout();
        this.elementHost.Dock = global::System.Windows.Forms.DockStyle.Fill;
        this.elementHost.Location = new global::System.Drawing.Point(0, 0);
        this.elementHost.Name = "elementHost1";
        this.elementHost.Size = new System.Drawing.Size(629, 346);
        this.elementHost.TabIndex = 1;
        this.elementHost.Text = "elementHost1";
        this.elementHost.Child = this.insuranceMain;
        this.btnOk.Anchor = global::System.Windows.Forms.AnchorStyles.Bottom | global::System.Windows.Forms.AnchorStyles.Right;
        this.btnOk.FlatStyle = global::System.Windows.Forms.FlatStyle.System;
        this.btnOk.Font = new global::System.Drawing.Font("Times New Roman", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, 204);
        this.btnOk.Location = new global::System.Drawing.Point(419, 6);
        this.btnOk.Name = "btnOk";
        this.btnOk.Size = new System.Drawing.Size(96, 24);
        this.btnOk.TabIndex = 2;
        this.btnOk.Text = "ОК";
        this.btnOk.UseVisualStyleBackColor = true;
        this.btnOk.Click += new global::System.EventHandler(this.OkButton_Click);
        this.btnCancel.Anchor = global::System.Windows.Forms.AnchorStyles.Bottom | global::System.Windows.Forms.AnchorStyles.Right;
        this.btnCancel.DialogResult = global::System.Windows.Forms.DialogResult.Cancel;
        this.btnCancel.FlatStyle = global::System.Windows.Forms.FlatStyle.System;
        this.btnCancel.Font = new global::System.Drawing.Font("Times New Roman", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, 204);
        this.btnCancel.Location = new global::System.Drawing.Point(521, 6);
        this.btnCancel.Name = "btnCancel";
        this.btnCancel.Size = new System.Drawing.Size(96, 24);
        this.btnCancel.TabIndex = 3;
        this.btnCancel.Text = "Отмена";
        this.btnCancel.UseVisualStyleBackColor = true;
        this.btnCancel.Click += new global::System.EventHandler(this.Cancel_Click);
        this.buttonsPanel.Controls.Add(this.btnOk);
        this.buttonsPanel.Controls.Add(this.btnCancel);
        this.buttonsPanel.Dock = global::System.Windows.Forms.DockStyle.Bottom;
        this.buttonsPanel.Location = new global::System.Drawing.Point(0, 310);
        this.buttonsPanel.Name = "ButtonsPanel";
        this.buttonsPanel.Size = new System.Drawing.Size(629, 36);
        this.buttonsPanel.TabIndex = 4;
        base.AcceptButton = this.btnOk;
        this.AutoScaleDimensions = new global::System.Drawing.SizeF(6f, 13f);
        this.AutoScaleMode = global::System.Windows.Forms.AutoScaleMode.Font;
        base.CancelButton = this.btnCancel;
        base.ClientSize = new System.Drawing.Size(629, 346);
        base.Controls.Add(this.buttonsPanel);
        base.Controls.Add(this.elementHost);
        base.FormBorderStyle = global::System.Windows.Forms.FormBorderStyle.FixedDialog;
        base.MaximizeBox = false;
        base.MinimizeBox = false;
        base.Name = "InsuranceMain";
        this.RightToLeft = global::System.Windows.Forms.RightToLeft.No;
        base.ShowInTaskbar = false;
        base.StartPosition = global::System.Windows.Forms.FormStartPosition.CenterParent;
        this.Text = "Страховщики";
        this.buttonsPanel.ResumeLayout(false);
        base.ResumeLayout(false);
    }

    private global::System.ComponentModel.IContainer components;

    private global::System.Windows.Forms.Integration.ElementHost elementHost;

    private global::GARTARO.Data.CS.Managers.Insurance.Controls.UCInsuranceMain insuranceMain;

    private global::System.Windows.Forms.Button btnOk;

    private global::System.Windows.Forms.Button btnCancel;

    private global::System.Windows.Forms.Panel buttonsPanel;
}
