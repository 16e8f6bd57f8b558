/*
 * Hosts an HTML page in a WebBrowser and exposes this form to the page's script. Through it the
 * page can read and replace the import summary as JSON, open the bank account editor for a listed
 * account, pick a bank through the search dialog, ask yes/no questions and close the dialog with
 * OK or Cancel. The summary is held in one field. The callers in ImportUtilities apply GetResult
 * to the repository only when ShowDialog returns OK, so edits made by the page count only if
 * loaded back before Accept. The ISettingsSource members forward to the same public methods.
 */
namespace App.Reports
{
    using System;
    using System.ComponentModel;
    using System.Linq;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;
    using log4net;
    using Newtonsoft.Json;
    using AmaCore;
    using App.Contracts;
    using App.DebtorData2;
    using App.Resources;
    using App.Search;
    using App.Shared;
    using Bankruptcy.Core;
    using CreditorRegistry;
    using Dialogs2;
    using Persistence;
    #pragma warning disable S1481 // Unused local variables should be removed
#pragma warning disable MA0047

    /// <summary>
    /// Диалог отправки информации об ошибках в банках
    /// </summary>
    [ComVisible(true)]
    public class WebImportForm : Form, ISettingsSource
    {
        #region Поля
        /// <summary>
        /// Логгер.
        /// </summary>
        private readonly ILog log = LogManager.GetLogger(typeof(WebImportForm));

        /// <summary>
        /// Идентификатор дебитора выданного счета.
        /// </summary>
        private readonly string debtorId;

        /// <summary>
        /// Дата разрешения конфликта.
        /// </summary>
        private readonly DateTime resolutionDate;

        /// <summary>
        /// Список имеющихся дебиторских банковских счетов.
        /// </summary>
        private readonly AccountSet existingAccounts;

        /// <summary>
        /// Поиск банков.
        /// </summary>
        private readonly IBankLookup bankLookup;

        /// <summary>
        /// Идентификатор кредитора выданного счета.
        /// </summary>
        private readonly Guid creditorId;

        /// <summary>
        /// Идентификатор сделки выданного счета.
        /// </summary>
        private readonly Guid dealId;

        /// <summary>
        /// Идентификатор выданного счета.
        /// </summary>
        private readonly Guid accountId;

        /// <summary>
        /// Данные для отображения в диалоге.
        /// </summary>
        private ImportResult result;

        /// <summary>
        /// Компоненты формы.
        /// </summary>
        private IContainer components;

        /// <summary>
        /// Браузер с содержимым диалога.
        /// </summary>
        private WebBrowser webBrowser;
        #endregion
/// <summary>
/// Only builds the controls; every public constructor chains through here, so the browser exists
/// before the result is stored and navigation starts.
/// </summary>
private WebImportForm()
        {
#pragma warning disable MA0051 // Method is too long
            this.InitializeComponent();
#pragma warning restore MA0051 // Method is too long
        }

        /// <summary>
        /// Gets данные для отображения в диалоге.
        /// </summary>
        public ImportResult GetResult()
        {
            // Returns the reference last stored by a constructor or by LoadResultJson.
            return result;
        }

        /// <summary>
        /// Gets or sets данные для отображения в диалоге.
        /// </summary>
        private void SetResult(ImportResult value)
        {
            result = value;
        }

        /// <summary>
        /// Создает экземпляр диалога с информацией об ошибках в банках
        /// </summary>
        public WebImportForm(ImportResult result) : this()
        {
            this.SetResult(result);
            var all = this.webBrowser;
            // Script in the loaded page calls this form's public methods through window.external;
            // WebBrowser requires that object's class to be COM-visible, which is why the class
            // carries ComVisible(true).
            all.ObjectForScripting = this;
            all.Navigate(AppPaths.am());
        }

        /// <summary>
        /// Создает экземпляр диалога с информацией об ошибках в банках
        /// </summary>
        public WebImportForm(ImportResult result, string debtorId, DateTime resolutionDate, IBankLookup bankLookup, AccountSet existingAccounts, Guid creditorId, Guid dealId, Guid accountId)
            : this(result)
        {
            // These values are passed unchanged to BankAccountDialog by OpenMatchDialog; with the
            // one-argument constructor they keep their defaults (null for debtorId and the
            // references, empty Guids, DateTime.MinValue).
            this.debtorId = debtorId;
            this.resolutionDate = resolutionDate;
            this.bankLookup = bankLookup;
            this.existingAccounts = existingAccounts;
            this.creditorId = creditorId;
            this.dealId = dealId;
            this.accountId = accountId;
        }

        #region Публичные методы

        /// <summary>
        /// Загружает данные диалога из JSON.
        /// </summary>
        public void LoadResultJson(string json)
        {
            // Replaces the whole summary rather than merging; Json.NET maps the names given in the
            // JsonProperty attributes, the text "null" stores null, and malformed text throws to
            // the caller.
            var loaded = JsonConvert.DeserializeObject<ImportResult>(json);
            this.SetResult(loaded);
        }

