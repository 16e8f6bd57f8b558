/*
 * Two modal dialogs that hand edited data back to their caller. WebBrowserDialog hosts a web page
 * and passes itself to the page's script, so the page can read the transaction list as JSON, pick
 * a new record through the workspace and then either return edited JSON with OK or cancel.
 * BankruptcyDataForm edits a debtor's bankruptcy data, which is one of five statuses, a case
 * number, a registry flag with a date, and notes. It can be seeded from JSON, and on OK it writes
 * the edited values to ResultJson. The chosen status and the bankrupt flag decide which buttons
 * are enabled. The confirm and send buttons find documents for a group and open the first one in
 * the workspace.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Drawing;
using System.Windows.Forms;
using GARTARO.Domain.DebtorDebt;
using AmaCore;
using App.Grid;
using App.Resources;
using App.Storage;
using AppointmentSync;
using Bankruptcy.Core;
using CreditorRegistry;
using DataSync;
using Dialogs2;
using Newtonsoft.Json;

namespace Accounts
{
  /// <summary>
  /// Needed because WebBrowser.ObjectForScripting accepts only COM-visible objects; without it,
  /// setting that property in the Load handler throws.
  /// </summary>
  [System.Runtime.InteropServices.ComVisible(true)]
  public class WebBrowserDialog : Form
  {
      #region Поля
      private readonly IDocumentWorkspace _explicationDependency;

      /// <summary>
      /// Rows picked from the page are added to this set's Transactions table.
      /// </summary>
      private AccountDataSet _dataTransferSet;

      /// <summary>
      /// The caller reads this after the dialog closes. Cancel leaves the list built in the
      /// constructor in place.
      /// </summary>
      public TransactionList Result;

      private IContainer components;
      private WebBrowser wbDebitorBankruptcy;
      #endregion



      #region Конструкторы

      public WebBrowserDialog(IDocumentWorkspace explicationDependency, AccountDataSet dataTransferSet)
      {
        InitializeComponent();
        _explicationDependency = explicationDependency;
        _dataTransferSet = dataTransferSet;

        // Built before the page loads so GetResultJson has data on the page's first call.
        Result = TransactionList.FromPayments(_dataTransferSet.Transactions);
      }
      #endregion



      #region Методы доступные из JS

      /// <summary>
      /// The script object is set before Navigate, so the page's script can call the public methods
      /// below as soon as it runs.
      /// </summary>
      private void WebBrowserDialog_Load(object sender, EventArgs e)
      {
        // Загружаем страницу
        // Чтобы можно взаимодействовать с внешним кодом
        wbDebitorBankruptcy.ObjectForScripting = this;
        wbDebitorBankruptcy.Navigate(AppPaths.DebitorBankruptcy());
      }

      /// <summary>
      /// Загрузка формы
      /// </summary>
      public string GetResultJson()
      {
        return JsonExtensions.ToJson(Result);
      }


      /// <summary>
      /// Добавляет строку
      /// </summary>
      public string PickRecord()
      {
        // A null result means nothing was selected, and the empty string returned below lets the
        // script tell that case apart.
        var dr = _explicationDependency.SelectItem(this, StringTable.SelectTransactionTitle());

        if (dr != null)
        {
          // Adds a copy of the row's values, then AcceptChanges marks the new row Unchanged rather
          // than Added. The lookup by TransactionId depends on the key that the typed table's
          // FindBy method uses.
          _dataTransferSet.Transactions.Rows.Add(dr.ItemArray);
          _dataTransferSet.Transactions.FindByTransactionId(dr.TransactionId).AcceptChanges();

          return JsonExtensions.ToJson(Transaction2.FromPayment(dr, true));
        }

        return string.Empty;
      }

      /// <summary>
      /// Редактирование строки 
      /// </summary>
      /// <param name="transactionsJson"></param>
      public void ApplyResultJson(string transactionsJson)
      {
        // If the JSON is malformed, the deserializer throws before DialogResult is set, so the
        // dialog stays open and Result keeps its old value.
        Result = JsonConvert.DeserializeObject<TransactionList>(transactionsJson);
        DialogResult = DialogResult.OK;
        Close();
      }

      /// <summary>
      /// Закрытие окна без сохранения
      /// </summary>
      public void CancelDialog()
      {
        // Result is not touched here, so the caller still sees the list built at construction.
        DialogResult = DialogResult.Cancel;
        Close();
      }

      #endregion

      protected override void Dispose(bool disposing)
      {
        if (disposing && components != null)
        {
          components.Dispose();
        }
        base.Dispose(disposing);
      }

      /// <summary>
      /// The browser fills the fixed-size client area, and the Load hook starts navigation.
      /// </summary>
      private void InitializeComponent()
      {
        wbDebitorBankruptcy = new WebBrowser();
        SuspendLayout();
        wbDebitorBankruptcy.Dock = DockStyle.Fill;
        wbDebitorBankruptcy.Location = new Point(0, 0);
        wbDebitorBankruptcy.MinimumSize = new Size(20, 20);
        wbDebitorBankruptcy.Name = StringTable.BrowserControlName();
        wbDebitorBankruptcy.Size = new Size(800, 450);
        wbDebitorBankruptcy.TabIndex = 0;
        AutoScaleDimensions = new SizeF(96f, 96f);
        AutoScaleMode = AutoScaleMode.Dpi;
        ClientSize = new Size(800, 450);
        Controls.Add(wbDebitorBankruptcy);
        FormBorderStyle = FormBorderStyle.FixedDialog;
        MaximizeBox = false;
        MinimizeBox = false;
        Name = StringTable.WebBrowserDialogName();
        ShowIcon = false;
        ShowInTaskbar = false;
        StartPosition = FormStartPosition.CenterParent;
        Text = StringTable.WebBrowserDialogTitle();
        Load += new EventHandler(WebBrowserDialog_Load);
        ResumeLayout(false);
      }
  }

  public class BankruptcyDataForm : Form
  {
      #region Поля
      /// <summary>
      /// Проверка заполнения дат
      /// </summary>
      protected FormValidator maskHelper;

      /// <summary>
      /// Окно работает на создание нового или для замены свойства процедуры существущего
      /// </summary>
      private bool _changeMode;
      /// <summary>
      /// Combined with a group id to look up the documents that the confirm and send buttons open.
      /// </summary>
      private Guid _explicationFormDataGuid;
      private Guid _идРабочейОбласти;
      private DebtorsDataSet.DebtorsRow _должник;
      private IDocumentWorkspace _explicationDependency;

      /// <summary>
      /// While this is false, both the confirm and send buttons stay disabled whatever status is
      /// chosen.
      /// </summary>
      private bool _isBankruptStatus;

      // Уникальный ключ текущей процедуры банкротства
      private Guid _procedureGuid;

      private IContainer components;
      private Panel pnlMain;
      private TextBox txtNotes;
      private Label lblNotes;
      private MaskedTextBox mtbRegistryDate;
      private CheckBox chkIncludeInRegistry;
      private Button btnSend;
      private Button btnConfirm;
      private Button btnLookup;
      private TextBox txtCaseNumber;
      private Label lblCaseNumber;
      private RadioButton rbStatus4;
      private RadioButton rbStatus2;
      private RadioButton rbStatus3;
      private RadioButton rbStatus1;
      private Button btnHelp;
      private RadioButton rbStatus0;
      private Panel pnlButtons;
      private Button btnCancel;
      private Button btnOk;
      private DatePickerControl dtpRegistryDate;
      private CheckBox chkShowNotes;
      private PictureBox picInfo;
      private ToolTip toolTip;

      /// <summary>
      /// Stays empty unless OK is pressed; the Cancel button closes the form without touching it.
      /// </summary>
      public string ResultJson = string.Empty;
      #endregion



      #region Конструкторы

      /// <summary>
      /// Starts from the designer defaults with status 0 checked, so Confirm is enabled only when
      /// the bankrupt flag is set, and Send stays off. The registry checkbox stays disabled as the
      /// designer left it.
      /// </summary>
      public BankruptcyDataForm(bool changeMode, Guid explicationFormDataGuid, Guid идРабочейОбласти, DebtorsDataSet.DebtorsRow должник, IDocumentWorkspace explicationDependency, bool isBankruptStatus, Guid procedureGuid)
      {
        InitializeComponent();
        SubscribeDateValidation();
        _changeMode = changeMode;
        _explicationDependency = explicationDependency;
        _идРабочейОбласти = идРабочейОбласти;
        _explicationFormDataGuid = explicationFormDataGuid;
        _должник = должник;
        _isBankruptStatus = isBankruptStatus;
        _procedureGuid = procedureGuid;
        btnConfirm.Enabled = rbStatus0.Checked && _isBankruptStatus;
        btnSend.Enabled = !rbStatus0.Checked && _isBankruptStatus;
        mtbRegistryDate.Enabled = chkIncludeInRegistry.Checked;
      }

      public BankruptcyDataForm(string bankruptcyDataJson, bool changeMode, Guid explicationFormDataGuid, Guid идРабочейОбласти, DebtorsDataSet.DebtorsRow должник, IDocumentWorkspace explicationDependency, bool isBankruptStatus, Guid procedureGuid)
      {
        // Deserialized before any control exists, so malformed JSON throws before the form is
        // built.
        var данныеБанкротства = JsonConvert.DeserializeObject<DebitorBankruptcyData>(bankruptcyDataJson);
        InitializeComponent();
        SubscribeDateValidation();
        _changeMode = changeMode;
        _explicationDependency = explicationDependency;
        _идРабочейОбласти = идРабочейОбласти;
        _explicationFormDataGuid = explicationFormDataGuid;
        _должник = должник;
        _isBankruptStatus = isBankruptStatus;
        _procedureGuid = procedureGuid;

        // BankruptStatus is a string. A non-numeric value throws FormatException, while a value
        // outside 0–4, such as "7", falls back to status 0.
        switch (Convert.ToInt32(данныеБанкротства.BankruptStatus))
        {
          case 0:
            rbStatus0.Checked = true;
            break;
          case 1:
            rbStatus1.Checked = true;
            break;
          case 2:
            rbStatus2.Checked = true;
            break;
          case 3:
            rbStatus3.Checked = true;
            break;
          case 4:
            rbStatus4.Checked = true;
            break;
          default:
            rbStatus0.Checked = true;
            break;
        }

        txtCaseNumber.Text = данныеБанкротства.CaseNumber;
        // Setting Checked can fire OnIncludeInRegistryChanged, which clears the date when the box
        // is unchecked. Setting the checkbox first keeps the loaded date from being wiped
        // afterwards.
        chkIncludeInRegistry.Checked = данныеБанкротства.IsIncludeInRegistrySend;
        chkShowNotes.Checked = данныеБанкротства.IsNotesShown;
        if (данныеБанкротства.IncludeInRegistrySendDate != string.Empty)
        {
          mtbRegistryDate.Text = данныеБанкротства.IncludeInRegistrySendDate;
        }
        txtNotes.Text = данныеБанкротства.Notes;

        // Enabled states are recomputed from the loaded status and flag, the same way
        // OnStatusChanged does it.
        btnConfirm.Enabled = rbStatus0.Checked && _isBankruptStatus;
        btnSend.Enabled = !rbStatus0.Checked && _isBankruptStatus;
        chkIncludeInRegistry.Enabled = !rbStatus0.Checked;
        mtbRegistryDate.Enabled = chkIncludeInRegistry.Checked;
      }
      #endregion



      #region Обработчики

      public void OnOkClicked(object sender, EventArgs e)
      {
        // The radio buttons are tested in order 0–4. If none is checked, the status stays 0.
        int status = 0;
        if (rbStatus0.Checked)
        {
          status = 0;
        }
        else if (rbStatus1.Checked)
        {
          status = 1;
        }
        else if (rbStatus2.Checked)
        {
          status = 2;
        }
        else if (rbStatus3.Checked)
        {
          status = 3;
        }
        else if (rbStatus4.Checked)
        {
          status = 4;
        }

        // The date is stored only when the validator counts the box as filled. It is parsed with
        // the current culture and written back as a short date; otherwise it is an empty string.
        var p = new DebitorBankruptcyData
                    {
                      BankruptStatus = status.ToString(),
                      CaseNumber = txtCaseNumber.Text,
                      IsIncludeInRegistrySend = chkIncludeInRegistry.Checked,
                      IncludeInRegistrySendDate = FormValidator.IsFilledDate(mtbRegistryDate, false)
                        ? DateTime.Parse(mtbRegistryDate.Text).ToShortDateString()
                        : string.Empty,
                      Notes = txtNotes.Text,
                      IsNotesShown = chkShowNotes.Checked
                    };

        // Собираем обратно в json
        ResultJson = JsonConvert.SerializeObject(p);
        DialogResult = DialogResult.OK;
        Close();
      }

      public void OnHelpClicked(object sender, EventArgs e)
      {
        // The help path comes from formatting the help template with the configured signer name.
        ShellHelper.OpenPath(string.Format(StringTable.HelpUrlFormat(), AppConfig.Current().SignerName));
      }

      public void OnCaseNumberChanged(object sender, EventArgs e)
      {
        // Lookup is enabled only when the case number has non-whitespace text, but OnLookupClicked
        // passes the untrimmed text.
        btnLookup.Enabled = txtCaseNumber.Text.Trim() != string.Empty;
      }

      public void OnLookupClicked(object sender, EventArgs e)
      {
        HelpLauncher.OpenDocumentFile(txtCaseNumber.Text);
      }

      public void OnConfirmClicked(object sender, EventArgs e)
      {
        // Four outcomes come from two tests. A 12-character Notes value on the debtor selects the
        // entrepreneur groups, and any other value selects the procedure groups; change mode then
        // picks the change variant of either. The initial value is overwritten on every path.
        var explicationTabGuid = new Guid(StringTable.ProcedurePropertyGroupId());
        if (!_должник.IsNotesNull() && _должник.Notes.Length == 12)
        {
          if (_changeMode)
          {
            explicationTabGuid = new Guid(StringTable.EntrepreneurChangeGroupId());
          }
          else
          {
            explicationTabGuid = new Guid(StringTable.EntrepreneurGroupId());
          }
        }
        else if (_changeMode)
        {
          explicationTabGuid = new Guid(StringTable.ProcedureChangeGroupId());
        }
        else
        {
          explicationTabGuid = new Guid(StringTable.ProcedurePropertyGroupId());
        }

        DocumentResult documents = DocumentService.FindDocuments(_explicationFormDataGuid, explicationTabGuid);
        // This takes the first document found. An empty result opens nothing.
        if (!documents.Items.Any())
        {
          return;
        }
        // Only the first document found is opened, with this form as owner and the current
        // procedure key.
        _explicationDependency.Open(explicationTabGuid, documents.Items[0].Id, _идРабочейОбласти, this, _procedureGuid);
      }

      public void OnSendClicked(object sender, EventArgs e)
      {
        // Change mode switches to the change variant of the send group.
        var explicationTabGuid = new Guid(StringTable.SendDocumentGroupId());
        if (_changeMode)
        {
          explicationTabGuid = new Guid(StringTable.SendDocumentChangeGroupId());
        }

        DocumentResult documents = DocumentService.FindDocuments(_explicationFormDataGuid, explicationTabGuid);
        // Like confirmation, an empty result opens nothing.
        if (!documents.Items.Any())
        {
          return;
        }
        _explicationDependency.Open(explicationTabGuid, documents.Items[0].Id, _идРабочейОбласти, this, _procedureGuid);
      }

      /// <summary>
      /// Status 0 allows Confirm and disables the registry checkbox, while any other status allows
      /// Send and enables it. Disabling the checkbox does not clear its Checked state, so the date
      /// box follows Checked either way.
      /// </summary>
      public void OnStatusChanged(object sender, EventArgs e)
      {
        btnConfirm.Enabled = rbStatus0.Checked && _isBankruptStatus;
        btnSend.Enabled = !rbStatus0.Checked && _isBankruptStatus;
        chkIncludeInRegistry.Enabled = !rbStatus0.Checked;
        mtbRegistryDate.Enabled = chkIncludeInRegistry.Checked;
      }

      public void OnIncludeInRegistryChanged(object sender, EventArgs e)
      {
        // Unchecking resets the date text to the empty-mask text so a stale date is not saved.
        mtbRegistryDate.Enabled = chkIncludeInRegistry.Checked;
        if (!chkIncludeInRegistry.Checked)
        {
          mtbRegistryDate.Text = StringTable.EmptyDateText();
        }
        // Called directly because, when the text is already empty, TextChanged does not fire and
        // the OK state would not be refreshed.
        OnRegistryDateChanged(null, null);
      }

      private void OnRegistryDateEnter(object sender, EventArgs e)
      {
        var box = sender as MaskedTextBox;
        // When the box shows the table's fixed text, the caret is moved to the start. BeginInvoke
        // defers this until the control's own Click and Enter handling has placed the caret, which
        // would otherwise override it.
        if (box != null && box.Text == StringTable.CachedString997())
        {
          BeginInvoke(new MethodInvoker(() => box.Select(0, 0)));
        }
      }

      private void SubscribeDateValidation()
      {
        // Runs once right after subscribing so that OK's initial state matches the date box before
        // any edit.
        mtbRegistryDate.TextChanged += new EventHandler(OnRegistryDateChanged);
        OnRegistryDateChanged(null, null);
      }

      public void OnRegistryDateChanged(object sender, EventArgs e)
      {
        // A fresh validator on each change keeps marks from earlier edits from carrying over. OK's
        // enabled state follows IsEmpty after the date box is marked valid and then checked.
        maskHelper = new FormValidator();
        maskHelper.Activate();
        maskHelper.MarkValid(mtbRegistryDate);
        maskHelper.CheckFilled(mtbRegistryDate, false);
        btnOk.Enabled = maskHelper.IsEmpty();
      }

      private void BankruptcyDataForm_Load(object sender, EventArgs e)
      {
        SetupInfoIcon();
      }

      private void SetupInfoIcon()
      {
        picInfo.Image = ImageResources.LoadIcon(StringTable.InfoIconName());
        // The tooltip stays visible for 10000 ms, which is ten seconds.
        toolTip.AutoPopDelay = 10000;
        toolTip.SetToolTip(picInfo, StringTable.NotesHintText());
      }

      #endregion

      protected override void Dispose(bool disposing)
      {
        if (disposing && components != null)
        {
          components.Dispose();
        }
        base.Dispose(disposing);
      }

      /// <summary>
      /// The designer defaults are status 0 checked, with Send, Lookup and the registry checkbox
      /// disabled. Cancel closes through its DialogResult without a handler, and AcceptButton makes
      /// Enter press OK only while OK is enabled.
      /// </summary>
      private void InitializeComponent()
      {
        components = new Container();
        pnlMain = new Panel();
        dtpRegistryDate = new DatePickerControl();
        txtNotes = new TextBox();
        lblNotes = new Label();
        mtbRegistryDate = new MaskedTextBox();
        chkIncludeInRegistry = new CheckBox();
        btnSend = new Button();
        btnConfirm = new Button();
        btnLookup = new Button();
        txtCaseNumber = new TextBox();
        lblCaseNumber = new Label();
        rbStatus4 = new RadioButton();
        rbStatus2 = new RadioButton();
        rbStatus3 = new RadioButton();
        rbStatus1 = new RadioButton();
        btnHelp = new Button();
        rbStatus0 = new RadioButton();
        pnlButtons = new Panel();
        btnCancel = new Button();
        btnOk = new Button();
        chkShowNotes = new CheckBox();
        picInfo = new PictureBox();
        toolTip = new ToolTip(components);
        pnlMain.SuspendLayout();
        pnlButtons.SuspendLayout();
        ((ISupportInitialize)picInfo).BeginInit();
        SuspendLayout();

        pnlMain.Controls.Add(dtpRegistryDate);
        pnlMain.Controls.Add(txtNotes);
        pnlMain.Controls.Add(lblNotes);
        pnlMain.Controls.Add(mtbRegistryDate);
        pnlMain.Controls.Add(chkIncludeInRegistry);
        pnlMain.Controls.Add(btnSend);
        pnlMain.Controls.Add(btnConfirm);
        pnlMain.Controls.Add(btnLookup);
        pnlMain.Controls.Add(txtCaseNumber);
        pnlMain.Controls.Add(lblCaseNumber);
        pnlMain.Controls.Add(rbStatus4);
        pnlMain.Controls.Add(rbStatus2);
        pnlMain.Controls.Add(rbStatus3);
        pnlMain.Controls.Add(rbStatus1);
        pnlMain.Controls.Add(btnHelp);
        pnlMain.Controls.Add(rbStatus0);
        pnlMain.Location = new Point(0, 0);
        pnlMain.Name = StringTable.MainPanelName();
        pnlMain.Size = new Size(482, 323);
        pnlMain.TabIndex = 0;

        dtpRegistryDate.DateFormat = CommonHelpers.DateMode.Short;
        dtpRegistryDate.Location = new Point(453, 184);
        dtpRegistryDate.Name = StringTable.DatePickerName();
        dtpRegistryDate.Size = new Size(16, 16);
        dtpRegistryDate.TabIndex = 16;

        txtNotes.Location = new Point(9, 223);
        txtNotes.Multiline = true;
        txtNotes.Name = StringTable.NotesBoxName();
        txtNotes.Size = new Size(464, 93);
        txtNotes.TabIndex = 15;

        lblNotes.AutoSize = true;
        lblNotes.Location = new Point(9, 204);
        lblNotes.Name = StringTable.CachedString938();
        lblNotes.Size = new Size(72, 13);
        lblNotes.TabIndex = 14;
        lblNotes.Text = StringTable.NotesLabelText();

        mtbRegistryDate.Location = new Point(354, 182);
        mtbRegistryDate.Mask = StringTable.DateMask();
        mtbRegistryDate.Name = StringTable.RegistryDateBoxName();
        mtbRegistryDate.Size = new Size(96, 21);
        mtbRegistryDate.TabIndex = 12;
        mtbRegistryDate.TextAlign = HorizontalAlignment.Right;
        mtbRegistryDate.Click += new EventHandler(OnRegistryDateEnter);
        mtbRegistryDate.Enter += new EventHandler(OnRegistryDateEnter);

        chkIncludeInRegistry.AutoSize = true;
        chkIncludeInRegistry.Enabled = false;
        chkIncludeInRegistry.Location = new Point(9, 184);
        chkIncludeInRegistry.Name = StringTable.IncludeInRegistryBoxName();
        chkIncludeInRegistry.Size = new Size(322, 17);
        chkIncludeInRegistry.TabIndex = 11;
        chkIncludeInRegistry.Text = StringTable.IncludeInRegistryText();
        chkIncludeInRegistry.UseVisualStyleBackColor = true;
        chkIncludeInRegistry.CheckedChanged += new EventHandler(OnIncludeInRegistryChanged);

        btnSend.Enabled = false;
        btnSend.Location = new Point(9, 151);
        btnSend.Name = StringTable.SendButtonName();
        btnSend.Size = new Size(464, 23);
        btnSend.TabIndex = 10;
        btnSend.Text = StringTable.SendButtonText();
        btnSend.UseVisualStyleBackColor = true;
        btnSend.Click += new EventHandler(OnSendClicked);

        btnConfirm.Location = new Point(9, 122);
        btnConfirm.Name = StringTable.ConfirmButtonName();
        btnConfirm.Size = new Size(464, 23);
        btnConfirm.TabIndex = 9;
        btnConfirm.Text = StringTable.ConfirmButtonText();
        btnConfirm.UseVisualStyleBackColor = true;
        btnConfirm.Click += new EventHandler(OnConfirmClicked);

        btnLookup.Enabled = false;
        btnLookup.Location = new Point(222, 93);
        btnLookup.Name = StringTable.LookupButtonName();
        btnLookup.Size = new Size(162, 23);
        btnLookup.TabIndex = 8;
        btnLookup.Text = StringTable.LookupButtonText();
        btnLookup.UseVisualStyleBackColor = true;
        btnLookup.Click += new EventHandler(OnLookupClicked);

        txtCaseNumber.Location = new Point(89, 94);
        txtCaseNumber.Name = StringTable.CaseNumberBoxName();
        txtCaseNumber.Size = new Size(128, 21);
        txtCaseNumber.TabIndex = 7;
        txtCaseNumber.TextChanged += new EventHandler(OnCaseNumberChanged);

        lblCaseNumber.AutoSize = true;
        lblCaseNumber.Location = new Point(16, 97);
        lblCaseNumber.Name = StringTable.CaseNumberLabelName();
        lblCaseNumber.Size = new Size(70, 13);
        lblCaseNumber.TabIndex = 6;
        lblCaseNumber.Text = StringTable.CaseNumberLabelText();

        rbStatus4.AutoSize = true;
        rbStatus4.Location = new Point(222, 60);
        rbStatus4.Name = StringTable.Status4ButtonName();
        rbStatus4.Size = new Size(161, 17);
        rbStatus4.TabIndex = 5;
        rbStatus4.TabStop = true;
        rbStatus4.Text = StringTable.Status4Text();
        rbStatus4.UseVisualStyleBackColor = true;
        rbStatus4.CheckedChanged += new EventHandler(OnStatusChanged);

        rbStatus2.AutoSize = true;
        rbStatus2.Location = new Point(13, 60);
        rbStatus2.Name = StringTable.Status2ButtonName();
        rbStatus2.Size = new Size(162, 17);
        rbStatus2.TabIndex = 4;
        rbStatus2.TabStop = true;
        rbStatus2.Text = StringTable.Status2Text();
        rbStatus2.UseVisualStyleBackColor = true;
        rbStatus2.CheckedChanged += new EventHandler(OnStatusChanged);

        rbStatus3.AutoSize = true;
        rbStatus3.Location = new Point(222, 37);
        rbStatus3.Name = StringTable.Status3ButtonName();
        rbStatus3.Size = new Size(132, 17);
        rbStatus3.TabIndex = 3;
        rbStatus3.TabStop = true;
        rbStatus3.Text = StringTable.CachedString954();
        rbStatus3.UseVisualStyleBackColor = true;
        rbStatus3.CheckedChanged += new EventHandler(OnStatusChanged);

        rbStatus1.AutoSize = true;
        rbStatus1.Location = new Point(13, 37);
        rbStatus1.Name = StringTable.Status1ButtonName();
        rbStatus1.Size = new Size(90, 17);
        rbStatus1.TabIndex = 2;
        rbStatus1.TabStop = true;
        rbStatus1.Text = StringTable.CachedString953();
        rbStatus1.UseVisualStyleBackColor = true;
        rbStatus1.CheckedChanged += new EventHandler(OnStatusChanged);

        btnHelp.Location = new Point(222, 8);
        btnHelp.Name = StringTable.HelpButtonName();
        btnHelp.Size = new Size(162, 23);
        btnHelp.TabIndex = 1;
        btnHelp.Text = StringTable.HelpButtonText();
        btnHelp.UseVisualStyleBackColor = true;
        btnHelp.Click += new EventHandler(OnHelpClicked);

        rbStatus0.AutoSize = true;
        rbStatus0.Checked = true;
        rbStatus0.Location = new Point(13, 13);
        rbStatus0.Name = StringTable.Status0ButtonName();
        rbStatus0.Size = new Size(152, 17);
        rbStatus0.TabIndex = 0;
        rbStatus0.TabStop = true;
        rbStatus0.Text = StringTable.Status0Text();
        rbStatus0.UseVisualStyleBackColor = true;
        rbStatus0.CheckedChanged += new EventHandler(OnStatusChanged);

        pnlButtons.Controls.Add(btnCancel);
        pnlButtons.Controls.Add(btnOk);
        pnlButtons.Location = new Point(0, 346);
        pnlButtons.Name = StringTable.ButtonsPanelName();
        pnlButtons.Size = new Size(482, 39);
        pnlButtons.TabIndex = 1;

        btnCancel.DialogResult = DialogResult.Cancel;
        btnCancel.Location = new Point(394, 9);
        btnCancel.Name = StringTable.CancelButtonName();
        btnCancel.Size = new Size(75, 23);
        btnCancel.TabIndex = 1;
        btnCancel.Text = StringTable.CachedString792();
        btnCancel.UseVisualStyleBackColor = true;

        btnOk.Location = new Point(309, 9);
        btnOk.Name = StringTable.CachedString864();
        btnOk.Size = new Size(75, 23);
        btnOk.TabIndex = 0;
        btnOk.Text = StringTable.CachedString865();
        btnOk.UseVisualStyleBackColor = true;
        btnOk.Click += new EventHandler(OnOkClicked);

        chkShowNotes.AutoSize = true;
        chkShowNotes.Location = new Point(9, 324);
        chkShowNotes.Name = StringTable.ShowNotesBoxName();
        chkShowNotes.Size = new Size(248, 17);
        chkShowNotes.TabIndex = 2;
        chkShowNotes.Text = StringTable.ShowNotesText();
        chkShowNotes.UseVisualStyleBackColor = true;

        picInfo.Location = new Point(263, 323);
        picInfo.Name = StringTable.InfoPictureName();
        picInfo.Size = new Size(16, 16);
        picInfo.SizeMode = PictureBoxSizeMode.StretchImage;
        picInfo.TabIndex = 3;
        picInfo.TabStop = false;

        AcceptButton = btnOk;
        AutoScaleDimensions = new SizeF(96f, 96f);
        AutoScaleMode = AutoScaleMode.Dpi;
        CancelButton = btnCancel;
        ClientSize = new Size(481, 385);
        Controls.Add(picInfo);
        Controls.Add(chkShowNotes);
        Controls.Add(pnlButtons);
        Controls.Add(pnlMain);
        Font = new Font(StringTable.DefaultFontName(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
        FormBorderStyle = FormBorderStyle.FixedDialog;
        MaximizeBox = false;
        MinimizeBox = false;
        Name = StringTable.BankruptcyFormName();
        ShowIcon = false;
        StartPosition = FormStartPosition.CenterParent;
        Text = StringTable.BankruptcyFormTitle();
        Load += new EventHandler(BankruptcyDataForm_Load);
        pnlMain.ResumeLayout(false);
        pnlMain.PerformLayout();
        pnlButtons.ResumeLayout(false);
        ((ISupportInitialize)picInfo).EndInit();
        ResumeLayout(false);
        PerformLayout();
      }
  }
}
