/*
 * A dialog that shows message text for the user to edit. The text comes either from a raw string
 * or, with the report constructor, from a rendered ReportBase that can carry an inserted warning.
 * Every text change re-runs validation, which disables OK while the text still contains either
 * warning phrase, and enables the button that restores the generated default text. On OK the
 * edited text is stored in Comment and, if the copy checkbox is ticked, written to a file chosen
 * in a save dialog. The settings button edits the report's settings and then regenerates the text,
 * replacing any edits.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using log4net;
using Microsoft.VisualBasic.CompilerServices;
using App.Efrsb.CreditorReport;
using AmaCore;
using AmaCore.FormValidation;
using DataAccess;
using App.Calendar2;
using App.Data4;
using App.Resources;
using OBVEVO.Domain.Efrsb;

namespace App.Storage;
/// <summary>
/// Форма с отображением текста сообщения
/// </summary>
[DesignerGenerated()]
[System.Runtime.InteropServices.ComVisible(true)]
public class MessageEditorForm : Form
{
    public const string RequiresEditingMessage = "ДАННОЕ СООБЩЕНИЕ ТРЕБУЕТ РЕДАКТИРОВАНИЯ";
    public const string DoNotPublishMessage = "НЕ ПУБЛИКУЙТЕ СООБЩЕНИЕ НА ЕФРСБ ПОКА НЕ ДОПОЛНИТЕ ЕГО ДАННЫМИ";

    /// <summary>
    /// Shared by all instances; used to log failures when saving the text copy in OkButton_Click.
    /// </summary>
    private static readonly ILog Log = LogManager.GetLogger(typeof(MessageEditorForm));

    /// <summary>
    /// Text as generated or passed in, kept so the restore button can bring it back after user
    /// edits.
    /// </summary>
    private string defaultText;
    private string comment;
    /// <summary>
    /// Set by every TextChanged, cleared whenever the text is regenerated or restored; the settings
    /// button reads it to decide whether to warn.
    /// </summary>
    private bool isTextModified;
    /// <summary>
    /// Set only by the obsolete constructor; when present it is preferred over the report summary
    /// as the suggested save file name.
    /// </summary>
    private readonly string fileName;
    private readonly Guid ownerId;
    private readonly ReportBase? report;

    [DebuggerNonUserCode()]
    protected override void Dispose(bool disposing)
    {
        try
        {
            // The finally block makes base.Dispose run even if disposing the components container
            // throws.
            if (disposing && components is not null)
            {
                components.Dispose();
            }
        }
        finally
        {
            base.Dispose(disposing);
        }
    }

    /// <summary>
    /// Controls are created through the setter methods, so the setters that attach Click or
    /// TextChanged handlers wire them here. Layout is suspended on all panels while properties are
    /// set and resumed at the end.
    /// </summary>
    [DebuggerStepThrough()]
    private void InitializeComponent()
    {
        components = new Container();
        SetDefaultTextButton(new Button());
        CancelButton(new Button());
        OkButton(new Button());
        MainLayoutPanel(new TableLayoutPanel());
        ButtonsLayoutPanel(new TableLayoutPanel());
        OpenMessageSettingsButton(new Button());
        MessageInfoLayoutPanel(new TableLayoutPanel());
        MessageTextBox(new RichTextBox());
        HeaderLayoutPanel(new TableLayoutPanel());
        WarningLabel(new Label());
        CopyFileCheckBox(new CheckBox());
        SaveFileDialog(new SaveFileDialog());
        ValidationToolTip(new ToolTip(components));
        MainLayoutPanel().SuspendLayout();
        ButtonsLayoutPanel().SuspendLayout();
        MessageInfoLayoutPanel().SuspendLayout();
        HeaderLayoutPanel().SuspendLayout();
        SuspendLayout();
        // 
        // btnSetDefaultText
        // 
        SetDefaultTextButton().Dock = DockStyle.Fill;
        SetDefaultTextButton().FlatStyle = FlatStyle.System;
        SetDefaultTextButton().Location = new Point(5, 5);
        SetDefaultTextButton().Margin = new Padding(5);
        SetDefaultTextButton().Name = StringTable.BHd();
        SetDefaultTextButton().Size = new Size(197, 26);
        SetDefaultTextButton().TabIndex = 2;
        SetDefaultTextButton().Text = StringTable.BHE();
        // 
        // btnCancel
        // 
        CancelButton().DialogResult = DialogResult.Cancel;
        CancelButton().Dock = DockStyle.Fill;
        CancelButton().FlatStyle = FlatStyle.System;
        CancelButton().Location = new Point(745, 5);
        CancelButton().Margin = new Padding(5);
        CancelButton().Name = StringTable.bV();
        CancelButton().Size = new Size(96, 26);
        CancelButton().TabIndex = 5;
        CancelButton().Text = StringTable.CachedString792();
        // 
        // btnOk
        // 
        OkButton().DialogResult = DialogResult.OK;
        OkButton().Dock = DockStyle.Fill;
        OkButton().FlatStyle = FlatStyle.System;
        OkButton().Location = new Point(402, 5);
        OkButton().Margin = new Padding(5);
        OkButton().Name = StringTable.CachedString864();
        OkButton().Size = new Size(333, 26);
        OkButton().TabIndex = 4;
        OkButton().Text = StringTable.BHe();
        // 
        // tlpMain
        // 
        MainLayoutPanel().AutoSize = true;
        MainLayoutPanel().ColumnCount = 1;
        MainLayoutPanel().ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
        MainLayoutPanel().Controls.Add(ButtonsLayoutPanel(), 0, 1);
        MainLayoutPanel().Controls.Add(MessageInfoLayoutPanel(), 0, 0);
        MainLayoutPanel().Dock = DockStyle.Fill;
        MainLayoutPanel().Location = new Point(0, 0);
        MainLayoutPanel().Margin = new Padding(0);
        MainLayoutPanel().Name = StringTable.BHa();
        MainLayoutPanel().Padding = new Padding(5);
        MainLayoutPanel().RowCount = 2;
        MainLayoutPanel().RowStyles.Add(new RowStyle(SizeType.Percent, 100f));
        MainLayoutPanel().RowStyles.Add(new RowStyle());
        MainLayoutPanel().Size = new Size(856, 611);
        MainLayoutPanel().TabIndex = 5;
        // 
        // tlpButtons
        // 
        ButtonsLayoutPanel().AutoSize = true;
        ButtonsLayoutPanel().ColumnCount = 5;
        ButtonsLayoutPanel().ColumnStyles.Add(new ColumnStyle());
        ButtonsLayoutPanel().ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
        ButtonsLayoutPanel().ColumnStyles.Add(new ColumnStyle());
        ButtonsLayoutPanel().ColumnStyles.Add(new ColumnStyle());
        ButtonsLayoutPanel().ColumnStyles.Add(new ColumnStyle());
        ButtonsLayoutPanel().Controls.Add(OpenMessageSettingsButton(), 2, 0);
        ButtonsLayoutPanel().Controls.Add(SetDefaultTextButton(), 0, 0);
        ButtonsLayoutPanel().Controls.Add(CancelButton(), 4, 0);
        ButtonsLayoutPanel().Controls.Add(OkButton(), 3, 0);
        ButtonsLayoutPanel().Dock = DockStyle.Fill;
        ButtonsLayoutPanel().Location = new Point(5, 570);
        ButtonsLayoutPanel().Margin = new Padding(0);
        ButtonsLayoutPanel().Name = StringTable.BHF();
        ButtonsLayoutPanel().RowCount = 1;
        ButtonsLayoutPanel().RowStyles.Add(new RowStyle());
        ButtonsLayoutPanel().Size = new Size(846, 36);
        ButtonsLayoutPanel().TabIndex = 0;
        // 
        // btnOpenMessageSetting
        // 
        OpenMessageSettingsButton().Dock = DockStyle.Fill;
        OpenMessageSettingsButton().FlatStyle = FlatStyle.System;
        OpenMessageSettingsButton().Location = new Point(212, 5);
        OpenMessageSettingsButton().Margin = new Padding(5);
        OpenMessageSettingsButton().Name = StringTable.BHf();
        OpenMessageSettingsButton().Size = new Size(180, 26);
        OpenMessageSettingsButton().TabIndex = 3;
        OpenMessageSettingsButton().Text = StringTable.BHG();
        // 
        // tlpMessageInfo
        // 
        MessageInfoLayoutPanel().AutoSize = true;
        MessageInfoLayoutPanel().ColumnCount = 1;
        MessageInfoLayoutPanel().ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
        MessageInfoLayoutPanel().Controls.Add(MessageTextBox(), 0, 1);
        MessageInfoLayoutPanel().Controls.Add(HeaderLayoutPanel(), 0, 0);
        MessageInfoLayoutPanel().Dock = DockStyle.Fill;
        MessageInfoLayoutPanel().Location = new Point(5, 5);
        MessageInfoLayoutPanel().Margin = new Padding(0);
        MessageInfoLayoutPanel().Name = StringTable.BHg();
        MessageInfoLayoutPanel().RowCount = 2;
        MessageInfoLayoutPanel().RowStyles.Add(new RowStyle());
        MessageInfoLayoutPanel().RowStyles.Add(new RowStyle(SizeType.Percent, 100f));
        MessageInfoLayoutPanel().Size = new Size(846, 565);
        MessageInfoLayoutPanel().TabIndex = 1;
        // 
        // tbMessage
        // 
        MessageTextBox().Dock = DockStyle.Fill;

        MessageTextBox().ForeColor = SystemColors.WindowText;
        MessageTextBox().Location = new Point(5, 39);
        MessageTextBox().Margin = new Padding(5);
        MessageTextBox().Name = StringTable.BHH();
        MessageTextBox().Size = new Size(836, 521);
        MessageTextBox().TabIndex = 1;
        MessageTextBox().Text = StringTable.ao();
        // 
        // tlpHeader
        // 
        HeaderLayoutPanel().AutoSize = true;
        HeaderLayoutPanel().ColumnCount = 3;
        HeaderLayoutPanel().ColumnStyles.Add(new ColumnStyle());
        HeaderLayoutPanel().ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
        HeaderLayoutPanel().ColumnStyles.Add(new ColumnStyle());
        HeaderLayoutPanel().Controls.Add(WarningLabel(), 2, 0);
        HeaderLayoutPanel().Controls.Add(CopyFileCheckBox(), 0, 0);
        HeaderLayoutPanel().Dock = DockStyle.Fill;
        HeaderLayoutPanel().Location = new Point(0, 0);
        HeaderLayoutPanel().Margin = new Padding(0);
        HeaderLayoutPanel().Name = StringTable.BHh();
        HeaderLayoutPanel().RowCount = 1;
        HeaderLayoutPanel().RowStyles.Add(new RowStyle());
        HeaderLayoutPanel().Size = new Size(846, 34);
        HeaderLayoutPanel().TabIndex = 5;
        // 
        // lblWarning
        // 
        WarningLabel().AutoSize = true;
        WarningLabel().Dock = DockStyle.Fill;
        WarningLabel().ForeColor = Color.Red;
        WarningLabel().Location = new Point(375, 5);
        WarningLabel().Margin = new Padding(5);
        WarningLabel().Name = StringTable.BHI();
        WarningLabel().Size = new Size(466, 24);
        WarningLabel().TabIndex = 5;
        WarningLabel().Text = StringTable.BHi();
        WarningLabel().TextAlign = ContentAlignment.MiddleRight;
        WarningLabel().Visible = false;
        // 
        // cbCopyFile
        // 
        CopyFileCheckBox().AutoSize = true;
        CopyFileCheckBox().Location = new Point(5, 5);
        CopyFileCheckBox().Margin = new Padding(5);
        CopyFileCheckBox().Name = StringTable.BHJ();
        CopyFileCheckBox().Size = new Size(273, 24);
        CopyFileCheckBox().TabIndex = 6;
        CopyFileCheckBox().Text = StringTable.BHj();
        CopyFileCheckBox().UseVisualStyleBackColor = true;
        // 
        // SaveFileDialog
        // 
        SaveFileDialog().DefaultExt = StringTable.nC();
        SaveFileDialog().Filter = StringTable.nb();
        SaveFileDialog().RestoreDirectory = true;
        SaveFileDialog().Title = StringTable.BHK();
        // 
        // Form
        // 
        AcceptButton = OkButton();
        AutoScaleDimensions = new SizeF(96f, 96f);
        AutoScaleMode = AutoScaleMode.Dpi;
        AutoSize = true;
        base.CancelButton = CancelButton();
        ClientSize = new Size(856, 611);
        Controls.Add(MainLayoutPanel());
        Font = new Font(StringTable.TV(), 11.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
        MinimumSize = new Size(700, 500);
        Name = StringTable.BHk();
        ShowIcon = false;
        StartPosition = FormStartPosition.CenterParent;
        MainLayoutPanel().ResumeLayout(false);
        MainLayoutPanel().PerformLayout();
        ButtonsLayoutPanel().ResumeLayout(false);
        MessageInfoLayoutPanel().ResumeLayout(false);
        MessageInfoLayoutPanel().PerformLayout();
        HeaderLayoutPanel().ResumeLayout(false);
        HeaderLayoutPanel().PerformLayout();
        ResumeLayout(false);
        PerformLayout();
    }

    private IContainer components;
    
    private Button cancelButton;

    /// <summary>
    /// Hides Form.CancelButton with a method pair; the form-level property is reached through
    /// base.CancelButton in InitializeComponent.
    /// </summary>
    internal new virtual Button CancelButton()
    {
        return cancelButton;
    }

    /// <summary>
    /// Synchronized locks on the form instance for the duration of the call, as on every other
    /// setter here.
    /// </summary>
    [MethodImpl(MethodImplOptions.Synchronized)]
    internal new virtual void CancelButton(Button value)
    {
        cancelButton = value;
    }

    private Button okButton;

    internal virtual Button OkButton()
    {
        return okButton;
    }

    [MethodImpl(MethodImplOptions.Synchronized)]
    internal virtual void OkButton(Button value)
    {
        // A new delegate is built on each call, but removal still works because delegates with the
        // same target and method compare equal.
        var handler = new EventHandler(OkButton_Click);
        var button = okButton;
        if (button is not null)
        {
            button.Click -= handler;
        }

        // The handler is detached from the old button before the field is replaced, so a
        // swapped-out button no longer triggers OkButton_Click.
        okButton = value;
        button = okButton;
        if (button is not null)
        {
            button.Click += handler;
        }
    }

    private Button setDefaultTextButton;

    internal virtual Button SetDefaultTextButton()
    {
        return setDefaultTextButton;
    }

    [MethodImpl(MethodImplOptions.Synchronized)]
    internal virtual void SetDefaultTextButton(Button value)
    {
        var handler = new EventHandler(SetDefaultTextButton_Click);
        var button = setDefaultTextButton;
        if (button is not null)
        {
            button.Click -= handler;
        }

        setDefaultTextButton = value;
        button = setDefaultTextButton;
        if (button is not null)
        {
            button.Click += handler;
        }
    }

    private RichTextBox messageTextBox;

    internal virtual RichTextBox MessageTextBox()
    {
        return messageTextBox;
    }

    [MethodImpl(MethodImplOptions.Synchronized)]
    internal virtual void MessageTextBox(RichTextBox value)
    {
        var handler = new EventHandler(MessageTextBox_TextChanged);
        var textBox = messageTextBox;
        if (textBox is not null)
        {
            textBox.TextChanged -= handler;
        }

        messageTextBox = value;
        textBox = messageTextBox;
        if (textBox is not null)
        {
            textBox.TextChanged += handler;
        }
    }

    private SaveFileDialog saveFileDialog;

    internal virtual SaveFileDialog SaveFileDialog()
    {
        return saveFileDialog;
    }

    [MethodImpl(MethodImplOptions.Synchronized)]
    internal virtual void SaveFileDialog(SaveFileDialog value)
    {
        saveFileDialog = value;
    }

    private TableLayoutPanel mainLayoutPanel;

    internal virtual TableLayoutPanel MainLayoutPanel()
    {
        return mainLayoutPanel;
    }

    [MethodImpl(MethodImplOptions.Synchronized)]
    internal virtual void MainLayoutPanel(TableLayoutPanel value)
    {
        mainLayoutPanel = value;
    }

    private TableLayoutPanel buttonsLayoutPanel;

    internal virtual TableLayoutPanel ButtonsLayoutPanel()
    {
        return buttonsLayoutPanel;
    }

    [MethodImpl(MethodImplOptions.Synchronized)]
    internal virtual void ButtonsLayoutPanel(TableLayoutPanel value)
    {
        buttonsLayoutPanel = value;
    }

    private TableLayoutPanel messageInfoLayoutPanel;

    internal virtual TableLayoutPanel MessageInfoLayoutPanel()
    {
        return messageInfoLayoutPanel;
    }

    [MethodImpl(MethodImplOptions.Synchronized)]
    internal virtual void MessageInfoLayoutPanel(TableLayoutPanel value)
    {
        messageInfoLayoutPanel = value;
    }

    private TableLayoutPanel headerLayoutPanel;

    internal virtual TableLayoutPanel HeaderLayoutPanel()
    {
        return headerLayoutPanel;
    }

    [MethodImpl(MethodImplOptions.Synchronized)]
    internal virtual void HeaderLayoutPanel(TableLayoutPanel value)
    {
        headerLayoutPanel = value;
    }

    private Label warningLabel;

    internal virtual Label WarningLabel()
    {
        return warningLabel;
    }

    [MethodImpl(MethodImplOptions.Synchronized)]
    internal virtual void WarningLabel(Label value)
    {
        warningLabel = value;
    }

    private ToolTip validationToolTip;

    internal virtual ToolTip ValidationToolTip()
    {
        return validationToolTip;
    }

    [MethodImpl(MethodImplOptions.Synchronized)]
    internal virtual void ValidationToolTip(ToolTip value)
    {
        validationToolTip = value;
    }

    private CheckBox copyFileCheckBox;

    internal virtual CheckBox CopyFileCheckBox()
    {
        return copyFileCheckBox;
    }

    [MethodImpl(MethodImplOptions.Synchronized)]
    internal virtual void CopyFileCheckBox(CheckBox value)
    {
        copyFileCheckBox = value;
    }

    private Button openMessageSettingsButton;

    internal virtual Button OpenMessageSettingsButton()
    {
        return openMessageSettingsButton;
    }

    [MethodImpl(MethodImplOptions.Synchronized)]
    internal virtual void OpenMessageSettingsButton(Button value)
    {
        var handler = new EventHandler(OpenMessageSettingsButton_Click);
        var button = openMessageSettingsButton;
        if (button is not null)
        {
            button.Click -= handler;
        }

        openMessageSettingsButton = value;
        button = openMessageSettingsButton;
        if (button is not null)
        {
            button.Click += handler;
        }
    }

    /// <summary>
    /// Текст указанной пользователем строки темы сообщения
    /// </summary>
    public string Comment()
    {
        return comment;
    }

    public void Comment(string value)
    {
        comment = value;
    }

    /// <summary>
    /// Text may contain EOL instead of Crlf
    /// </summary>
    public string GetMessageText()
    {
        // Returns an empty string rather than null if the text box has not been created yet.
        return MessageTextBox()?.Text ?? string.Empty;
    }

    /// <summary>
    /// Hooks Load before building controls; both public constructors chain here before filling in
    /// text and title.
    /// </summary>
    private MessageEditorForm()
    {
        Load += MessageEditorForm_Load;
        isTextModified = false;
        InitializeComponent();
    }

    [Obsolete("Используйте другой конструктор, этот нужно удалить")]
    public MessageEditorForm(string messageText, string title, string fileName, Guid ownerId) : this()
    {
        defaultText = messageText.Replace(StringTable.KL(), StringTable.BJ());
        // Assigning Text fires TextChanged, which enables the restore button, so the next lines
        // disable it again. The report field stays null on this path and the settings button is
        // hidden.
        MessageTextBox().Text = messageText.Replace(StringTable.KL(), StringTable.BJ());
        Text = title;
        this.fileName = fileName;
        this.ownerId = ownerId;
        SetDefaultTextButton().Enabled = false;
        OpenMessageSettingsButton().Visible = false;
    }

    public MessageEditorForm(ReportBase report, bool showWarning = false, string title = null) : this()
    {
        this.report = report;
        WarningLabel().Visible = showWarning;
        // An empty or null title falls back to one derived from the report kind by GetFormTitle.
        Text = string.IsNullOrEmpty(title) ? GetFormTitle(this.report.GetKind()) : title;
        ownerId = this.report.GetSource().o;
        defaultText = this.BuildMessageText(showWarning);
        MessageTextBox().Text = defaultText;
        // Setting the text above raised TextChanged, which set isTextModified and enabled the
        // restore button; both are reset so the freshly generated text counts as unmodified.
        SetDefaultTextButton().Enabled = false;
        isTextModified = false;
    }

    private void RefreshMessage()
    {
        // Keeps the current warning state: the label's visibility decides whether the warning is
        // inserted again.
        defaultText = this.BuildMessageText(WarningLabel().Visible);
        MessageTextBox().Text = defaultText;
        SetDefaultTextButton().Enabled = false;
        isTextModified = false;
    }

    private string BuildMessageText(bool withWarning = false)
    {
        string text = report.RenderContent();
        if (withWarning)
        {
            text = AddWarning(text);
        }

        return text;
    }

    /// <summary>
    /// Tries the kind's description, then its title, and uses a fixed caption if both are empty.
    /// For example, a non-empty description is lowercased and placed into the BHl format string.
    /// </summary>
    private static string GetFormTitle(E kind)
    {
        string name = MessageTypeExtensions.GetDescription(kind);
        if (string.IsNullOrEmpty(name))
        {
            name = MessageTypeExtensions.GetTitle(kind);
        }

        string title;
        if (string.IsNullOrEmpty(name))
        {
            title = StringTable.BHL();
        }
        else
        {
            title = string.Format(StringTable.BHl(), name.ToLower());
        }

        return title;
    }

    private void SetDefaultTextButton_Click(object sender, EventArgs e)
    {
        if (MessageDisplay.ConfirmYesNo(this, StringTable.BHM()))
        {
            MessageTextBox().Text = defaultText;
            // Places the caret at the end of the restored text with no selection.
            MessageTextBox().Select(GetMessageText().Length, 0);
            SetDefaultTextButton().Enabled = false;
            isTextModified = false;
        }
    }

    private void OkButton_Click(object sender, EventArgs e)
    {
        // Comment is stored before the optional file save, so the caller receives the text even if
        // saving is cancelled or fails. The button's DialogResult still closes the form.
        Comment(GetMessageText());
        if (CopyFileCheckBox().Checked)
        {
            try
            {
                // The dialog opens in the folder that EnsureSingleSubfolder returns for ownerId.
                SaveFileDialog().InitialDirectory = DocumentPaths.EnsureSingleSubfolder(ownerId, null);
                SaveFileDialog().FileName = fileName ?? report.RenderSummary();
                if (SaveFileDialog().ShowDialog(this) == DialogResult.OK)
                {
                    var writer = System.IO.File.CreateText(SaveFileDialog().FileName);
                    try
                    {
                        // One StringTable sequence is replaced with another in the written copy
                        // only; Comment keeps the text as shown in the box.
                        writer.Write(GetMessageText().Replace(StringTable.LocalText527(), StringTable.CachedString745()));
                    }
                    finally
                    {
                        writer.Close();
                    }
                }
            }
            catch (Exception exception)
            {
                // Any failure in choosing or writing the file is logged and shown as a warning
                // instead of propagating. The VB project error state is set and then cleared
                // around that handling.
                ProjectData.SetProjectError(exception);
                var error = exception;
                Log.Error(StringTable.BHm(), error);
                MessageDisplay.ShowWarning(this, StringTable.BHm());
                ProjectData.ClearProjectError();
            }
        }
    }

    private void MessageTextBox_TextChanged(object sender, EventArgs e)
    {
        ValidateMessage();
        isTextModified = true;
        // Always true here, since any edit makes the default text restorable.
        SetDefaultTextButton().Enabled = isTextModified;
    }

    private void MessageEditorForm_Load(object sender, EventArgs e)
    {
        // Runs validation once on load, because the initial text was set before the form was
        // shown.
        ValidateMessage();
        MessageTextBox().Select();
    }

    private static string AddWarning(string text)
    {
        // Inserts the text and the two warning phrases that ValidateMessage looks for into the BHN
        // format string. As a result, a message built with a warning keeps OK disabled until the
        // user removes both phrases.
        return string.Format(StringTable.BHN(), text, StringTable.BHn(), StringTable.BHO());
    }

    private void ValidateMessage()
    {
        var validator = new ControlValidator(ValidationToolTip());
        string text = GetMessageText().ToLower();
        // Both sides are lowercased, so the phrases are found whatever their case in the edited
        // text.
        if (text.Contains(StringTable.BHn().ToLower()) || text.Contains(StringTable.BHO().ToLower()))
        {
            validator.ShowError(MessageTextBox(), string.Empty);
        }
        else
        {
            _ = validator.ClearError(MessageTextBox());
        }

        // OK is enabled only when validator.IsEmpty() returns true after the error was shown or
        // cleared above.
        OkButton().Enabled = validator.IsEmpty();
    }

    private void ProcessDocumentCode(DocumentCode code, IDbTransaction transaction = null)
    {
        // Depends on report being set, since the layout comes from report.GetLayout().
        ControlPersonCache.A().ProcessByKey(DbConnectionManager.Connection, report.GetLayout().A, code, transaction);
    }

    private void OpenMessageSettingsButton_Click(object sender, EventArgs e)
    {
        // Shows the change warning only when the user has edited the text and the notice flag is
        // still false; the dialog's result is stored back into that flag.
        if (isTextModified && !AppConfig.k().ShowMigrationNotice)
        {
            AppConfig.k().ShowMigrationNotice = ChangeWarningDialog.ShowChangeWarning(this);
        }

        EfrsbMessageSettingsInfo settings = EfrsbSettingsStore.EditSettings(report.GetSource().o, report.GetSettings(), this);
        // Runs whether or not the settings dialog returned new settings.
        this.ProcessDocumentCode(DocumentCode.dk);
        if (settings is not null)
        {
            report.ApplySettings(settings);
            // Regenerates the text from the updated report, discarding the user's edits and
            // resetting the restore button.
            this.RefreshMessage();
        }
    }
}