        /// <summary>
        /// Открывает диалог редактирования счета с указанным идентификатором.
        /// </summary>
        public void OpenMatchDialog(string text)
        {
            // Text that is not a Guid is only logged, and the page receives no error back.
            var parsed = Guid.TryParse(text, out Guid id);
            if (!parsed)
            {
                log.ErrorFormat(StringTable.Egb(), text);

                return;
            }

            // Looks up the existing debtor account whose A equals the id; an unknown id is logged
            // and nothing opens.
            AccountSet.AccountEntry entry = existingAccounts.A.FirstOrDefault(item => item.A == id);
            if (entry == null)
            {
                log.ErrorFormat(StringTable.EgB(), id);
                return;
            }

            // The entry is converted to a debtor bank account and shown in a modal editor owned by
            // this form; the editor's dialog result is discarded and nothing is returned to the
            // page.
            var account = BankAccountMapper.CreateDebtorBankAccount(entry);
            var dialog = new BankAccountDialog(
                debtorId,
                resolutionDate,
                bankLookup,
                existingAccounts,
                creditorId,
                dealId,
                accountId,
                false,
                false,
                false);
            dialog.SetCurrentAccount(account);
            dialog.ShowDialog(this);
        }

        /// <summary>
        /// Открывает поиск банка и возвращает выбранный банк в JSON.
        /// </summary>
        public string PickBankAccountJson()
        {
            // Opens the bank search over a single list source; on OK the selected row is cast to a
            // bank contact row, mapped to bank info and returned as JSON.
            var spec = new ColumnSpec(
                StringTable.EgC(),
                new ListSource[] { SourceCatalog.Source16 },
                RecordState.Clean);
            var dialog = new SearchForm(spec);
            if (dialog.ShowDialog() == DialogResult.OK)
            {
                var bank = BankAccountMapper.ToBankInfo((BankContactCollection.ContactRow)dialog.CurrentPresenter().A());
                return JsonConvert.SerializeObject(bank);
            }
#pragma warning disable S2479
            // When the search is not confirmed, the page receives the JSON literal null rather
            // than an empty object.
            return JsonConvert.SerializeObject(null);
#pragma warning restore S2479
        }

        /// <summary>
        /// Закрывает диалог с подтверждением.
        /// </summary>
        public void Accept()
        {
            // Setting DialogResult before Close lets the ShowDialog callers see OK and apply the
            // summary; Cancel below closes without it being applied.
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        /// <summary>
        /// Закрывает диалог с отменой.
        /// </summary>
        public void Cancel()
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        /// <summary>
        /// Возвращает данные диалога в JSON.
        /// </summary>
        public string GetResultJson()
        {
            return JsonConvert.SerializeObject(this.GetResult());
        }

        /// <summary>
        /// Запрашивает подтверждение пользователя.
        /// </summary>
        public bool ValidateSource(string message)
        {
            return MessageDisplay.ConfirmYesNo(this, message);
        }
        #endregion

        #region ISettingsSource
        /// <summary>
        /// Each explicit member forwards to one public method: LoadSettingsFrom to LoadResultJson,
        /// LoadSettingsFromAlt to OpenMatchDialog, GetSettingsName to PickBankAccountJson,
        /// ReloadSettings to Accept, LoadSettings to Cancel, GetSettingsPath to GetResultJson and
        /// HasSettings to ValidateSource.
        /// </summary>
        void ISettingsSource.LoadSettingsFrom(string value)
        {
            this.LoadResultJson(value);
        }

        void ISettingsSource.LoadSettingsFromAlt(string value)
        {
            this.OpenMatchDialog(value);
        }

        string ISettingsSource.GetSettingsName()
        {
            return this.PickBankAccountJson();
        }

        void ISettingsSource.ReloadSettings()
        {
            this.Accept();
        }

        void ISettingsSource.LoadSettings()
        {
            this.Cancel();
        }

        string ISettingsSource.GetSettingsPath()
        {
            return this.GetResultJson();
        }

        bool ISettingsSource.HasSettings(string value)
        {
            return this.ValidateSource(value);
        }
        #endregion

        /// <inheritdoc/>
        protected override void Dispose(bool disposing)
        {
            // The browser is disposed by base.Dispose as a child control; components is disposed
            // only when it has been created.
            if (disposing && components != null)
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Initializes the component.
        /// </summary>
        private void InitializeComponent()
        {
            this.webBrowser = new System.Windows.Forms.WebBrowser();
            this.SuspendLayout();
            this.webBrowser.Dock = System.Windows.Forms.DockStyle.Fill;
            this.webBrowser.Location = new System.Drawing.Point(0, 0);
            this.webBrowser.MinimumSize = new System.Drawing.Size(20, 20);
            this.webBrowser.Name = StringTable.ByL();
            this.webBrowser.Size = new System.Drawing.Size(834, 461);
            this.webBrowser.TabIndex = 1;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(834, 461);
            this.Controls.Add(this.webBrowser);
            this.MinimumSize = new System.Drawing.Size(650, 350);
            this.Name = StringTable.Egc();
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.Text = StringTable.EgD();
            this.ResumeLayout(false);
        }
    }
}
