/*
 * A modal WinForms dialog that hosts the WPF UCInsuranceEdit control. On OK it checks the dates
 * and completeness, builds a ContractInfo from the edited entry, and publishes that entry as
 * ContractStore's current contract for the calling screen to read. While the checks fail the
 * dialog stays open; the Cancel button has DialogResult.Cancel, so ShowDialog returns Cancel.
 */
namespace App.Mail.Tracking;

using AmaCore;
using App.Dialogs2;
using App.Resources;
using GARTARO.Data.CS.Managers.Insurance.Controls;

public class InsuranceEditDialog : global::System.Windows.Forms.Form {
    public ContractInfo Entry
    {
        get { return this.entry; }
        set { this.entry = value; }
    }


    public InsuranceEditDialog()
    {
        this.InitializeComponent();
    }
    protected override void Dispose(bool disposing)
    {
        if (disposing && this.components != null) {
            this.components.Dispose();
        }
        base.Dispose(disposing);
    }

    private void OkButton_Click(object sender, System.EventArgs e)
    {
        // Invalid start or end dates produce a warning and keep the dialog open.
        if (!this.insuranceEdit.Instance.IsStartValid || !this.insuranceEdit.Instance.IsEndValid) {
            MessageDisplay.ShowWarning(this, StringTable.COL());
            return;
        }
        // An incomplete entry also keeps the dialog open, but with no message.
        if (!this.insuranceEdit.Instance.IsComplete) {
            return;
        }
        this.Entry = new ContractInfo {
            Name = this.insuranceEdit.Instance.GetTitle(),
            StartDate = this.insuranceEdit.Instance.GetStart(),
            EndDate = this.insuranceEdit.Instance.GetEnd(),
            Number = this.insuranceEdit.Instance.GetNumber()
        };
        // Callers such as UCInsuranceMain read the result back from ContractStore, so this must
        // happen before the dialog reports OK.
        ContractStore.SetCurrentContract(this.insuranceEdit.Instance);
        // Setting DialogResult before Close makes ShowDialog return OK to the caller.
        DialogResult = global::System.Windows.Forms.DialogResult.OK;
        this.Close();
    }

    private void Cancel_Click(object sender, System.EventArgs e)
    {
        this.Close();
    }

    private void InitializeComponent() {
        this.elementHost = new global::System.Windows.Forms.Integration.ElementHost();
        this.insuranceEdit = new global::GARTARO.Data.CS.Managers.Insurance.Controls.UCInsuranceEdit();
        this.btnOk = new global::System.Windows.Forms.Button();
        this.btnCancel = new global::System.Windows.Forms.Button();
        this.buttonsPanel = new global::System.Windows.Forms.Panel();
        this.buttonsPanel.SuspendLayout();
        base.SuspendLayout();
        this.elementHost.Dock = global::System.Windows.Forms.DockStyle.Fill;
        this.elementHost.Location = new global::System.Drawing.Point(0, 0);
        this.elementHost.Name = "elementHost1";
        this.elementHost.Size = new global::System.Drawing.Size(390, 249);
        this.elementHost.TabIndex = 1;
        this.elementHost.Text = "elementHost1";
        this.elementHost.Child = this.insuranceEdit;
        this.btnOk.Anchor = global::System.Windows.Forms.AnchorStyles.Bottom | global::System.Windows.Forms.AnchorStyles.Right;
        this.btnOk.FlatStyle = global::System.Windows.Forms.FlatStyle.System;
        this.btnOk.Font = new global::System.Drawing.Font("Times New Roman", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, 204);
        this.btnOk.Location = new global::System.Drawing.Point(180, 6);
        this.btnOk.Name = "btnOk";
        this.btnOk.Size = new global::System.Drawing.Size(96, 24);
        this.btnOk.TabIndex = 2;
        this.btnOk.Text = "OK";
        this.btnOk.UseVisualStyleBackColor = true;
        this.btnOk.Click += new global::System.EventHandler(this.OkButton_Click);
        this.btnCancel.Anchor = global::System.Windows.Forms.AnchorStyles.Bottom | global::System.Windows.Forms.AnchorStyles.Right;
        this.btnCancel.DialogResult = global::System.Windows.Forms.DialogResult.Cancel;
        this.btnCancel.FlatStyle = global::System.Windows.Forms.FlatStyle.System;
        this.btnCancel.Font = new global::System.Drawing.Font("Times New Roman", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, 204);
        this.btnCancel.Location = new global::System.Drawing.Point(282, 6);
        this.btnCancel.Name = "btnCancel";
        this.btnCancel.Size = new global::System.Drawing.Size(96, 24);
        this.btnCancel.TabIndex = 3;
        this.btnCancel.Text = "Отмена";
        this.btnCancel.UseVisualStyleBackColor = true;
        this.btnCancel.Click += new global::System.EventHandler(this.Cancel_Click);
        this.buttonsPanel.Controls.Add(this.btnOk);
        this.buttonsPanel.Controls.Add(this.btnCancel);
        this.buttonsPanel.Dock = global::System.Windows.Forms.DockStyle.Bottom;
        this.buttonsPanel.Location = new global::System.Drawing.Point(0, 213);
        this.buttonsPanel.Name = "ButtonsPanel";
        this.buttonsPanel.Size = new global::System.Drawing.Size(390, 36);
        this.buttonsPanel.TabIndex = 4;
        base.AcceptButton = this.btnOk;
        this.AutoScaleDimensions = new global::System.Drawing.SizeF(6f, 13f);
        this.AutoScaleMode = global::System.Windows.Forms.AutoScaleMode.Font;
        base.CancelButton = this.btnCancel;
        base.ClientSize = new global::System.Drawing.Size(390, 249);
        base.Controls.Add(this.buttonsPanel);
        base.Controls.Add(this.elementHost);
        base.FormBorderStyle = global::System.Windows.Forms.FormBorderStyle.FixedDialog;
        base.MaximizeBox = false;
        base.MinimizeBox = false;
        base.Name = "InsuranceEdit";
        base.ShowInTaskbar = false;
        base.StartPosition = global::System.Windows.Forms.FormStartPosition.CenterParent;
        this.Text = "Редактирование информации о страховщике";
        this.buttonsPanel.ResumeLayout(false);
        base.ResumeLayout(false);
    }

    private ContractInfo entry;

    private global::System.ComponentModel.IContainer components;

    private global::System.Windows.Forms.Integration.ElementHost elementHost;

    private global::GARTARO.Data.CS.Managers.Insurance.Controls.UCInsuranceEdit insuranceEdit;

    private global::System.Windows.Forms.Button btnOk;

    private global::System.Windows.Forms.Button btnCancel;

    private global::System.Windows.Forms.Panel buttonsPanel;
}
