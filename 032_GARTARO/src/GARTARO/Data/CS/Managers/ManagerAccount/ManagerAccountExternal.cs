/*
 * Backs the bank-account edit form: the hosted page reads the account as JSON, searches for banks
 * and branches, and returns the edited account as JSON. Banks and branches can be searched in two
 * places: the local contact store through ContactBO, or the remote bank index through the shared
 * RbnkClient. Both searches go through ManagerAccountHelper.ConstructBankModel, so the page gets
 * the same JSON shape from either one. GetContent builds the model and caches it. SaveContent
 * replaces that model, copies it into the edited account and closes View with OK. CloseForm closes
 * it with Cancel. View must be set before either close method is called.
 */
namespace GARTARO.Data.CS.Managers.ManagerAccount
{
    using System;
    using System.Linq;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;
    using GARTARO.Data.CS.Managers.ManagerAccount.Models;
    using log4net;
    using Newtonsoft.Json;
    using OBVEVO.Common;
    using OBVEVO.Data;
    using OBVEVO.Data.BO;
    using OBVEVO.Domain;
    using OBVEVO.Domain.Bank;
    using OBVEVO.Domain.Search;
    using gartaro.valvinia.rbnk;
    using Client = gartaro.valvinia.rbnk.Client;

    /// <summary>
    /// ComVisible(true) exposes the public members to COM callers, so a script host can call them
    /// on this object.
    /// </summary>
    [ComVisible(true)]
    public class ManagerAccountExternal : IManagerAccountExternal
    {
        /// <summary>
        ///     Представление формы редактирования банковского счёта.
        /// </summary>
        public Form View { get; set; }

        /// <summary>
        ///     Количество банков, возвращаемых в результате поиска.
        /// </summary>
        private const int CountSearchBanks = 10;

        /// <summary>
        ///     Лог.
        /// </summary>
        protected ILog _log = LogManager.GetLogger(typeof(ManagerAccountExternal));

        /// <summary>
        ///     Токен продукта для сервиса индексации банков.
        /// </summary>
        private readonly string licenseId;

        /// <summary>
        ///     Дата окончания поддержки для сервиса индексации банков.
        /// </summary>
        private readonly DateTime maxSupportDate;

        /// <summary>
        ///     Редактируемый банковский счёт.
        /// </summary>
        private ManagerBankAccount managerBankAccount;

        /// <summary>
        ///     Модель данных.
        /// </summary>
        private Models.ManagerAccount model;

        /// <summary>
        /// Клиент сервиса индексации банков.
        /// </summary>
        private static readonly Client RbnkClient = new Client(Settings.Instance.RbnkLink);

        /// <summary>
        /// Инициализирует новый объект <see cref="ManagerAccountExternal" />.
        /// </summary>
        /// <param name="initialModel"></param>
        /// <param name="licenseId">Токен продукта для сервиса индексации банков.</param>
        /// <param name="maxSupportDate">Дата окончания поддержки для сервиса индексации банков.</param>
        public ManagerAccountExternal(ManagerBankAccount initialModel, string licenseId, DateTime maxSupportDate)
        {
            // licenseId and maxSupportDate are used only by GetRbnkBankOptions. initialModel may
            // be null: GetContent then returns an empty string, and SaveContent creates a new
            // account.
            this.licenseId = licenseId;
            this.maxSupportDate = maxSupportDate;
            managerBankAccount = initialModel;
        }

        #region Сообщения

        /// <summary>
        /// These three methods pass messages to the class logger at the matching level.
        /// </summary>
        public void LogError(string message)
        {
            _log.Error(message);
        }

        public void LogDebug(string message)
        {
            _log.Debug(message);
        }

        public void LogInfo(string message)
        {
            _log.Info(message);
        }

        #endregion

        /// <summary>
        /// Получить содержимое.
        /// </summary>
        /// <returns>JSON</returns>
        public string GetContent()
        {
            // With no account there is nothing to edit, so the page gets an empty string rather
            // than JSON.
            if (managerBankAccount == null)
            {
                return string.Empty;
            }

            // The model is built only on the first call. Later calls reuse it, and after
            // SaveContent they return the model deserialized from the page.
            if (model == null)
            {
                model = ManagerAccountHelper.ConstructManagerAccountModel(managerBankAccount);
            }

            return JsonConvert.SerializeObject(model);
        }

        public void CloseForm()
        {
            // Setting DialogResult is what gives ShowDialog its result. Close goes through Invoke
            // so that it runs on the form's UI thread.
            View.DialogResult = DialogResult.Cancel;
            View?.Invoke(new Action(() => View.Close()));
        }

        public void SaveContent(string managerAccountJson)
        {
            // The deserialized model becomes the cached one, so any later GetContent returns what
            // the page saved.
            model = JsonConvert.DeserializeObject<Models.ManagerAccount>(managerAccountJson);

            if (managerBankAccount == null)
            {
                managerBankAccount = new Models.ManagerAccount();
            }

            // Copy writes the edited values into the account object the caller passed in, so the
            // caller sees them after the dialog ends.
            Copy(managerBankAccount, model);

            // OK is set before closing, so the caller can tell a save from a CloseForm cancel.
            View.DialogResult = DialogResult.OK;
            View?.Invoke(new Action(() => View.Close()));
        }

