/*
 * Turns a manager's bank account between three forms: its JSON shape, a short display string, and
 * a ManagerAccount model filled in from contact records. It also finds or creates bank contact
 * rows, matched by BIK and name. ManagerBankAccount is the JSON shape, with camelCase property
 * names and empty-string defaults. ConstructManagerAccountModel copies the flat fields. When a
 * contact id is present, it also loads the bank contact and, if that contact points to a different
 * main bank, loads the main bank as well. FindOrCreateManagerBank writes the resulting contact id
 * back into the BankInfo it was given.
 */
using System;
using System.Linq;


using OBVEVO.Data;
using OBVEVO.Data.BO;
using BO = OBVEVO.Data.BO;
using OBVEVO.Model;
using OBVEVO.Domain;
using OBVEVO.Domain.Bank;
using gartaro.valvinia.rbnk;
using OBVEVO.Common;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System.Data;


namespace GARTARO.Data.CS.Managers.ManagerAccount.Models
{
    public static class ManagerAccountHelper
    {
        /// <summary>
        /// GetDisplayTextForManagerBankAccount picks one of these patterns according to which of
        /// the account number and bank name are non-blank.
        /// </summary>
        const string DisplayTextFullWithLinePattern = "р/с {0}, {1}";
        const string DisplayTextAccountNumber = "р/с {0}";
        const string DisplayTextBankName = "{0}";
        const string DisplayTextComplete = "кликните, чтобы указать";

        public static ManagerBankAccount GetManagerAccountFromJson(string json)
        {
            return JsonConvert.DeserializeObject<ManagerBankAccount>(json);
        }

