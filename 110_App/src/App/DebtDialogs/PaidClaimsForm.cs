namespace App.DebtDialogs
{
    using GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Models;
    using System;
    using System.ComponentModel;
    using System.Linq;
    using System.Windows.Forms;
    using App.Resources;
    using log4net;
    using Newtonsoft.Json;
    using App.Views;
    using App.DebtorData2;
    using AmaCore;
    using CreditorRegistry;
    using DataAccess;
    using Bankruptcy.Core;
    using App.Shared;
    using App.Audit;

    /// <summary>
    /// Модальное окно оплаты обеспечения
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class PaidClaimsForm : BrowserFormBase
    {
        /// <summary>
        /// Страница оплаты обеспечения
        /// </summary>
        private const string PAY_COLLATERAL_PAGE = "paidClaimsForSecuringCollateralProperty.index.html";

        /// <summary>
        /// Константа, значение для несогласованности
        /// </summary>
        private const string UNCONFIRMED_STATUS = "неподтвержденные";

        /// <summary>
        /// должник
        /// </summary>
        private readonly Guid _financialEntity;

        /// <summary>
        /// Объект системы документооборота
        /// </summary>
        private readonly Guid _systemDocs;

        /// <summary>
        /// реестр кредитора
        /// </summary>
        private readonly Guid _creditorRegister;

        /// <summary>
        /// работник выполняющий операцию
        /// </summary>
        private readonly IBankLookup _currentUser;

        /// <summary>
        /// информация о результатах модального окна
        /// </summary>
        private ForClaimPaidInfoModel _info;

        /// <summary>
        /// Контейнер компонентов
        /// </summary>
        private IContainer components;

        /// <summary>
        /// Получает информацию о результатах модального окна
        /// </summary>
        /// <returns>информация о результатах модального окна</returns>
        [System.Runtime.CompilerServices.SpecialName]
        public new ForClaimPaidInfoModel HookContextMenu()
        {
            // Returns the current result object. It is the constructor's input until ShowPage
            // replaces it with the page's payload, so callers read the page's edits only after an
            // OK close.
            return _info;
        }

        /// <summary>
        /// Получает JSON информации об оплате
        /// </summary>
        /// <returns>JSON оплаты</returns>
        public string SerializeOutcome()
        {
            // The page reads the state through this string, so the JSON property names on
            // ForClaimPaidInfoModel must stay in step with the page script.
            return JsonConvert.SerializeObject(HookContextMenu());
        }

        /// <summary>
        /// Закрытие с результативностью
        /// </summary>
        /// <param name="paySuecure">передача оплаты обеспечения</param>
        public new void ShowPage(string paySuecure)
        {
            // This replaces the whole result object, and nothing from the constructor's object is
            // kept. If the JSON is null or empty, _info becomes null and the next line throws.
            _info = JsonConvert.DeserializeObject<ForClaimPaidInfoModel>(paySuecure);

            // The message appears only when the page asked for an outgoing payment record. It
            // shows the sum and one of two texts, chosen by whether IsConfirmed equals the same
            // resource that CreateOutcome uses as its default.
            if (HookContextMenu().IsCreateRecordOutcome)
            {
                MessageDisplay.ShowInformation(this, string.Format(StringTable.ExB(), HookContextMenu().SumToPaid, HookContextMenu().IsComfirmed == StringTable.cfc() ? StringTable.Exb() : StringTable.ao()));
            }

            // Setting DialogResult closes the modal dialog. CollateralHelper.ShowCollateralDialog
            // returns the result object only on OK, and returns null otherwise.
            DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Открывает окно выбора счета и получает JSON со сведениями о выбранном счете
        /// </summary>
        /// <returns>JSON со сведениями о выбранном счете</returns>
        public string ShowExpenses()
        {
            // The account dialog fills this set. Only its first entry is used afterwards.
            var accounts = new AccountSet();
            BankAccountDialog bankAccountDialog = new BankAccountDialog(_securingCollateralProperty, _tradeClaim,
                _currentUser, accounts, _financialEntity, _systemDocs, _creditorRegister,
                false, false, true);
            if (bankAccountDialog.ShowDialog(this) == DialogResult.OK)
            {
                // A dialog closed with OK but with no account chosen falls through to the same
                // empty-resource answer as a cancel.
                if (accounts.A.Any())
                {
                    var selectedAccount = accounts.A[0];
                    // Indexing [0] assumes the lookup always returns at least one contact row for
                    // the account, and throws otherwise.
                    var contact = AddressRepository.LoadByKey(selectedAccount.b, null, null).A[0];
                    var infoAccount = string.Empty;
                    // The text is taken from the first field whose check is false, and it stays
                    // empty when both checks are true. LoadAccounts uses the same rule, so both
                    // lists show matching text.
                    if (!contact.Bv())
                    {
                        infoAccount = contact.x;
                    }
                    else if (!contact.ad())
                    {
                        infoAccount = contact.b;
                    }

                    var result = CollateralHelper.CreateAccountItem(selectedAccount, infoAccount);
                    return JsonConvert.SerializeObject(result);
                }
            }

            // This same value is returned for both cancel and an empty selection, so the page
            // cannot tell them apart.
            return StringTable.ao();
        }

        /// <summary>
        /// требования к форме кредитора
        /// </summary>
        private readonly string _securingCollateralProperty = string.Empty;

        /// <summary>
        /// описание продажи
        /// </summary>
        private readonly DateTime _tradeClaim = DateTime.MinValue;

        /// <summary>
        /// Основной конструктор класса
        /// </summary>
        private PaidClaimsForm()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// Конструктор модальное ок оплаты
        /// </summary>
        /// <param name="info">информация о результатах модального окна</param>
        /// <param name="debtor">должник</param>
        /// <param name="reqDoc">требования к форме кредитора</param>
        /// <param name="tradeClaim">описание продажи</param>
        /// <param name="currentUser">работник выполняющий операцию</param>
        /// <param name="systemDocs">объект системы документооборота</param>
        /// <param name="creditorRegister">реестр кредитора</param>
        public PaidClaimsForm(ForClaimPaidInfoModel info, Guid debtor, string reqDoc, DateTime tradeClaim, IBankLookup currentUser, Guid systemDocs, Guid creditorRegister)
            : this()
        {
            _info = info;
            _financialEntity = debtor;
            // The parameters are stored in field order, not in the helper's argument names.
            // ShowCollateralDialog passes caseId as the debtor and the registry ids as systemDocs
            // and creditorRegister.
            _securingCollateralProperty = reqDoc;
            _tradeClaim = tradeClaim;
            _currentUser = currentUser;
            _systemDocs = systemDocs;
            _creditorRegister = creditorRegister;
        }

        /// <summary>
        /// Загрузка веб-страницы
        /// </summary>
        /// <param name="sender">Кто отправил</param>
        /// <param name="e">должен быть EventArgs</param>
        private void OnFormLoad(object sender, EventArgs e)
        {
            this._webView.ScriptErrorsSuppressed = false;
            this._webView.Navigate(AppPaths.CombineWithBase(StringTable.ExC()));
            base.HookContextMenu();
        }

        /// <summary>
        /// Обработка нажатия клавиши
        /// </summary>
        /// <param name="sender">Кто отправил</param>
        /// <param name="e">должен быть KeyEventArgs</param>
        private void OnWebViewPreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
        {
            if (e.KeyCode == Keys.Escape)
            {
                // The handler is removed before StartJobs runs, so repeated Escape presses start
                // the jobs only once.
                _webView.PreviewKeyDown -= OnWebViewPreviewKeyDown;
                this.StartJobs();
            }
        }

        /// <summary>
        /// Clean resources
        /// </summary>
        /// <param name="disposing">bool</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Инициализация компонентов
        /// </summary>
        /// <nodoc />
        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            ClientSize = new System.Drawing.Size(550, 281);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            Location = new System.Drawing.Point(0, 0);
            MaximizeBox = false;
            MinimizeBox = false;
            this.Name = StringTable.Exc();
            StartPosition = FormStartPosition.CenterParent;
            Text = StringTable.ExD();
            Load += OnFormLoad;
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Ведение отладочных лог-сообщений
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(typeof(PaidClaimsForm));
    }
}
