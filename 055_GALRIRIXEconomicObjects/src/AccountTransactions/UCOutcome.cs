/*
 * A WinForms control for entering an outgoing transaction, and its CurrentType reports Outcome.
 * The constructor first builds the designer layout, then hands the text boxes and the account
 * combo to the base class through ControlsInput so inherited code can reach those fields. Each
 * link label fills the text box beside it from an inherited Get method. The debtor account box is
 * read-only, so only its link changes it, and the chosen object is kept in its Tag.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using OBVEVO.Common.CS.UI.Controls;

namespace GALRIRIX.Economic.Objects.AccountTransactions
{
  public class UCOutcome : UCAccountTransactionBase
  {
    private System.ComponentModel.IContainer components;

    public override Type CurrentType {
      get { return typeof (Outcome); }
    }

    public UCOutcome()
    {
      InitializeComponent();
      // This must come after InitializeComponent, since the fields are null until it runs. Some
      // property and field names differ, such as txtDateTransaction taking txtTransactionDate, so
      // keep each pairing when renaming.
      ControlsInput = new AccountTransactionListControls {
        cmbAccountTarget = cmbAccountTarget,
        txtAmount = txtAmount,
        txtBasePayment = txtBasePayment,
        txtCategory = txtCategory,
        txtDeptorAccount = txtDeptorAccount,
        txtDocumentType = txtDocumentType,
        txtDoumentNumber = txtDoumentNumber,
        txtNotes = txtNotes,
        txtPayer = txtPayer,
        txtDateTransaction = txtTransactionDate,
        txtSubcategory = txtSubcategory,
        txtDateDocument = txtDocumentDate        
      };
    }

    private void lnkCategory_Click (object sender, EventArgs e)
    {
      txtCategory.Text = GetCategory();
    }
    private void lnkDeptorAccount_Click(object sender, EventArgs e)
    {
      // The selected object goes into Tag and its ToString text is shown; a null choice leaves Tag
      // null and the box empty.
      object drawee_account = GetDeptorAccount();
      txtDeptorAccount.Tag = drawee_account;
      txtDeptorAccount.Text = (drawee_account == null ? string.Empty : drawee_account.ToString());
    }

    private void lnkPayer_Click(object sender, EventArgs e)
    {
      txtPayer.Text = GetPayment();
    }
    private void lnkSubcategory_Click (object sender, EventArgs e)
    {
      txtSubcategory.Text = GetSubcategory();
    }
    /// <summary>
    /// Returns a fixed text unless a subclass overrides it, and the subcategory link copies that
    /// text into txtSubcategory.
    /// </summary>
    protected virtual string GetSubcategory()
    {
      return "Подкатегория";
    }
    protected override void Dispose(bool disposing)
    {
      // Only the disposing path releases the container, so a finalizer call skips managed objects.
      if (disposing && (components != null)) {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    #region "Windows Form Designer generated code"

    private void InitializeComponent()
    {
      datePicker1 = new DatePickerWF();
      datePicker2 = new DatePickerWF();
      lnkPayer = new LinkLabel();
      lblPayer = new Label();
      txtPayer = new TextBox();
      txtTransactionDate = new TextBox();
      Label9 = new Label();
      txtDocumentType = new TextBox();
      Label8 = new Label();
      txtDoumentNumber = new TextBox();
      Label7 = new Label();
      lblDeptorAccount = new Label();
      txtDocumentDate = new TextBox();
      Label6 = new Label();
      Label3 = new Label();
      txtNotes = new TextBox();
      label10 = new Label();
      Label5 = new Label();
      txtAmount = new TextBox();
      cmbAccountTarget = new ComboBox();
      Label4 = new Label();
      lblSubcategory = new Label();
      lblCategory = new Label();
      txtBasePayment = new TextBox();
      label11 = new Label();
      txtCategory = new TextBox();
      lnkCategory = new LinkLabel();
      lnkDeptorAccount = new LinkLabel();
      txtDeptorAccount = new TextBox();
      lnkSubcategory = new LinkLabel();
      txtSubcategory = new TextBox();
      SuspendLayout();
      datePicker1.Location = new Point(273, 8);
      datePicker1.Name = "datePicker1";
      datePicker1.Size = new Size(16, 16);
      datePicker1.TabIndex = 43;
      datePicker2.Location = new Point(273, 88);
      datePicker2.Name = "datePicker2";
      datePicker2.Size = new Size(16, 16);
      datePicker2.TabIndex = 43;
      lnkPayer.Anchor = ((AnchorStyles) ((AnchorStyles.Top | AnchorStyles.Right)));
      lnkPayer.AutoSize = true;
      lnkPayer.Location = new Point(428, 63);
      lnkPayer.Name = "lnkPayer";
      lnkPayer.Size = new Size(176, 17);
      lnkPayer.TabIndex = 31;
      lnkPayer.TabStop = true;
      lnkPayer.Text = "Выбрать из контрагентов";
      lnkPayer.Click += new EventHandler(lnkPayer_Click);
      lblPayer.AutoSize = true;
      lblPayer.FlatStyle = FlatStyle.System;
      lblPayer.Font = new Font("Tahoma", 8.25f);
      lblPayer.Location = new Point(14, 59);
      lblPayer.Name = "lblPayer";
      lblPayer.Size = new Size(91, 17);
      lblPayer.TabIndex = 30;
      lblPayer.Text = "Получатель:";
      txtPayer.Anchor = ((AnchorStyles) ((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right));
      txtPayer.Location = new Point(171, 59);
      txtPayer.MaxLength = 255;
      txtPayer.Name = "txtPayer";
      txtPayer.Size = new Size(253, 24);
      txtPayer.TabIndex = 29;
      txtPayer.WordWrap = false;
      txtTransactionDate.Location = new Point(171, 85);
      txtTransactionDate.MaxLength = 50;
      txtTransactionDate.Name = "txtTransactionDate";
      txtTransactionDate.Size = new Size(96, 24);
      txtTransactionDate.TabIndex = 26;
      txtTransactionDate.WordWrap = false;
      Label9.AutoSize = true;
      Label9.FlatStyle = FlatStyle.System;
      Label9.Font = new Font("Tahoma", 8.25f);
      Label9.Location = new Point(14, 85);
      Label9.Name = "Label9";
      Label9.Size = new Size(104, 17);
      Label9.TabIndex = 25;
      Label9.Text = "Дата платежа:";
      txtDocumentType.Anchor = ((AnchorStyles) ((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right));
      txtDocumentType.Location = new Point(171, 34);
      txtDocumentType.MaxLength = 50;
      txtDocumentType.Name = "txtDocumentType";
      txtDocumentType.Size = new Size(433, 24);
      txtDocumentType.TabIndex = 2;
      txtDocumentType.WordWrap = false;
      Label8.AutoSize = true;
      Label8.FlatStyle = FlatStyle.System;
      Label8.Font = new Font("Tahoma", 8.25f);
      Label8.Location = new Point(14, 34);
      Label8.Name = "Label8";
      Label8.Size = new Size(111, 17);
      Label8.TabIndex = 21;
      Label8.Text = "Тип документа:";
      txtDoumentNumber.Anchor = ((AnchorStyles) ((AnchorStyles.Top | AnchorStyles.Right)));
      txtDoumentNumber.Location = new Point(508, 8);
      txtDoumentNumber.MaxLength = 50;
      txtDoumentNumber.Name = "txtDoumentNumber";
      txtDoumentNumber.Size = new Size(96, 24);
      txtDoumentNumber.TabIndex = 1;
      txtDoumentNumber.WordWrap = false;
      Label7.Anchor = ((AnchorStyles) ((AnchorStyles.Top | AnchorStyles.Right)));
      Label7.AutoSize = true;
      Label7.FlatStyle = FlatStyle.System;
      Label7.Font = new Font("Tahoma", 8.25f);
      Label7.Location = new Point(372, 8);
      Label7.Name = "Label7";
      Label7.Size = new Size(128, 17);
      Label7.TabIndex = 19;
      Label7.Text = "Номер документа:";
      lblDeptorAccount.AutoSize = true;
      lblDeptorAccount.FlatStyle = FlatStyle.System;
      lblDeptorAccount.Font = new Font("Tahoma", 8.25f);
      lblDeptorAccount.Location = new Point(14, 214);
      lblDeptorAccount.Name = "lblDeptorAccount";
      lblDeptorAccount.Size = new Size(122, 17);
      lblDeptorAccount.TabIndex = 15;
      lblDeptorAccount.Text = "Банковский счет:";
      txtDocumentDate.Location = new Point(171, 5);
      txtDocumentDate.MaxLength = 50;
      txtDocumentDate.Name = "txtDocumentDate";
      txtDocumentDate.Size = new Size(96, 24);
      txtDocumentDate.TabIndex = 0;
      txtDocumentDate.WordWrap = false;
      Label6.AutoSize = true;
      Label6.FlatStyle = FlatStyle.System;
      Label6.Font = new Font("Tahoma", 8.25f);
      Label6.Location = new Point(14, 8);
      Label6.Name = "Label6";
      Label6.Size = new Size(119, 17);
      Label6.TabIndex = 0;
      Label6.Text = "Дата документа:";
      Label3.AutoSize = true;
      Label3.FlatStyle = FlatStyle.System;
      Label3.ForeColor = SystemColors.GrayText;
      Label3.Location = new Point(380, 114);
      Label3.Name = "Label3";
      Label3.Size = new Size(210, 17);
      Label3.TabIndex = 8;
      Label3.Text = "Откуда списываются средства";
      txtNotes.AcceptsReturn = true;
      txtNotes.Anchor = ((AnchorStyles) ((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right));
      txtNotes.Location = new Point(171, 267);
      txtNotes.Multiline = true;
      txtNotes.Name = "txtNotes";
      txtNotes.ScrollBars = ScrollBars.Vertical;
      txtNotes.Size = new Size(427, 39);
      txtNotes.TabIndex = 9;
      label10.FlatStyle = FlatStyle.System;
      label10.Font = new Font("Tahoma", 8.25f);
      label10.Location = new Point(14, 270);
      label10.Name = "label10";
      label10.Size = new Size(84, 14);
      label10.TabIndex = 17;
      label10.Text = "Примечание:";
      Label5.AutoSize = true;
      Label5.FlatStyle = FlatStyle.System;
      Label5.Font = new Font("Tahoma", 8.25f);
      Label5.Location = new Point(14, 138);
      Label5.Name = "Label5";
      Label5.Size = new Size(55, 17);
      Label5.TabIndex = 9;
      Label5.Text = "Сумма:";
      txtAmount.Location = new Point(171, 135);
      txtAmount.MaxLength = 12;
      txtAmount.Name = "txtAmount";
      txtAmount.Size = new Size(152, 24);
      txtAmount.TabIndex = 5;
      txtAmount.WordWrap = false;
      cmbAccountTarget.DropDownStyle = ComboBoxStyle.DropDownList;
      cmbAccountTarget.ItemHeight = 17;
      cmbAccountTarget.Location = new Point(171, 110);
      cmbAccountTarget.Name = "cmbAccountTarget";
      cmbAccountTarget.Size = new Size(201, 25);
      cmbAccountTarget.TabIndex = 4;
      Label4.AutoSize = true;
      Label4.FlatStyle = FlatStyle.System;
      Label4.Font = new Font("Tahoma", 8.25f);
      Label4.Location = new Point(14, 110);
      Label4.Name = "Label4";
      Label4.Size = new Size(71, 17);
      Label4.TabIndex = 6;
      Label4.Text = "Со счета:";
      lblSubcategory.AutoSize = true;
      lblSubcategory.FlatStyle = FlatStyle.System;
      lblSubcategory.Font = new Font("Tahoma", 8.25f);
      lblSubcategory.Location = new Point(14, 188);
      lblSubcategory.Name = "lblSubcategory";
      lblSubcategory.Size = new Size(161, 17);
      lblSubcategory.TabIndex = 13;
      lblSubcategory.Text = "Подкатегория расхода:";
      lblCategory.AutoSize = true;
      lblCategory.FlatStyle = FlatStyle.System;
      lblCategory.Font = new Font("Tahoma", 8.25f);
      lblCategory.Location = new Point(14, 164);
      lblCategory.Name = "lblCategory";
      lblCategory.Size = new Size(137, 17);
      lblCategory.TabIndex = 11;
      lblCategory.Text = "Категория расхода:";
      txtBasePayment.Anchor = ((AnchorStyles) ((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right));
      txtBasePayment.Location = new Point(171, 239);
      txtBasePayment.MaxLength = 255;
      txtBasePayment.Name = "txtBasePayment";
      txtBasePayment.Size = new Size(432, 24);
      txtBasePayment.TabIndex = 32;
      txtBasePayment.WordWrap = false;
      label11.AutoSize = true;
      label11.FlatStyle = FlatStyle.System;
      label11.Font = new Font("Tahoma", 8.25f);
      label11.Location = new Point(13, 241);
      label11.Name = "label11";
      label11.Size = new Size(142, 17);
      label11.TabIndex = 33;
      label11.Text = "Основание платежа:";
      txtCategory.Anchor = ((AnchorStyles) ((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right));
      txtCategory.Location = new Point(171, 163);
      txtCategory.MaxLength = 255;
      txtCategory.Name = "txtCategory";
      txtCategory.Size = new Size(350, 24);
      txtCategory.TabIndex = 44;
      txtCategory.WordWrap = false;
      lnkCategory.Anchor = ((AnchorStyles) ((AnchorStyles.Top | AnchorStyles.Right)));
      lnkCategory.AutoSize = true;
      lnkCategory.Location = new Point(527, 166);
      lnkCategory.Name = "lnkCategory";
      lnkCategory.Size = new Size(76, 17);
      lnkCategory.TabIndex = 45;
      lnkCategory.TabStop = true;
      lnkCategory.Text = "Выбрать...";
      lnkCategory.Click += new EventHandler (lnkCategory_Click);
      lnkDeptorAccount.Anchor = ((AnchorStyles) ((AnchorStyles.Top | AnchorStyles.Right)));
      lnkDeptorAccount.AutoSize = true;
      lnkDeptorAccount.Location = new Point(527, 216);
      lnkDeptorAccount.Name = "lnkDeptorAccount";
      lnkDeptorAccount.Size = new Size(76, 17);
      lnkDeptorAccount.TabIndex = 47;
      lnkDeptorAccount.TabStop = true;
      lnkDeptorAccount.Text = "Выбрать...";
      lnkDeptorAccount.Click += new EventHandler (lnkDeptorAccount_Click);
      txtDeptorAccount.Anchor = ((AnchorStyles) ((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right));
      txtDeptorAccount.Location = new Point(171, 213);
      txtDeptorAccount.MaxLength = 255;
      txtDeptorAccount.Name = "txtDeptorAccount";
      txtDeptorAccount.ReadOnly = true;
      txtDeptorAccount.Size = new Size(350, 24);
      txtDeptorAccount.TabIndex = 46;
      txtDeptorAccount.WordWrap = false;
      lnkSubcategory.Anchor = ((AnchorStyles) ((AnchorStyles.Top | AnchorStyles.Right)));
      lnkSubcategory.AutoSize = true;
      lnkSubcategory.Location = new Point(527, 191);
      lnkSubcategory.Name = "lnkSubcategory";
      lnkSubcategory.Size = new Size(76, 17);
      lnkSubcategory.TabIndex = 49;
      lnkSubcategory.TabStop = true;
      lnkSubcategory.Text = "Выбрать...";
      lnkSubcategory.Click += new EventHandler (lnkSubcategory_Click);
      txtSubcategory.Anchor = ((AnchorStyles) ((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right));
      txtSubcategory.Location = new Point(171, 188);
      txtSubcategory.MaxLength = 255;
      txtSubcategory.Name = "txtSubcategory";
      txtSubcategory.Size = new Size(350, 24);
      txtSubcategory.TabIndex = 48;
      txtSubcategory.WordWrap = false;
      AutoScaleDimensions = new SizeF(8, 17);
      AutoScaleMode = AutoScaleMode.Font;
      Controls.Add (lnkSubcategory);
      Controls.Add (txtSubcategory);
      Controls.Add (lnkDeptorAccount);
      Controls.Add (txtDeptorAccount);
      Controls.Add (lnkCategory);
      Controls.Add (txtCategory);
      Controls.Add(datePicker1);
      Controls.Add (txtBasePayment);
      Controls.Add (label11);
      Controls.Add (lnkPayer);
      Controls.Add (lblPayer);
      Controls.Add (txtPayer);
      Controls.Add (txtTransactionDate);
      Controls.Add (Label9);
      Controls.Add (txtDocumentType);
      Controls.Add (Label8);
      Controls.Add (txtDoumentNumber);
      Controls.Add (Label7);
      Controls.Add (lblDeptorAccount);
      Controls.Add (txtDocumentDate);
      Controls.Add (Label6);
      Controls.Add (Label3);
      Controls.Add (txtNotes);
      Controls.Add (label10);
      Controls.Add (Label5);
      Controls.Add (txtAmount);
      Controls.Add (cmbAccountTarget);
      Controls.Add (Label4);
      Controls.Add (lblSubcategory);
      Controls.Add (lblCategory);
      Controls.Add(datePicker2);
      Font = new Font("Tahoma", 8.25f);
      Name = "UCOutcome";
      Padding = new Padding (4);
      Size = new Size (617, 314);
      ResumeLayout (false);
      PerformLayout();
    }

    internal System.Windows.Forms.Label lblPayer;
    internal System.Windows.Forms.Label Label9;
    internal System.Windows.Forms.Label Label8;
    internal System.Windows.Forms.Label Label7;
    internal System.Windows.Forms.Label lblDeptorAccount;
    internal System.Windows.Forms.Label Label6;
    internal System.Windows.Forms.Label Label3;
    internal System.Windows.Forms.Label label10;
    internal System.Windows.Forms.Label Label5;
    internal System.Windows.Forms.TextBox txtAmount;
    internal System.Windows.Forms.ComboBox cmbAccountTarget;
    internal System.Windows.Forms.TextBox txtNotes;
    internal System.Windows.Forms.TextBox txtDocumentDate;
    internal System.Windows.Forms.Label Label4;
    /// <summary>
    /// The date pickers are not passed in ControlsInput. datePicker1 sits at x 273, just right of
    /// txtDocumentDate, which spans x 171 to 267, and datePicker2 sits the same way beside
    /// txtTransactionDate.
    /// </summary>
    private DatePickerWF datePicker1;
    internal System.Windows.Forms.TextBox txtDoumentNumber;
    internal System.Windows.Forms.TextBox txtDocumentType;
    internal System.Windows.Forms.TextBox txtTransactionDate;
    private DatePickerWF datePicker2;
    internal System.Windows.Forms.TextBox txtPayer;
    internal System.Windows.Forms.LinkLabel lnkPayer;
    internal System.Windows.Forms.TextBox txtBasePayment;
    internal System.Windows.Forms.Label label11;
    internal System.Windows.Forms.TextBox txtSubcategory;
    internal System.Windows.Forms.TextBox txtCategory;
    internal System.Windows.Forms.LinkLabel lnkCategory;
    internal System.Windows.Forms.LinkLabel lnkDeptorAccount;
    internal System.Windows.Forms.TextBox txtDeptorAccount;
    internal System.Windows.Forms.Label lblSubcategory;
    internal System.Windows.Forms.LinkLabel lnkSubcategory;
    internal System.Windows.Forms.Label lblCategory;
    #endregion
  }
}