        public static string GetDisplayTextForManagerBankAccount(string json)
        {
            // Blank input or "{}" returns the prompt text without deserialising. The catch below
            // also turns any parse error into that text, so this method does not throw.
            if (string.IsNullOrWhiteSpace(json) || json == "{}") return DisplayTextComplete;
            try
            {
                var ma = GetManagerAccountFromJson(json);
                if (ma == null) return DisplayTextComplete;

                var accountNumber = ma.AccountNumberAU;
                var mainBankName = ma.BankMainName;
                var branchBankName = ma.BankBranchName;
                // The branch name is preferred over the main bank name. For example, account "123"
                // with an empty branch name and main name "A" gives "р/с 123, A". With no bank
                // name at all, only "р/с 123" is returned.
                var bankName = !string.IsNullOrWhiteSpace(branchBankName) ? branchBankName : mainBankName;
                if (!string.IsNullOrWhiteSpace(accountNumber) && !string.IsNullOrWhiteSpace(bankName)) return string.Format(DisplayTextFullWithLinePattern, accountNumber, bankName);
                if (!string.IsNullOrWhiteSpace(accountNumber)) return string.Format(DisplayTextAccountNumber, accountNumber);
                if (!string.IsNullOrWhiteSpace(bankName)) return string.Format(DisplayTextBankName, bankName);
                return DisplayTextComplete;
            }
            catch
            {
                return DisplayTextComplete;
            }
        }
        /// <summary>
        /// An empty ContactFullName is filled in on the passed row itself, from shortname or else
        /// lastname. BIK is read from firstname and the correspondent account from middlename.
        /// These are the same columns that FindOrCreateManagerBank writes them to.
        /// </summary>
        public static BankInfo ConstructBankModel(ContactDS.ContactRow row)
        {
            if (string.IsNullOrEmpty(row.ContactFullName))
            {
                row.ContactFullName = string.IsNullOrEmpty(row.shortname) ? row.lastname : row.shortname;
            }

            return new BankInfo
            {
                ContactId = row.contact_id.ToString(),
                Name = row.ContactFullName,
                INN = row.inn,
                OGRN = row.ogrn,
                BIK = row.firstname,
                KPP = row.kpp,
                Address = StringUtils.Address(row.post_index, row.country, row.region1, row.city, row.a_address, false),
                Addressf = StringUtils.Address(row.post_index2, row.country2, row.region2, row.city2, row.a_address2, false),
                CorrespodentAccount = row.middlename,
                Director = row.director
            };
        }
        /// <summary>
        /// This extension maps the Кредитная_организация type. It copies its single Адрес into both
        /// address fields and leaves ContactId unset.
        /// </summary>
        public static BankInfo ConstructBankModel(this Кредитная_организация bank)
        {
            return new BankInfo
            {
                Name = bank.Наименование,
                INN = bank.ИНН,
                OGRN = bank.ОГРН,
                BIK = bank.БИК,
                KPP = bank.КПП,
                Address = bank.Адрес,
                Addressf = bank.Адрес,
                CorrespodentAccount = bank.Корреспондентский_счет,
                Director = bank.Руководитель
            };
        }
        /// <summary>
        /// account must not be null, since its fields are read at once.
        /// </summary>
        public static ManagerAccount ConstructManagerAccountModel(ManagerBankAccount account)
        {
            var result = new ManagerAccount()
            {
                BankContactId = account.BankContactId,
                BankMainName = account.BankMainName,
                BankBranchName = account.BankBranchName,
                BankBIK = account.BankBIK,
                BankCorrespondentAccount = account.BankCorrespondentAccount,
                AccountNumberAU = account.AccountNumberAU,
                BankINN = account.BankINN,
                BankKPP = account.BankKPP,
                BankOGRN = account.BankOGRN,
                BankAddress = account.BankAddress
            };

            // With no contact id, only the flat fields are copied, and MainBank and BranchBank
            // stay unset.
            if (String.IsNullOrEmpty(account.BankContactId)) return result;

            // new Guid throws a FormatException if BankContactId is not a GUID string.
            var contactBank = BO.ContactBO.GetById(new Guid(account.BankContactId)).Contact.FirstOrDefault();
            if (contactBank == null)
            {
                throw new ArgumentNullException("Контрагент-банк заданного счёта не найден!");
            }

            var branchBank = ConstructBankModel(contactBank);
            // A contact is treated as a branch only when main_bank_id is set and differs from its
            // own id. Otherwise it is its own main bank and BranchBank stays unset.
            if (!contactBank.Ismain_bank_idNull() && contactBank.contact_id != contactBank.main_bank_id)
            {
                result.BranchBank = branchBank;
                contactBank = BO.ContactBO.GetById(contactBank.main_bank_id).Contact.FirstOrDefault();
                if (contactBank == null)
                {
                    throw new ArgumentNullException("Контрагент-банк заданного счёта не найден!");
                }
                var mainBank = ConstructBankModel(contactBank);
                result.MainBank = mainBank;
            }
            else
            {
                result.MainBank = branchBank;
            }

            return result;
        }