        public string GetRbnkBankOptions()
        {
            string Token = string.Empty;
            var success = true;
            try
            {
                Token = licenseId;
            }
            catch (Exception)
            {
                success = false;
            }

            // The search settings combine the service address and product version from the
            // settings with the values given to the constructor.
            var baseUrl = Settings.Instance.RbnkLink;
            var version = Settings.Instance.PRODUCT_VERSION_FULL;

            // The %QUERY token is left in the URL unexpanded. CountSearchBanks fills the limit, so
            // the URL ends in "options[limit]=10".
            var searchUrl = $"{baseUrl}/api-ama.php?action=select.banks&query=%QUERY&options[limit]={CountSearchBanks}";
            // DateTime.Now is local time and includes the time of day. If maxSupportDate falls at
            // midnight and the check runs at noon that same day, support counts as inactive.
            var SupportIsActive = maxSupportDate >= DateTime.Now;

            var options = new SearchSettings
            {
                SearchAvailable = success,
                Token = Token,
                SearchUrl = searchUrl,
                Version = version,
                SupportIsActive = SupportIsActive
            };

            return JsonConvert.SerializeObject(options);
        }

        /// <summary>
        ///     Найти банки по запросу.
        /// </summary>
        /// <param name="query">Строка запроса.</param>
        /// <returns>JSON</returns>
        public string FindBanks(string query)
        {
            // Searches the local contact store. The second argument is passed as false.
            var result = ContactBO.FindBankByString(query, false);

            return JsonConvert.SerializeObject(result.Contact.Select(row => ManagerAccountHelper.ConstructBankModel(row)));
        }

        /// <summary>
        /// Найти банки по запросу из сервиса индексации банков.
        /// </summary>
        /// <param name="query">Строка запроса.</param>
        /// <returns>JSON</returns>
        public string FindBanksFromRbnk(string query)
        {
            try
            {
                // Asks the remote index for at most CountSearchBanks matches.
                var result = RbnkClient.Найти_банки_по_строке_поиска(query, CountSearchBanks);

                return JsonConvert.SerializeObject(result.Select(row => ManagerAccountHelper.ConstructBankModel(row)));
            }
            catch (Exception e)
            {
                LogError($"Метод FindBanksFromRbnk вернул ошибку: {e}");

                // On a service error the page gets an empty string, not an empty JSON array. The
                // exception text goes to the log.
                return string.Empty;
            }
        }

        public string FindBranch(string query, string inn, string excludedBank)
        {
            Guid _excludedBank;
            // If excludedBank is not a valid GUID, TryParse leaves Guid.Empty, and that value is
            // passed to the branch search.
            Guid.TryParse(excludedBank, out _excludedBank);

            var result = ContactBO.FindBankBranch(query, inn, _excludedBank);

            return JsonConvert.SerializeObject(result.Contact.Select(row => ManagerAccountHelper.ConstructBankModel(row)));
        }

        /// <summary>
        /// Найти филиал банка по запросу из сервиса индексации банков.
        /// </summary>
        /// <param name="query">Строка запроса.</param>
        /// <param name="inn">ИНН искомого филиала банка.</param>
        /// <returns>JSON</returns>
        public string FindBranchFromRbnk(string query, string inn)
        {
            try
            {
                var result = RbnkClient.Найти_филиалы_банка_по_строке_поиска(query, inn, CountSearchBanks);

                return JsonConvert.SerializeObject(result.Select(row => ManagerAccountHelper.ConstructBankModel(row)));
            }
            catch (Exception e)
            {
                LogError($"Метод FindBranchFromRbnk вернул ошибку: {e}");

                return string.Empty;
            }
        }

        public string GetModel()
        {
            // Serializes the account object itself, not the cached model. Before SaveContent it
            // shows the initial data; after SaveContent it shows the copied values.
            return JsonConvert.SerializeObject(managerBankAccount);
        }

        /// <summary>
        /// Копирует данные из ManagerAccount в ManagerBankAccount.
        /// </summary>
        /// <param name="mbAc"></param>
        /// <param name="mAc"></param>
        private static void Copy(ManagerBankAccount mbAc, Models.ManagerAccount mAc)
        {
            mbAc.AccountNumberAU = mAc.AccountNumberAU;

            BankInfo bi = null;
            // With no main bank, both bank names are cleared and bi stays null. With a main bank
            // but no branch, bi is the main bank. With both, bi is the branch.
            if (mAc.MainBank != null)
            {
                ManagerAccountHelper.FindOrCreateManagerBank(mAc.MainBank);
                mbAc.BankMainName = mAc.MainBank.Name;

                if (mAc.BranchBank != null)
                {
                    // The branch is looked up or created under its main bank. The main bank's
                    // ContactId must parse as a GUID, or the Guid constructor throws.
                    ManagerAccountHelper.FindOrCreateManagerBank(mAc.BranchBank, new Guid(mAc.MainBank.ContactId));
                    bi = mAc.BranchBank;
                    mbAc.BankBranchName = bi.Name;
                }
                else
                {
                    mbAc.BankBranchName = string.Empty;
                    bi = mAc.MainBank;
                }
            }
            else
            {
                mbAc.BankMainName = string.Empty;
                mbAc.BankBranchName = string.Empty;
            }

            // The contact id comes from the branch if there is one, otherwise from the main bank.
            // Only when there is no main bank does it come from the model's own BankContactId.
            mbAc.BankContactId = bi != null ? bi.ContactId : mAc.BankContactId;
            mbAc.BankBIK = mAc.BankBIK;
            mbAc.BankINN = mAc.BankINN;
            mbAc.BankCorrespondentAccount = mAc.BankCorrespondentAccount;
            mbAc.BankKPP = mAc.BankKPP;
            mbAc.BankOGRN = mAc.BankOGRN;
            mbAc.BankAddress = mAc.BankAddress;
        }
    }
}
