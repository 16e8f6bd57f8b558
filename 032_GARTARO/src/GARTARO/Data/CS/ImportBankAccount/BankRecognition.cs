/*
 * Fills in the main bank and branch of imported debtor accounts, working on groups of accounts
 * that share a main-bank name. For each name it first looks for a matching bank contact in the
 * local store. Names with no local match are sent to the rbnk service client in a single request
 * that covers every name. Banks recognized by the service go through
 * DebtorAccountHelper.FindOrCreateDebtorBank before they are assigned. Groups that stay unresolved
 * keep the MainBank they came in with.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using gartaro.valvinia.rbnk;
using GARTARO.Data.CS.Debtor.Model;
using GARTARO.Data.CS.ImportBankAccount.Model.Serialization;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.Bank;

namespace GARTARO.Data.CS.ImportBankAccount
{
    public class BankRecognition
    {
        private readonly Client _rbnkClient;
        private readonly ILog _log = LogManager.GetLogger(typeof(BankRecognition));

        public BankRecognition(string rbnkUrl)
        {
            _rbnkClient = new Client(rbnkUrl);
        }

        private ContactDS FindBankByName(string bankName)
        {
            return ContactBO.FindBankByString(bankName, true);
        }

        public void RecognizeAndFillBanks(IEnumerable<ImportedDebtorAccount> debtorAccounts)
        {
            // GroupBy is deferred, so this sequence is enumerated again by the Select in the
            // service call. That call therefore requests every group's name, including names
            // already matched locally.
            var groupsByBankNames = debtorAccounts.GroupBy(g => g.MainBank.Name);

            // Stays null until the first name with no local match. If the service call throws, it
            // stays null and the call is retried for the next unmatched group.
            Dictionary<string, Кредитная_организация_с_филиалом> responce = null;
            foreach (var nameGroup in groupsByBankNames)
            {
                BankInfo mainBankModel = null;
                BankInfo branchBankModel = null;
                // Only the first matching contact is used.
                var matchedInDb = FindBankByName(nameGroup.Key).Contact.FirstOrDefault();
                if (matchedInDb != null)
                {
                    // A contact with no main bank, or one that points to itself, counts as a main
                    // bank. Any other contact is a branch, and its parent is loaded by id.
                    if (matchedInDb.Ismain_bank_idNull() || matchedInDb.main_bank_id == matchedInDb.contact_id)
                    {
                        mainBankModel = DebtorAccountHelper.ConstructBankModel(matchedInDb);
                    }
                    else
                    {
                        branchBankModel = DebtorAccountHelper.ConstructBankModel(matchedInDb);
                        var mainBank = ContactBO.GetById(matchedInDb.main_bank_id).Contact.FirstOrDefault();
                        // If the parent is missing, mainBankModel stays null and the whole group,
                        // including the branch model just built, is left unchanged.
                        if (mainBank != null)
                        {
                            mainBankModel = DebtorAccountHelper.ConstructBankModel(mainBank);
                        }
                    }
                }
                else
                {
                    if (responce == null)
                    {
                        try
                        {
                            responce = _rbnkClient.Найти_банки_по_наименованиям(groupsByBankNames.Select(g => g.Key).ToArray());
                        }
                        catch (Exception e)
                        {
                            _log.Error("Необработанная ошибка при сопоставлении названий банков со стороны сервера rbnk", e);
                        }
                    }

                    // Comparing with true also covers a null response after a failed call.
                    if (responce?.ContainsKey(nameGroup.Key) == true)
                    {
                        var recognizedBank = responce[nameGroup.Key];
                        // The cast takes the head-office requisites, even when the response also
                        // carries a branch.
                        mainBankModel = CreateBankModel((Кредитная_организация)recognizedBank);
                        // Without a name or BIK the response is only logged, and the group keeps
                        // its unrecognized bank.
                        if (string.IsNullOrEmpty(mainBankModel.Name) || string.IsNullOrEmpty(mainBankModel.BIK))
                        {
                            _log.DebugFormat("Невалидный ответ от rbnkUrl. Поисковой запрос: \"{0}\". Ответ: {1}", nameGroup.Key, JsonConvert.SerializeObject(recognizedBank));
                            continue;
                        }

                        DebtorAccountHelper.FindOrCreateDebtorBank(mainBankModel);
                        if (IsValidBranch(recognizedBank.Филиал))
                        {
                            branchBankModel = CreateBranchBankModel(recognizedBank);
                            // CreateBankModel does not set ContactId, so building this Guid
                            // depends on FindOrCreateDebtorBank having filled it for the main
                            // bank.
                            DebtorAccountHelper.FindOrCreateDebtorBank(branchBankModel, new Guid?(new Guid(mainBankModel.ContactId)));
                        }
                    }
                }

                // A null model means the name was not resolved. Those accounts are left for
                // validation to flag as BankNotFound.
                if (mainBankModel != null)
                {
                    foreach (var account in nameGroup)
                    {
                        account.MainBank = mainBankModel;
                        account.BranchBank = branchBankModel;
                    }
                }
            }
        }

        /// <summary>
        /// A branch counts only if it exists and has a BIK.
        /// </summary>
        private bool IsValidBranch(Филиал_кредитной_организации branch)
        {
            return branch != null && ((Базовые_реквизиты_кредитной_организации)branch).БИК != null;
        }

        /// <summary>
        /// Starts from the head-office model, so Director, INN and OGRN stay the parent's. Address,
        /// BIK, correspondent account, KPP and name are replaced with the branch's values.
        /// </summary>
        private BankInfo CreateBranchBankModel(Кредитная_организация_с_филиалом bank)
        {
            var bankInfo = CreateBankModel((Кредитная_организация)bank);
            bankInfo.Address = bank.Филиал.Адрес;
            bankInfo.Addressf = bank.Филиал.Адрес;
            bankInfo.BIK = bank.Филиал.БИК;
            bankInfo.CorrespodentAccount = bank.Филиал.Корреспондентский_счет;
            bankInfo.KPP = bank.Филиал.КПП;
            bankInfo.Name = bank.Филиал.Наименование;
            return bankInfo;
        }

        /// <summary>
        /// Both address fields get the same value, and ContactId is left unset.
        /// </summary>
        private BankInfo CreateBankModel(Кредитная_организация bank)
        {
            return new BankInfo
            {
                Address = bank.Адрес,
                Addressf = bank.Адрес,
                BIK = bank.БИК,
                CorrespodentAccount = bank.Корреспондентский_счет,
                Director = bank.Руководитель,
                INN = bank.ИНН,
                KPP = bank.КПП,
                Name = bank.Наименование,
                OGRN = bank.ОГРН
            };
        }
    }
}