        /// <summary>
        /// Among the contacts with the given BIK, the first row whose lastname matches bank.Name is
        /// reused. The match ignores case and surrounding spaces, so " Bank " matches "bank".
        /// bank.Name then takes the stored spelling. That row's main_bank_id is overwritten and
        /// saved, even if it already had a value.
        /// </summary>
        public static void FindOrCreateManagerBank(BankInfo bank, Guid? mainBankId = null)
        {
            var dataset = BO.ContactBO.GetByBIK(bank.BIK);
            foreach (ContactDS.ContactRow row in dataset.Contact)
            {
                if (row.lastname.ToLower().Trim() == bank.Name.ToLower().Trim())
                {
                    bank.Name = row.lastname;
                    bank.ContactId = row.contact_id.ToString();
                    if (mainBankId != null && mainBankId != Guid.Empty)
                    {
                        row.main_bank_id = mainBankId.Value;
                    }
                    else
                    {
                        row.main_bank_id = row.contact_id;
                    }
                    BO.ContactBO.Update(dataset);
                    return;
                }
            }
            // If no row matches, a new contact of the Bank type is added. BIK, name and
            // correspondent account go into firstname, lastname and middlename, which are the same
            // columns ConstructBankModel reads.
            var banktRow = dataset.Contact.NewContactRow();
            var rowContactId = Guid.NewGuid();
            banktRow.contact_id = rowContactId;
            banktRow.type_id = DBCommon.GetGuid(DBCommon.ContactType.Bank);
            banktRow.firstname = bank.BIK;
            banktRow.lastname = bank.Name;
            banktRow.middlename = bank.CorrespodentAccount;

            banktRow.inn = bank.INN;
            banktRow.kpp = bank.KPP;
            banktRow.ogrn = bank.OGRN;
            banktRow.director = bank.Director;

            // The same address string is parsed into both the first and the second address set.
            if (!String.IsNullOrEmpty(bank.Address))
            {
                banktRow.post_index = Parser.GetPostIndex(bank.Address);
                banktRow.region1 = Parser.GetRegion(bank.Address);
                banktRow.city = Parser.GetCity(bank.Address);
                banktRow.a_address = Parser.GetAddress(bank.Address);
                banktRow.post_index2 = Parser.GetPostIndex(bank.Address);
                banktRow.region2 = Parser.GetRegion(bank.Address);
                banktRow.city2 = Parser.GetCity(bank.Address);
                banktRow.a_address2 = Parser.GetAddress(bank.Address);
            }

            // With no main bank id, or Guid.Empty, the new row points to itself.
            // ConstructManagerAccountModel reads such a row as a main bank.
            if (mainBankId != null && mainBankId != Guid.Empty)
            {
                banktRow.main_bank_id = mainBankId.Value;
            }
            else
            {
                banktRow.main_bank_id = rowContactId;
            }
            dataset.Contact.AddContactRow(banktRow);
            // The id returned by Create is stored as a string on the caller's BankInfo.
            bank.ContactId = BO.ContactBO.Create(dataset, null).ToString();
        }
    }
    /// <summary>
    /// Every field starts as an empty string, so a property missing from the JSON reads as empty
    /// rather than null.
    /// </summary>
    public class ManagerBankAccount
    {
        private string _bankContactId = String.Empty;
        [JsonProperty(PropertyName = "bankContactId")]
        public string BankContactId { get => _bankContactId; set => _bankContactId = value; }
        private string _bankMainName = String.Empty;
        [JsonProperty(PropertyName = "bankMainName")]
        public string BankMainName { get => _bankMainName; set => _bankMainName = value; }
        private string _bankBranchName = String.Empty;
        [JsonProperty(PropertyName = "bankBranchName")]
        public string BankBranchName { get => _bankBranchName; set => _bankBranchName = value; }
        private string _bankBIK = String.Empty;
        [JsonProperty(PropertyName = "bankBIK")]
        public string BankBIK { get => _bankBIK; set => _bankBIK = value; }
        private string _bankCorrespondentAccount = String.Empty;
        [JsonProperty(PropertyName = "bankCorrespondentAccount")]
        public string BankCorrespondentAccount { get => _bankCorrespondentAccount; set => _bankCorrespondentAccount = value; }
        private string _accountNumberAU = String.Empty;
        [JsonProperty(PropertyName = "accountNumberAU")]
        public string AccountNumberAU { get => _accountNumberAU; set => _accountNumberAU = value; }
        private string _bankINN = String.Empty;
        [JsonProperty(PropertyName = "bankINN")]
        public string BankINN { get => _bankINN; set => _bankINN = value; }
        private string _bankKPP = String.Empty;
        [JsonProperty(PropertyName = "bankKPP")]
        public string BankKPP { get => _bankKPP; set => _bankKPP = value; }
        private string _bankOGRN = String.Empty;
        [JsonProperty(PropertyName = "bankOGRN")]
        public string BankOGRN { get => _bankOGRN; set => _bankOGRN = value; }
        private string _bankAddress = String.Empty;
        [JsonProperty(PropertyName = "bankAddress")]
        public string BankAddress { get => _bankAddress; set => _bankAddress = value; }
    }
}
