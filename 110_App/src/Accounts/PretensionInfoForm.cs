/*
 * Edits one pretension record in a modal dialog. Either constructor fills the checkboxes, masked
 * date boxes and text fields; the second one restores them from JSON. Init then hooks both date
 * boxes to ValidateInputs, which decides whether OK is enabled. OK runs Submit, which serializes
 * the fields into jsonInfo and closes with DialogResult.OK. Ticking the answer-received box goes
 * through fnInit, which enables the answer inputs and revalidates. The template button finds a
 * document for the object type and opens it through the IDocumentWorkspace given at construction.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Drawing;
using System.Windows.Forms;
using Newtonsoft.Json;
using GARTARO.Domain.DebtorDebt;
using App.Grid;
using App.Resources;
using AmaCore;
using AppointmentSync;
using DataSync;
using Dialogs2;

namespace Accounts;

public class PretensionInfoForm : Form
{
    /// <summary>
    /// Replaced by a new instance on each ValidateInputs call, so it holds only the latest check.
    /// </summary>
    protected FormValidator validator;
    /// <summary>
    /// Set by Submit to a serialized DebtPretenzionInfoData; the second constructor reads the same
    /// shape back.
    /// </summary>
    public string jsonInfo = string.Empty;
    /// <summary>
    /// Copied from cbSended in Submit; keeps its default of true when the dialog is cancelled.
    /// </summary>
    public bool isSend = true;
    public string sendDate = string.Empty;
    private bool debtTypeIsByd;
    /// <summary>
    /// Passed unchanged to IDocumentWorkspace.Open when a template document is opened.
    /// </summary>
    private Guid sendIdType = Guid.Empty;
    private Guid objectTypeId = Guid.Empty;
    private IDocumentWorkspace eventsForms;
    private Guid documentId;
    private IContainer components;
    internal Panel mainPanel;
    internal DatePickerControl answerDatePicker;
    internal DatePickerControl answerStatusIcon;
    internal Label currencyLabel;
    internal TextBox notesTextBox;
    internal Label notesLabel;
    internal FormattedTextBox txtApprSumm;
    internal Label approvedSumLabel;
    internal MaskedTextBox answerDateTextBox;
    internal MaskedTextBox sendDateTextBox;
    internal CheckBox answerReceivedCheckBox;
    internal CheckBox cbSended;
    internal Button templateButton;
    internal Panel buttonPanel;
    internal Button cancelButton;
    internal Button okButton;
    private CheckBox cbIsDescrShown;
    public PictureBox helpPictureBox;
    private ToolTip toolTip;

    public PretensionInfoForm(
        bool debtTypeIsByd,
        Guid objectTypeId,
        Guid denTypeId, 
        IDocumentWorkspace events, 
        bool editMode, 
        Guid documentId)
    {
        this.InitializeComponent();
        this.debtTypeIsByd = debtTypeIsByd;
        this.sendIdType = denTypeId;
        this.eventsForms = events;
        this.objectTypeId = objectTypeId;
        this.documentId = documentId;

        templateButton.Enabled = editMode;

        // The answer inputs follow answerReceivedCheckBox, which is still unchecked here after
        // InitializeComponent.
        answerDateTextBox.Enabled = answerReceivedCheckBox.Checked;
        txtApprSumm.Enabled = answerReceivedCheckBox.Checked;
        // Init runs last so the first validation sees the final control state.
        this.Init();
    }
    public PretensionInfoForm(
        string reminderInfo,
        bool debtTypeIsByd,
        Guid presonTypeId,
        Guid denTypeId,
        IDocumentWorkspace events,
        bool editMode,
        Guid documentId)
    {
        this.InitializeComponent();
        // reminderInfo is expected to hold the JSON that Submit produces; its properties are read
        // straight afterwards.
        DebtPretenzionInfoData reminder = JsonConvert.DeserializeObject<DebtPretenzionInfoData>(reminderInfo);
        this.debtTypeIsByd = debtTypeIsByd;
        this.objectTypeId = presonTypeId;
        this.sendIdType = denTypeId;
        this.eventsForms = events;
        this.documentId = documentId;
        templateButton.Enabled = editMode;

        cbSended.Checked = reminder.IsSend;
        // Setting this to true raises CheckedChanged, so fnInit already runs here and enables
        // answerDatePicker and validates once.
        answerReceivedCheckBox.Checked = reminder.IsAnswerReceived;
        cbIsDescrShown.Checked = reminder.IsNotesShown;
        txtApprSumm.Enabled = answerReceivedCheckBox.Checked;
        // An empty stored date leaves the masked box as InitializeComponent made it.
        if (reminder.SendDate != string.Empty)
        {
            sendDateTextBox.Text = reminder.SendDate;
        }
        if (reminder.AnswerReceivedDate != string.Empty)
        {
            answerDateTextBox.Text = reminder.AnswerReceivedDate;
        }
        answerDateTextBox.Enabled = answerReceivedCheckBox.Checked;
        txtApprSumm.Text = reminder.ApprovedSumm;
        notesTextBox.Text = reminder.Notes;
        // Validation is hooked only after all restored texts are set, so those assignments do not
        // trigger it.
        this.Init();

    }
    public void Submit(object _,EventArgs __)
    {
        // A date is kept only when IsFilledDate accepts its box; it is reparsed and written with
        // ToShortDateString in the current culture, otherwise stored as an empty string.
        var pretenzionReminder = new DebtPretenzionInfoData()
        {
            IsSend = cbSended.Checked,
            IsAnswerReceived = answerReceivedCheckBox.Checked,
            SendDate = FormValidator.IsFilledDate(sendDateTextBox, false) ? DateTime.Parse(sendDateTextBox.Text).ToShortDateString() : string.Empty,
            AnswerReceivedDate = FormValidator.IsFilledDate(answerDateTextBox, false) ? DateTime.Parse(answerDateTextBox.Text).ToShortDateString() : string.Empty,
            ApprovedSumm = txtApprSumm.Text,
            Notes = notesTextBox.Text,
            IsNotesShown = cbIsDescrShown.Checked,
        };
        jsonInfo = JsonConvert.SerializeObject(pretenzionReminder);
        this.isSend = cbSended.Checked;
        // Setting DialogResult before Close makes ShowDialog return OK.
        DialogResult = DialogResult.OK;
        this.Close();
    }
    private void SelectTemplateButton_Click(object _,EventArgs __)
    {
        // Debts flagged debtTypeIsByd use BudgetTemplateId; all others use the default template
        // id.
        Guid sendId = new Guid(StringTable.DefaultTemplateId());
        if(debtTypeIsByd)
        {
            sendId = new Guid(StringTable.BudgetTemplateId());
        }
        DocumentResult document = DocumentService.FindDocuments(this.objectTypeId, sendId);
        // An empty Items list opens nothing.
        if (!document.Items.Any())
        {
            return;
        }
        // Only the first found document is opened, with this form and documentId handed to the
        // workspace.
        this.eventsForms.Open(sendId, document.Items[0].Id, this.sendIdType, this, this.documentId);
    }

    /// <summary>
    /// Handles answerReceivedCheckBox.CheckedChanged; unchecking disables the answer date, sum and
    /// picker again before revalidating.
    /// </summary>
    private void fnInit(object _, EventArgs __)
    {
        answerDateTextBox.Enabled = answerReceivedCheckBox.Checked;
        txtApprSumm.Enabled = answerReceivedCheckBox.Checked;
        answerDatePicker.Enabled = answerReceivedCheckBox.Checked;
        this.ValidateInputs(null, null);
    }

    private void Init()
    {
        sendDateTextBox.TextChanged += this.ValidateInputs;
        answerDateTextBox.TextChanged += this.ValidateInputs;        
        this.ValidateInputs(null, null);
    }

    /// <summary>
    /// Runs on each text change of either date box and from fnInit. Both boxes are reset to valid,
    /// then checked with CheckFilled; OK is enabled only if IsEmpty holds afterwards.
    /// </summary>
    public void ValidateInputs(object _, EventArgs __)
    {
        validator = new FormValidator();
        validator.Activate();

        validator.MarkValid(sendDateTextBox);
        validator.CheckFilled(sendDateTextBox, false);
        validator.MarkValid(answerDateTextBox);
        validator.CheckFilled(answerDateTextBox, false);

        okButton.Enabled = validator.IsEmpty();
    }
    private void OnEnterDateControl(object? sender, EventArgs __)
    {
        // Handles Click and Enter of both date boxes and acts only when the text equals
        // StringTable.CachedString997().
        if (sender is MaskedTextBox textBox && textBox.Text == StringTable.CachedString997())
        {
            // BeginInvoke defers the selection until the current click or focus event is handled,
            // so the caret is not left where the mouse put it.
            BeginInvoke(new MethodInvoker(() =>
            {
                textBox.Select(0, 0); // устанавливаем курсор в начало строки
            }));
        }
    }
    private void Form_Load(object _, EventArgs __)
    {
        this.ShowHelpIcon();
    }
    private void ShowHelpIcon()
    {
        helpPictureBox.Image = ImageResources.LoadIcon(StringTable.HelpIconName());
        // 10000 ms keeps the notes hint up for ten seconds.
        toolTip.AutoPopDelay = 10000;
        toolTip.SetToolTip(helpPictureBox, StringTable.NotesHintText());
    }

    protected override void Dispose(bool disposing)
    {
        if (disposing && components != null)
        {
            components.Dispose();
        }
        base.Dispose(disposing);
    }

    /// <summary>
    /// Wires the date boxes to OnEnterDateControl, the answer checkbox to fnInit, okButton to
    /// Submit and Load to Form_Load. cancelButton carries DialogResult.Cancel, so it closes without
    /// Submit and leaves jsonInfo unchanged.
    /// </summary>
    private void InitializeComponent()
    {
        this.components = new Container();
        this.mainPanel = new Panel();
        this.helpPictureBox = new PictureBox();
        this.cbIsDescrShown = new CheckBox();
        this.currencyLabel = new Label();
        this.notesTextBox = new TextBox();
        this.notesLabel = new Label();
        this.approvedSumLabel = new Label();
        this.answerDateTextBox = new MaskedTextBox();
        this.sendDateTextBox = new MaskedTextBox();
        this.answerReceivedCheckBox = new CheckBox();
        this.cbSended = new CheckBox();
        this.templateButton = new Button();
        this.buttonPanel = new Panel();
        this.okButton = new Button();
        this.cancelButton = new Button();
        this.toolTip = new ToolTip(this.components);
        this.answerDatePicker = new DatePickerControl();
        this.answerStatusIcon = new DatePickerControl();
        this.txtApprSumm = new FormattedTextBox();
        this.mainPanel.SuspendLayout();
        ((ISupportInitialize)(this.helpPictureBox)).BeginInit();
        this.buttonPanel.SuspendLayout();
        this.SuspendLayout();

        this.mainPanel.Controls.Add(this.helpPictureBox);
        this.mainPanel.Controls.Add(this.cbIsDescrShown);
        this.mainPanel.Controls.Add(this.answerDatePicker);
        this.mainPanel.Controls.Add(this.answerStatusIcon);
        this.mainPanel.Controls.Add(this.currencyLabel);
        this.mainPanel.Controls.Add(this.notesTextBox);
        this.mainPanel.Controls.Add(this.notesLabel);
        this.mainPanel.Controls.Add(this.txtApprSumm);
        this.mainPanel.Controls.Add(this.approvedSumLabel);
        this.mainPanel.Controls.Add(this.answerDateTextBox);
        this.mainPanel.Controls.Add(this.sendDateTextBox);
        this.mainPanel.Controls.Add(this.answerReceivedCheckBox);
        this.mainPanel.Controls.Add(this.cbSended);
        this.mainPanel.Controls.Add(this.templateButton);
        this.mainPanel.Location = new Point(2, 3);
        this.mainPanel.Name = StringTable.CachedString863();
        this.mainPanel.Size = new Size(460, 242);
        this.mainPanel.TabIndex = 2;

        this.helpPictureBox.Location = new Point(264, 221);
        this.helpPictureBox.Name = StringTable.HelpPictureBoxName();
        this.helpPictureBox.Size = new Size(16, 16);
        this.helpPictureBox.SizeMode = PictureBoxSizeMode.StretchImage;
        this.helpPictureBox.TabIndex = 20;
        this.helpPictureBox.TabStop = false;

        this.cbIsDescrShown.AutoSize = true;
        this.cbIsDescrShown.Location = new Point(10, 222);
        this.cbIsDescrShown.Name = StringTable.NotesShownCheckBoxName();
        this.cbIsDescrShown.Size = new Size(248, 17);
        this.cbIsDescrShown.TabIndex = 19;
        this.cbIsDescrShown.Text = StringTable.NotesShownCheckBoxText();
        this.cbIsDescrShown.UseVisualStyleBackColor = true;

        this.currencyLabel.AutoSize = true;
        this.currencyLabel.Location = new Point(347, 107);
        this.currencyLabel.Name = StringTable.CachedString842();
        this.currencyLabel.Size = new Size(29, 13);
        this.currencyLabel.TabIndex = 16;
        this.currencyLabel.Text = StringTable.CurrencyLabelText();

        this.notesTextBox.Location = new Point(10, 147);
        this.notesTextBox.Multiline = true;
        this.notesTextBox.Name = StringTable.NotesTextBoxName();
        this.notesTextBox.Size = new Size(439, 69);
        this.notesTextBox.TabIndex = 15;

        this.notesLabel.AutoSize = true;
        this.notesLabel.Location = new Point(10, 129);
        this.notesLabel.Name = StringTable.CachedString854();
        this.notesLabel.Size = new Size(72, 13);
        this.notesLabel.TabIndex = 14;
        this.notesLabel.Text = StringTable.NotesLabelText();

        this.approvedSumLabel.AutoSize = true;
        this.approvedSumLabel.Location = new Point(28, 107);
        this.approvedSumLabel.Name = StringTable.CachedString861();
        this.approvedSumLabel.Size = new Size(193, 13);
        this.approvedSumLabel.TabIndex = 12;
        this.approvedSumLabel.Text = StringTable.ApprovedSumLabelText();

        this.answerDateTextBox.Location = new Point(227, 77);
        this.answerDateTextBox.Mask = StringTable.DateMask();
        this.answerDateTextBox.Name = StringTable.AnswerDateTextBoxName();
        this.answerDateTextBox.Size = new Size(96, 21);
        this.answerDateTextBox.TabIndex = 11;
        this.answerDateTextBox.TextAlign = HorizontalAlignment.Right;
        this.answerDateTextBox.Click += new EventHandler(this.OnEnterDateControl);
        this.answerDateTextBox.Enter += new EventHandler(this.OnEnterDateControl);

        this.sendDateTextBox.Location = new Point(227, 50);
        this.sendDateTextBox.Mask = StringTable.DateMask();
        this.sendDateTextBox.Name = StringTable.SendDateTextBoxName();
        this.sendDateTextBox.Size = new Size(96, 21);
        this.sendDateTextBox.TabIndex = 10;
        this.sendDateTextBox.TextAlign = HorizontalAlignment.Right;
        this.sendDateTextBox.Click += new EventHandler(this.OnEnterDateControl);
        this.sendDateTextBox.Enter += new EventHandler(this.OnEnterDateControl);

        this.answerReceivedCheckBox.AutoSize = true;
        this.answerReceivedCheckBox.Location = new Point(11, 77);
        this.answerReceivedCheckBox.Name = StringTable.AnswerReceivedCheckBoxName();
        this.answerReceivedCheckBox.Size = new Size(154, 17);
        this.answerReceivedCheckBox.TabIndex = 9;
        this.answerReceivedCheckBox.Text = StringTable.AnswerReceivedCheckBoxText();
        this.answerReceivedCheckBox.UseVisualStyleBackColor = true;
        this.answerReceivedCheckBox.CheckedChanged += new EventHandler(this.fnInit);

        this.cbSended.AutoSize = true;
        this.cbSended.Location = new Point(11, 50);
        this.cbSended.Name = StringTable.SentCheckBoxName();
        this.cbSended.Size = new Size(143, 17);
        this.cbSended.TabIndex = 8;
        this.cbSended.Text = StringTable.SentCheckBoxText();
        this.cbSended.UseVisualStyleBackColor = true;

        this.templateButton.Location = new Point(11, 11);
        this.templateButton.Name = StringTable.TemplateButtonName();
        this.templateButton.Size = new Size(437, 24);
        this.templateButton.TabIndex = 7;
        this.templateButton.Text = StringTable.TemplateButtonText();
        this.templateButton.UseVisualStyleBackColor = true;
        this.templateButton.Click += new EventHandler(this.SelectTemplateButton_Click);

        this.buttonPanel.Controls.Add(this.okButton);
        this.buttonPanel.Controls.Add(this.cancelButton);
        this.buttonPanel.Location = new Point(2, 244);
        this.buttonPanel.Name = StringTable.ButtonPanelName();
        this.buttonPanel.Size = new Size(460, 35);
        this.buttonPanel.TabIndex = 3;

        this.okButton.Location = new Point(247, 7);
        this.okButton.Name = StringTable.CachedString864();
        this.okButton.Size = new Size(99, 24);
        this.okButton.TabIndex = 0;
        this.okButton.Text = StringTable.CachedString865();
        this.okButton.UseVisualStyleBackColor = true;
        this.okButton.Click += new EventHandler(this.Submit);

        this.cancelButton.DialogResult = DialogResult.Cancel;
        this.cancelButton.Location = new Point(350, 7);
        this.cancelButton.Name = StringTable.CancelButtonName();
        this.cancelButton.Size = new Size(99, 24);
        this.cancelButton.TabIndex = 1;
        this.cancelButton.Text = StringTable.CachedString792();
        this.cancelButton.UseVisualStyleBackColor = true;

        this.answerDatePicker.DateFormat = CommonHelpers.DateMode.Short;
        this.answerDatePicker.Location = new Point(328, 77);
        this.answerDatePicker.Name = StringTable.AnswerDatePickerName();
        this.answerDatePicker.Size = new Size(16, 16);
        this.answerDatePicker.TabIndex = 18;

        this.answerStatusIcon.DateFormat = CommonHelpers.DateMode.Short;
        this.answerStatusIcon.Location = new Point(328, 51);
        this.answerStatusIcon.Name = StringTable.SendDatePickerName();
        this.answerStatusIcon.Size = new Size(16, 16);
        this.answerStatusIcon.TabIndex = 17;

        this.txtApprSumm.Location = new Point(227, 104);
        this.txtApprSumm.Name = StringTable.ApprovedSumTextBoxName();
        this.txtApprSumm.Size = new Size(117, 21);
        this.txtApprSumm.TabIndex = 13;
        this.txtApprSumm.TextAlign = HorizontalAlignment.Right;

        this.AutoScaleDimensions = new SizeF(96F, 96F);
        this.AutoScaleMode = AutoScaleMode.Dpi;
        this.ClientSize = new Size(462, 282);
        this.Controls.Add(this.buttonPanel);
        this.Controls.Add(this.mainPanel);
        this.Font = new Font(StringTable.DefaultFontName(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
        this.FormBorderStyle = FormBorderStyle.FixedDialog;
        this.MaximizeBox = false;
        this.MinimizeBox = false;
        this.Name = StringTable.PretensionFormName();
        this.ShowIcon = false;
        this.StartPosition = FormStartPosition.CenterParent;
        this.Text = StringTable.PretensionFormTitle();
        this.Load += new EventHandler(this.Form_Load);
        this.mainPanel.ResumeLayout(false);
        this.mainPanel.PerformLayout();
        ((ISupportInitialize)(this.helpPictureBox)).EndInit();
        this.buttonPanel.ResumeLayout(false);
        this.ResumeLayout(false);
    }
}
