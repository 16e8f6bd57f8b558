/*
 * Hosts a WinForms WebBrowser whose page script calls back into this control. The control exposes
 * itself to the page as the scripting object, and its public methods answer the page with JSON
 * strings, or with null when nothing changed or input was rejected. Open must run first to set the
 * connection, store and identifiers and to load the page; FirstName() then fills CurrentMode,
 * Selection and UserId, which later calls read. Helper objects built in the constructor each
 * receive this control. Context menus are placed by turning page coordinates into screen
 * coordinates, and each menu's Closed event calls a script function on the page.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Accounting;
using AmaCore;
using App.Audit;
using App.Calendar2;
using App.Contracts;
using App.Data4;
using App.DebtorData2;
using App.Resources;
using App.Shared;
using Bankruptcy.Core;
using CreditorRegistry;
using DataAccess;
using Newtonsoft.Json;
using Persistence;

namespace App.Browsing
{
  /// <summary>
  /// WebBrowser.ObjectForScripting rejects objects that are not COM-visible, so without this
  /// attribute Open would fail when it assigns this control to the page.
  /// </summary>
  [System.Runtime.InteropServices.ComVisible(true)]
  public class WebPageBrowser : UserControl, IPrinterSetup, IDocumentSession
  {
    private static readonly log4net.ILog _log = log4net.LogManager.GetLogger(typeof (WebPageBrowser));

    /// <summary>
    /// Runs for every right-click in the document; an element accepted by HtmlFieldFilter gets
    /// ReturnValue true and keeps the browser's default context menu, any other element gets false,
    /// which suppresses it.
    /// </summary>
    private readonly System.Windows.Forms.HtmlElementEventHandler _htmlElementEventHandler =
      (sender, evt) =>
      {
        HtmlElement element = ((HtmlDocument)sender).GetElementFromPoint(evt.ClientMousePosition);
        evt.ReturnValue = HtmlFieldFilter.IsRelevantElement(element);
      };

    /// <summary>
    /// Raised only through OnRefreshed, which the context menu controller calls back; outside code
    /// subscribes through AddRefreshed and RemoveRefreshed.
    /// </summary>
    private event Action Refreshed;

    /// <summary>
    /// Created once in the constructor and given this control; they live as long as the control
    /// does.
    /// </summary>
    private RecordDescriber _recordDescriber;
    private AccountStatusManager _accountStatusManager;
    private ContextMenuController _contextMenuController;
    private SettlementPrompter _settlementPrompter;
    private RecordDeleter _recordDeleter;
    private AccountPicker _accountPicker;

    private System.ComponentModel.IContainer _components;
    private WebBrowser _browser;
    private ContextMenuStrip _accountsMenu;
    private ContextMenuStrip _statusMenu;
    private ToolStripMenuItem _status1MenuItem;
    private ToolStripMenuItem _status3MenuItem;
    private ToolStripMenuItem _status2MenuItem;
    private ContextMenuStrip _copyMenu;
    private ToolStripMenuItem _copyAccountsMenuItem;
    private ToolStripMenuItem _copySelectedMenuItem;

    public IDbConnection Connection { get; private set; }

    public IRecordStore Store { get; private set; }

    public Guid SessionId { get; private set; }

    public Guid TenantId { get; private set; }

    public Guid UserId { get; private set; }

    /// <summary>
    /// Set in Chronicle from CanDeleteReturn(UserId), and only while UserId was still empty on
    /// entry.
    /// </summary>
    public bool IsReadOnly { get; private set; }

    /// <summary>
    /// Taken from the userCanArbitrate argument of Open; when true, GetChronicleAsJson disables the
    /// page's delete button.
    /// </summary>
    public bool IsDirty { get; private set; }

    public ManagerTransactions CurrentSettings { get; private set; }

    /// <summary>
    /// Replaced by each Chronicle call; every list of return view models sent to the page is built
    /// from it.
    /// </summary>
    public AccountSet CurrentMode { get; set; }

    /// <summary>
    /// Recreated empty by each Chronicle call and then filled by Store.Save; LoadMissingContacts
    /// passes it to Store.Update for entries it lacks.
    /// </summary>
    public BankContactCollection Selection { get; set; }

    Form IDocumentSession.ActiveForm
    {
      get { return ParentForm; }
    }

    public void AddRefreshed(Action handler)
    {
      Refreshed += handler;
    }

    public void RemoveRefreshed(Action handler)
    {
      Refreshed -= handler;
    }

    /// <summary>
    /// Создание элемента управления
    /// </summary>
    public WebPageBrowser()
    {
      InitializeComponent();

      _recordDescriber = new RecordDescriber(this);
      _accountStatusManager = new AccountStatusManager(this);
      _contextMenuController = new ContextMenuController(this);
      // Forwards the controller's refresh notifications to this control's Refreshed subscribers;
      // Dispose removes this subscription.
      _contextMenuController.AddRefreshed(OnRefreshed);
      _settlementPrompter = new SettlementPrompter(this);
      _recordDeleter = new RecordDeleter(this);
      _accountPicker = new AccountPicker(this);
    }

    /// <param name="connection">Подключение к БД</param>
    public void Open(System.Data.IDbConnection connection, System.Guid orgGuid, System.Guid objGuid, bool userCanArbitrate, ManagerTransactions managerTransactions)
    {
      // Every later page call reads this state, so Open has to precede them.
      Connection = connection;
      Store = new BankAccountRepository(connection);
      SessionId = orgGuid;
      TenantId = objGuid;
      IsDirty = userCanArbitrate;
      CurrentSettings = managerTransactions;

      // Assigned before Navigate so the loaded page can reach this control through
      // window.external.
      _browser.ObjectForScripting = this;
      _browser.Navigate(AppPaths.CombineWithBase(StringTable.PageFileName()));
    }

    private void OnBrowserNavigated(object sender, WebBrowserNavigatedEventArgs e)
    {
      // A new navigation brings a new document, so the context-menu handler is attached again each
      // time.
      InstallMenu();
    }

    protected void InstallMenu()
    {
      if (_browser.Document != null)
      {
        // Removing before adding means the handler is never attached twice to the same document.
        _browser.Document.ContextMenuShowing -= _htmlElementEventHandler;
        _browser.Document.ContextMenuShowing += _htmlElementEventHandler;
      }
    }

    public string FirstName()
    {
      // Loads returns, contacts and the user identifier first; the JSON below is built from that
      // state, and the other page methods also rely on CurrentMode set here.
      Chronicle();

      return GetChronicleAsJson();
    }

    private string GetChronicleAsJson()
    {
      // On any failure the page still gets valid JSON: an empty list and all three buttons
      // disabled.
      Chronicle returns = new Chronicle();

      try
      {
        returns.Returns = GetReturnViewModels(CurrentMode);
        // The edit button is enabled only when UserId equals the Primary or Joint guid, and the
        // add button whenever it is not the None guid.
        returns.EditButtonEnabled = CanEditExistingReturn(UserId);
        returns.AddButtonEnabled = CanReplaceReportElements(UserId);
        returns.DeleteButtonEnabled = !IsDirty;
      }
      catch (System.Exception ex)
      {
        _log.Error("Не удалось подготовить данные для хроники.", ex);
        // Отображаем сообщение об ошибке
        MessageDisplay.ShowWarning(ParentForm, "Не удалось загрузить данные хроники.");
        // Прячем кнопки
        returns.EditButtonEnabled = false;
        returns.AddButtonEnabled = false;
        returns.DeleteButtonEnabled = false;
        // Очищаем возвраты
        returns.Returns = new List<Chronicle.ReturnViewModel>();
      }

      return JsonConvert.SerializeObject(returns);
    }

    /// <summary>
    /// Per-entry failures are logged and the loop continues; one warning is shown at the end
    /// however many failed. Example: three entries, two without a matching contact, one of those
    /// two throwing, gives two Update calls, one log entry and one warning.
    /// </summary>
    private void LoadMissingContacts()
    {
      bool failed = false;
      foreach (AccountEntry entry in CurrentMode.Returns)
      {
        // An entry counts as missing when no contact in Selection has the same BankId.
        if (Selection.Items.FirstOrDefault(contact => contact.BankId == entry.BankId) == null)
        {
          try
          {
            Store.Update(entry.BankId, Selection);
          }
          catch (System.Exception ex)
          {
            failed = true;
            _log.Error(StringTable.ContactLoadErrorPrefix() + string.Format(StringTable.ContactLoadErrorFormat(), entry.BankId), ex);
          }
        }
      }

      if (failed)
      {
        MessageDisplay.ShowWarning(ParentForm, StringTable.ContactLoadWarning());
      }
    }

    /// <summary>
    /// The three stages have separate try blocks, so a failure in one still lets the later ones
    /// run.
    /// </summary>
    private void Chronicle()
    {
      try
      {
        CurrentMode = EntryRepository.LoadById(TenantId, null);
      }
      catch (System.Exception ex)
      {
        // Falls back to an empty set so code reading CurrentMode.Returns afterwards does not see
        // null.
        CurrentMode = new AccountSet();

        _log.Error("Не удалось получить данные о хронике по запросу ChronicleInfo.", ex);
        MessageDisplay.ShowWarning(ParentForm,
          "Не удалось получить данные о хронике. Подробности ошибки можно получить в логе.");
      }

      Selection = new BankContactCollection();

      try
      {
        Store.Save(TenantId, Selection);
      }
      catch (System.Exception ex)
      {
        _log.Error("Не удалось получить данные о кредиторах.", ex);
        MessageDisplay.ShowWarning(ParentForm,
          "Не удалось заполнить данные о кредиторах. Подробности ошибки можно получить в логе.");
      }

      // UserId is resolved only while it is empty; if Resolve throws it stays empty, and the next
      // call tries again.
      if (UserId == Guid.Empty)
      {
        try
        {
          UserId = Store.Resolve(SessionId);
        }
        catch (System.Exception ex)
        {
          _log.Error("Не удалось получить данные о должниках возвратах о прекращении производства.", ex);
          MessageDisplay.ShowWarning(ParentForm,
            "Не удалось заполнить данные о возвратах о прекращении производства. Подробности ошибки можно получить в логе.");
        }

        IsReadOnly = CanDeleteReturn(UserId);

        // Builds the accounts menu only once, and only after a user identifier is known, so
        // repeated calls do not duplicate its items.
        if (_accountsMenu.Items.Count == 0 && UserId != Guid.Empty)
        {
          _contextMenuController.BuildMenu(_accountsMenu, UserId);
        }
      }
    }

    private List<Chronicle.ReturnViewModel> GetReturnViewModels(AccountSet chronicle)
    {
      List<Chronicle.ReturnViewModel> models = new List<Chronicle.ReturnViewModel>();
      // Keeps the order of chronicle.Returns.
      foreach (AccountEntry r in chronicle.Returns)
      {
        Chronicle.ReturnViewModel model = GetReturnViewModel(r);

        models.Add(model);
      }

      return models;
    }

    private Chronicle.ReturnViewModel GetReturnViewModel(AccountEntry r)
    {
      Chronicle.ReturnViewModel model = new Chronicle.ReturnViewModel()
      {
        Tag = r.Tag.ToString(StringTable.GuidFormat()),
        Description = r.Description,
        Title = r.Title,
      };

      model.SetSent(r.Sent);
      model.SetState(r.LastReceivedAt, r.LifeState);

      return model;
    }

    /// <summary>
    /// Every caller passes UserId; this and the two checks below compare it with guids from
    /// RecordHelper.GetEnumGuid.
    /// </summary>
    private bool CanEditExistingReturn(System.Guid messageTypeGuid)
    {
      return messageTypeGuid == RecordHelper.GetEnumGuid(OwnershipType2.Primary) || messageTypeGuid == RecordHelper.GetEnumGuid(OwnershipType2.Joint);
    }

    private bool CanReplaceReportElements(System.Guid messageTypeGuid)
    {
      return messageTypeGuid != RecordHelper.GetEnumGuid(OwnershipType2.None);
    }

    private bool CanDeleteReturn(System.Guid messageTypeGuid)
    {
      return
        messageTypeGuid == RecordHelper.GetEnumGuid(OwnershipType2.Joint) ||
        messageTypeGuid == RecordHelper.GetEnumGuid(OwnershipType2.Shared) ||
        messageTypeGuid == RecordHelper.GetEnumGuid(OwnershipType2.Trust);
    }

    public string LastName()
    {
      // A null result makes the method return null without touching contacts or the list.
      System.Nullable<System.Guid> returnGuid = _accountPicker.PickAccount();

      if (returnGuid.HasValue)
      {
        LoadMissingContacts();

        return JsonConvert.SerializeObject(new ChronicleUpdate()
        {
          CurrentReturnGuid = returnGuid.Value.ToString(StringTable.GuidFormat()),
          Returns = GetReturnViewModels(CurrentMode),
        });
      }

      return null;
    }

    public string FirstName(string createReturnType)
    {
      System.Guid messageTypeGuid2;
      // A non-guid type is logged with SessionId, reported to the user and answered with null.
      if (!System.Guid.TryParse(createReturnType, out messageTypeGuid2))
      {
        _log.Error("Невозможно создать возврат данного типа: " + createReturnType + ". GUID объекта: " +
              SessionId +
              ".");
        MessageDisplay.ShowWarning(ParentForm,
          "Невозможно создать возврат данного типа: " + createReturnType +
          ". Просмотрите лог для получения подробностей.");
        return null;
      }

      // Unlike LastName(), the update is sent even when no guid comes back; CurrentReturnGuid is
      // then left unset.
      System.Nullable<System.Guid> returnGuid = _accountPicker.PickAccountById(messageTypeGuid2);

      LoadMissingContacts();

      ChronicleUpdate update = new ChronicleUpdate();
      if (returnGuid.HasValue)
      {
        update.CurrentReturnGuid = returnGuid.Value.ToString(StringTable.GuidFormat());
      }
      update.Returns = GetReturnViewModels(CurrentMode);

      return JsonConvert.SerializeObject(update);
    }

    public string LastName(string selectedIds)
    {
      List<Guid> ids = null;
      try
      {
        // Malformed JSON becomes an empty list, which is still handed to the deleter.
        ids = JsonConvert.DeserializeObject<List<Guid>>(selectedIds);
      }
      catch (System.Exception ex)
      {
        _log.Error(StringTable.DeleteParseError(), ex);
        ids = new List<Guid>();
      }

      // The refreshed list is returned only when the deleter reports true; otherwise the page gets
      // null.
      if (_recordDeleter.Delete(ids))
      {
        return JsonConvert.SerializeObject(GetReturnViewModels(CurrentMode));
      }

      return null;
    }

    public string Title(string selectedIds)
    {
      List<Guid> ids = null;
      try
      {
        // Parse handling matches LastName(string); the list is returned only if SettleSelected
        // reports true.
        ids = JsonConvert.DeserializeObject<List<Guid>>(selectedIds);
      }
      catch (System.Exception ex)
      {
        _log.Error(StringTable.SettleParseError(), ex);
        ids = new List<Guid>();
      }

      if (_settlementPrompter.SettleSelected(ids))
      {
        return JsonConvert.SerializeObject(GetReturnViewModels(CurrentMode));
      }

      return null;
    }

    public void Title()
    {
      // Hands the current session, tenant and user identifiers and the parent form to the settings
      // object.
      CurrentSettings.Open(SessionId, TenantId, UserId, ParentForm);
    }

    public string get_IsDefault()
    {
      ConfirmDialog dialog = new ConfirmDialog();
      // Cancelling the dialog, or reading no records, returns null with nothing saved.
      if (dialog.ShowDialog(ParentForm) == DialogResult.OK)
      {
        AccountImporter importer = new AccountImporter();
        App.Reports.AccountRecord[] records = importer.ReadAll().ToArray();
        if (records.Any())
        {
          ControlPersonCache.Instance().ProcessByKey(Connection, TenantId, DocumentCode.CO, null);
          BankImporter bankImporter = new BankImporter(AppConfig.Instance().SupportFax);
          bankImporter.SaveBanks(records);
          PaymentRepository repository = new PaymentRepository(CurrentMode, records);
          // When the repository reports itself not loaded, the import counts as confirmed and no
          // dialog is shown.
          bool confirmed = !repository.IsLoaded();
          if (!confirmed)
          {
            // The detailed dialog, which also needs case number, start date, bank lookup and
            // manager, is used only when some records pass the Share filter; otherwise the plain
            // dialog asks.
            if (repository.Filter(Permissions2.Share).Any())
            {
              IBankLookup bankLookup = CurrentSettings.BankLookup();
              string caseNumber = CurrentSettings.CaseNumber();
              DateTime startDate = CurrentSettings.StartDate();
              Guid managerId = CurrentSettings.ManagerId();
              confirmed = ImportUtilities.ShowDetailedImportDialog(repository, caseNumber, startDate, bankLookup,
                CurrentMode, SessionId, TenantId, managerId, ParentForm);
            }
            else
            {
              confirmed = ImportUtilities.ShowImportDialog(repository, ParentForm);
            }
          }

          if (confirmed)
          {
            // Close dates are applied, early ones first, before Commit, so the committed data
            // already carries them; entries are saved only after the debtor accounts from the Read
            // filter are mapped into CurrentMode.
            ImportUtilities.ApplyEarlyCloseDates(repository);
            ImportUtilities.ApplyDefaultCloseDates(repository);
            repository.Commit();
            BankAccountMapper.ApplyDebtorAccounts(CurrentMode, repository.Filter(Permissions2.Read), TenantId);
            EntryRepository.SaveEntries(CurrentMode);
            return JsonConvert.SerializeObject(GetReturnViewModels(CurrentMode));
          }
        }
      }

      return null;
    }

    public void ShowContextMenu(int x, int y)
    {
      // x and y arrive relative to the page and are shifted in place before the menu is shown.
      AddControlOffset(this, ref x, ref y);
      ShowMenu(_accountsMenu, x, y);
    }

    private void OnRefreshed()
    {
      if (Refreshed != null)
      {
        Refreshed.Invoke();
      }
    }

    public void ShowLinkMenu(int x, int y, string accountId)
    {
      System.Guid accountGuid = Guid.Empty;
      // An unparsable id is logged and reported, and no menu is shown.
      if (!System.Guid.TryParse(accountId, out accountGuid))
      {
        _log.Error("Невозможно создать возврат данного типа: " + accountId + ". GUID объекта: " +
              SessionId +
              ".");
        MessageDisplay.ShowWarning(ParentForm,
          "Невозможно создать возврат данного типа: " + accountId +
          ". Просмотрите лог для получения подробностей.");
        return;
      }

      // The id is stored before the menu opens, so a later status click applies to this account.
      _accountStatusManager.SetSelectedAccountId(accountGuid);
      AddControlOffset(this, ref x, ref y);
      ShowMenu(_statusMenu, x, y);
    }

    private void OnStatus1Click(object sender, EventArgs e)
    {
      SendToScript(1);
    }

    private void OnStatus3Click(object sender, EventArgs e)
    {
      SendToScript(3);
    }

    private void OnStatus2Click(object sender, EventArgs e)
    {
      SendToScript(2);
    }

    /// <summary>
    /// The page's refresh function is called with the new list only when SetAccountStatus reports a
    /// change.
    /// </summary>
    public void SendToScript(int status)
    {
      if (_accountStatusManager.SetAccountStatus(status))
      {
        string json = JsonConvert.SerializeObject(GetReturnViewModels(CurrentMode));
        WebBrowserExtensions.InvokeScriptFormatted(_browser, StringTable.RefreshScriptFunction(), json);
      }
    }

    public void ShowBodyMenu(int x, int y, string selectedIds)
    {
      List<Guid> ids = null;
      try
      {
        ids = JsonConvert.DeserializeObject<List<Guid>>(selectedIds);
      }
      catch (System.Exception ex)
      {
        _log.Error(StringTable.SelectionParseError(), ex);
        ids = new List<Guid>();
      }

      // The copy items read these ids later, when clicked.
      _recordDescriber.SelectedIds(ids);
      AddControlOffset(this, ref x, ref y);
      ShowMenu(_copyMenu, x, y);
    }

    private void OnCopySelectedClick(object sender, EventArgs e)
    {
      string text = _recordDescriber.DescribeSelected();
      // Clipboard.SetText throws on null or empty text, so an empty description leaves the
      // clipboard unchanged.
      if (!string.IsNullOrEmpty(text))
      {
        Clipboard.SetText(text);
      }
    }

    private void OnCopyAccountsClick(object sender, EventArgs e)
    {
      string text = _recordDescriber.DescribeAccounts();
      if (!string.IsNullOrEmpty(text))
      {
        Clipboard.SetText(text);
      }
    }

    private void ShowMenu(ContextMenuStrip menu, int x, int y)
    {
      // ContextMenuStrip.Show(Point) takes screen coordinates, so x and y must already be
      // converted.
      menu.Show(new Point(x, y));
    }

    /// <summary>
    /// Walks from the control through each parent, adding Location plus left and top Margin and
    /// Padding; a TabControl also adds its tab-strip height. It then adds a nudge of -3 and +2
    /// scaled by DPI/96. Example at 144 DPI: scale 1.5, x gets (int)(-4.5) = -4, y gets 3.
    /// </summary>
    private void AddControlOffset(Control control, ref int x, ref int y)
    {
      for (; control != null; control = control.Parent)
      {
        x += control.Location.X + control.Margin.Left + control.Padding.Left;
        y += control.Location.Y + control.Margin.Top + control.Padding.Top;

        TabControl tabControl = control as TabControl;
        if (tabControl != null)
        {
          y += tabControl.ItemSize.Height;
        }
      }

      int offsetX = -3;
      int offsetY = 2;
      float scale = 1f;
      // CreateGraphics needs a window handle, so this relies on the control already being created.
      using (Graphics graphics = CreateGraphics())
      {
        scale = graphics.DpiX / 96f;
      }

      x += (int)(offsetX * scale);
      y += (int)(offsetY * scale);
    }

    private void OnAccountsMenuClosed(object sender, ToolStripDropDownClosedEventArgs e)
    {
      // A menu can close while the browser is being torn down; the script call is skipped once it
      // has no handle or is disposed.
      if (_browser.IsHandleCreated && !_browser.IsDisposed)
      {
        WebBrowserExtensions.InvokeScriptFormatted(_browser, StringTable.AccountsMenuClosedFunction(), null);
      }
    }

    private void OnStatusMenuClosed(object sender, ToolStripDropDownClosedEventArgs e)
    {
      if (_browser.IsHandleCreated && !_browser.IsDisposed)
      {
        WebBrowserExtensions.InvokeScriptFormatted(_browser, StringTable.StatusMenuClosedFunction(), null);
      }
    }

    private void OnCopyMenuClosed(object sender, ToolStripDropDownClosedEventArgs e)
    {
      if (_browser.IsHandleCreated && !_browser.IsDisposed)
      {
        WebBrowserExtensions.InvokeScriptFormatted(_browser, StringTable.CopyMenuClosedFunction(), null);
      }
    }

    protected override void Dispose(bool disposing)
    {
      if (disposing && _components != null)
      {
        // The three context menus were created in _components, so they are disposed here too.
        _components.Dispose();
      }

      if (_contextMenuController != null)
      {
        // Failures while unsubscribing are swallowed so base.Dispose always runs.
        try
        {
          _contextMenuController.RemoveRefreshed(OnRefreshed);
        }
        catch
        {
        }
      }

      base.Dispose(disposing);
    }

    /// <summary>
    /// Status items are added to their menu in the order 1, 3, 2, and each click handler passes its
    /// own number to SendToScript.
    /// </summary>
    private void InitializeComponent()
    {
      _components = new System.ComponentModel.Container();
      _browser = new WebBrowser();
      _accountsMenu = new ContextMenuStrip(_components);
      _statusMenu = new ContextMenuStrip(_components);
      _status1MenuItem = new ToolStripMenuItem();
      _status3MenuItem = new ToolStripMenuItem();
      _status2MenuItem = new ToolStripMenuItem();
      _copyMenu = new ContextMenuStrip(_components);
      _copyAccountsMenuItem = new ToolStripMenuItem();
      _copySelectedMenuItem = new ToolStripMenuItem();
      _statusMenu.SuspendLayout();
      _copyMenu.SuspendLayout();
      SuspendLayout();

      _browser.AllowWebBrowserDrop = false;
      _browser.Dock = DockStyle.Fill;
      _browser.Location = new Point(0, 0);
      _browser.Margin = new Padding(0);
      _browser.MinimumSize = new Size(20, 20);
      _browser.Name = StringTable.BrowserName();
      _browser.Size = new Size(678, 545);
      _browser.TabIndex = 0;
      _browser.Navigated += OnBrowserNavigated;

      _accountsMenu.Name = StringTable.AccountsMenuName();
      _accountsMenu.ShowImageMargin = false;
      _accountsMenu.Size = new Size(36, 4);
      _accountsMenu.Closed += OnAccountsMenuClosed;

      _statusMenu.Items.AddRange(new ToolStripItem[] { _status1MenuItem, _status3MenuItem, _status2MenuItem });
      _statusMenu.Name = StringTable.StatusMenuName();
      _statusMenu.ShowImageMargin = false;
      _statusMenu.Size = new Size(121, 70);
      _statusMenu.Closed += OnStatusMenuClosed;

      _status1MenuItem.Name = StringTable.Status1ItemName();
      _status1MenuItem.Size = new Size(120, 22);
      _status1MenuItem.Text = StringTable.Status1ItemText();
      _status1MenuItem.Click += OnStatus1Click;

      _status3MenuItem.Name = StringTable.Status3ItemName();
      _status3MenuItem.Size = new Size(120, 22);
      _status3MenuItem.Text = StringTable.Status3ItemText();
      _status3MenuItem.Click += OnStatus3Click;

      _status2MenuItem.Name = StringTable.Status2ItemName();
      _status2MenuItem.Size = new Size(120, 22);
      _status2MenuItem.Text = StringTable.Status2ItemText();
      _status2MenuItem.Click += OnStatus2Click;

      _copyMenu.Items.AddRange(new ToolStripItem[] { _copyAccountsMenuItem, _copySelectedMenuItem });
      _copyMenu.Name = StringTable.CopyMenuName();
      _copyMenu.ShowImageMargin = false;
      _copyMenu.Size = new Size(156, 70);
      _copyMenu.Closed += OnCopyMenuClosed;

      _copyAccountsMenuItem.Name = StringTable.CopyAccountsItemName();
      _copyAccountsMenuItem.Size = new Size(154, 22);
      _copyAccountsMenuItem.Text = StringTable.CopyAccountsItemText();
      _copyAccountsMenuItem.Click += OnCopyAccountsClick;

      _copySelectedMenuItem.Name = StringTable.CopySelectedItemName();
      _copySelectedMenuItem.Size = new Size(154, 22);
      _copySelectedMenuItem.Text = StringTable.CopySelectedItemText();
      _copySelectedMenuItem.Click += OnCopySelectedClick;

      AutoScaleDimensions = new SizeF(96f, 96f);
      AutoScaleMode = AutoScaleMode.Dpi;
      AutoScroll = true;
      Controls.Add(_browser);
      Font = new Font(StringTable.FontName(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, (byte)204);
      Name = StringTable.ControlName();
      Size = new Size(678, 545);
      _statusMenu.ResumeLayout(false);
      _copyMenu.ResumeLayout(false);
      ResumeLayout(false);
    }
  }
}
