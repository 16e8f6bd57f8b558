/*
 * Converts debtor bank-account data between view models (DebtorBankAccount, DebtorAccount,
 * BankInfo, PaymentReceiver) and the typed DataSet rows of the deptor-account and contact tables,
 * and finds or creates bank contacts through ContactBO. A bank is a contact row whose firstname
 * holds the BIK and whose middlename holds the correspondent account. When main_bank_id points to
 * the row itself, the bank is a main bank; when it points to another row, it is a branch. Account
 * status travels as Russian text ("Открыт" open, "Закрыт" closed, "Заблокирован" blocked) in
 * models and as is_close/is_blocked flags in rows, and one model field carries either the closing
 * or the blocking date. The row-filling methods parse the bank contact id as a Guid, so the
 * find-or-create methods must have set it first.
 */
using GARTARO.Data.CS.Debtor.Model.Serialization;
using GARTARO.Domain.Debtor.BankAccount;
using OBVEVO.Domain.Debtor.ReceivingPayments;
using gartaro.valvinia.rbnk;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.Bank;
using System;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.Data.CS.Debtor.Model
{
    public static class DebtorAccountHelper
    {
        /// <summary>
        /// Copies the model onto the row and also writes the status flags back into the model. A
        /// status other than the three known texts leaves both flags unchanged on the row and on
        /// the model. BankContactId must be a Guid string, as FindOrCreateNewBankContact sets it.
        /// </summary>
        public static void FillDebtorRow(DebtorBankAccount debtorAccount, DeptorAccountDS.DeptorAccountRow row, Guid debtor_id)
        {
            row.deptor_id = debtor_id;
            row.account_contact_id = new Guid(debtorAccount.BankContactId);
            row.bank_fullname = debtorAccount.BankName;
            row.account = debtorAccount.BankAccountNumber;
            row.account_form = debtorAccount.BankAccountType;
            
            switch (debtorAccount.BankAccountStatus)
            {
                case "Закрыт":
                    row.is_close = true;
                    row.is_blocked = false;
                    debtorAccount.IsBankAccountClosed = true;
                    debtorAccount.IsBankAccountBlocked = false;
                    break;
                case "Заблокирован":
                    row.is_close = false;
                    row.is_blocked = true;
                    debtorAccount.IsBankAccountClosed = false;
                    debtorAccount.IsBankAccountBlocked = true;
                    break;
                case "Открыт":
                    row.is_close = false;
                    row.is_blocked = false;
                    debtorAccount.IsBankAccountClosed = false;
                    debtorAccount.IsBankAccountBlocked = false;
                    break;
            }

            // Dates are parsed from the model's strings, and an empty string becomes a DB null.
            if (!string.IsNullOrEmpty(debtorAccount.BankAccountDateOpen))
            {
                row.open_date = StringUtils.GetDateFromString(debtorAccount.BankAccountDateOpen);
            }
            else
            {
                row.Setopen_dateNull();
            }

            // A close date is kept only for a closed account. A blocked account reads its blocking
            // date from the same BankAccountDateClose field, which is how GetDebtorBankAccount
            // writes it back. For example, a blocked account with a non-empty date gets
            // blocked_date set and close_date null.
            if (row.is_close && !string.IsNullOrEmpty(debtorAccount.BankAccountDateClose))
            {
                row.close_date = StringUtils.GetDateFromString(debtorAccount.BankAccountDateClose);
            }
            else
            {
                row.Setclose_dateNull();
            }

            if (row.is_blocked && !string.IsNullOrEmpty(debtorAccount.BankAccountDateClose))
            {
                row.blocked_date = StringUtils.GetDateFromString(debtorAccount.BankAccountDateClose);
            }
            else
            {
                row.Setblocked_dateNull();
            }

            // Int64.Parse throws on an empty or non-numeric purpose. The account is active only
            // for purpose 1, so "1" gives true and "2" gives false.
            row.account_type = Int64.Parse(debtorAccount.BankAccountPurpose);
            row.is_active = row.account_type == 1 ? true : false;
            row.account_note = debtorAccount.Notes;           
        }

        /// <summary>
        /// Looks up contacts by INN and OGRN and reuses the first one whose lastname equals
        /// BankName exactly, with a case-sensitive compare. Otherwise it adds a new bank contact
        /// row to the same dataset and stores the id that ContactBO.Create returns in
        /// BankContactId.
        /// </summary>
        public static void FindOrCreateNewBankContact(DebtorBankAccount debtorAccount)
        {
            var contactDS = ContactBO.ExistsByINNOGRN(debtorAccount.Inn, debtorAccount.Ogrn);
          

            foreach (var contactRow in contactDS.Contact)
            {
                if (contactRow.lastname == debtorAccount.BankName)
                {
                    debtorAccount.BankContactId = contactRow.contact_id.ToString();
                    return;
                }
            }

            ContactDS.ContactRow newContact = contactDS.Contact.NewContactRow();

            newContact.contact_id = Guid.NewGuid();
            newContact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Bank);
            // The BIK goes into firstname and the correspondent account into middlename, the
            // layout ConstructBankModel reads back.
            newContact.firstname = debtorAccount.Bik;
            newContact.lastname = debtorAccount.BankName;
            newContact.middlename = debtorAccount.Korrschet;
            newContact.phone = debtorAccount.Phone;
            newContact.inn = debtorAccount.Inn;
            newContact.kpp = debtorAccount.Kpp;
            newContact.ogrn = debtorAccount.Ogrn;
            newContact.director = debtorAccount.Director;

            // Both address sets are filled from the same parts of the single Address string.
            newContact.post_index = Parser.GetPostIndex(debtorAccount.Address);
            newContact.region1 = Parser.GetRegion(debtorAccount.Address);
            newContact.city = Parser.GetCity(debtorAccount.Address);
            newContact.a_address = Parser.GetAddress(debtorAccount.Address); ;

            newContact.post_index2 = Parser.GetPostIndex(debtorAccount.Address);
            newContact.region2 = Parser.GetRegion(debtorAccount.Address);
            newContact.city2 = Parser.GetCity(debtorAccount.Address);
            newContact.a_address2 = Parser.GetAddress(debtorAccount.Address); ;

            contactDS.Contact.AddContactRow(newContact);

            debtorAccount.BankContactId = ContactBO.Create(contactDS, null).ToString();
        }

        /// <summary>
        /// Keyed by BIK, with a trimmed, case-insensitive name match. On a match, bank.Name takes
        /// the stored spelling, and the row's main_bank_id is rewritten and saved on every call,
        /// even when it does not change.
        /// </summary>
        public static void FindOrCreateDebtorBank(BankInfo bank, Guid? mainBankId = null)
        {
            var contactDS = ContactBO.GetByBIK(bank.BIK);

            foreach (var contactRow in contactDS.Contact)
            {
                if (contactRow.lastname.ToLower().Trim() == bank.Name.ToLower().Trim())
                {
                    bank.Name = contactRow.lastname;
                    bank.ContactId = contactRow.contact_id.ToString();
                    // A null or empty mainBankId makes the bank its own main bank.
                    // ConstructDebtorAccountModel reads that self-reference as "not a branch".
                    if (mainBankId != null && mainBankId != Guid.Empty)
                    {
                        contactRow.main_bank_id = mainBankId.Value;
                        ContactBO.Update(contactDS);
                    }
                    else
                    {
                        contactRow.main_bank_id = contactRow.contact_id;
                        ContactBO.Update(contactDS);
                    }
                    return;
                }
            }

            ContactDS.ContactRow newContact = contactDS.Contact.NewContactRow();

            Guid bankContactId = Guid.NewGuid();

            newContact.contact_id = bankContactId;
            newContact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Bank);
            newContact.firstname = bank.BIK;
            newContact.lastname = bank.Name;
            newContact.middlename = bank.CorrespodentAccount;

            newContact.inn = bank.INN;
            newContact.kpp = bank.KPP;
            newContact.ogrn = bank.OGRN;
            newContact.director = bank.Director;

            // Without an address, the address columns of the new contact are left unset.
            if (!string.IsNullOrEmpty(bank.Address))
            {
                newContact.post_index = Parser.GetPostIndex(bank.Address);
                newContact.region1 = Parser.GetRegion(bank.Address);
                newContact.city = Parser.GetCity(bank.Address);
                newContact.a_address = Parser.GetAddress(bank.Address);

                newContact.post_index2 = Parser.GetPostIndex(bank.Address);
                newContact.region2 = Parser.GetRegion(bank.Address);
                newContact.city2 = Parser.GetCity(bank.Address);
                newContact.a_address2 = Parser.GetAddress(bank.Address);
            }

            if (mainBankId != null && mainBankId != Guid.Empty)
            {
                newContact.main_bank_id = mainBankId.Value;
            }
            else
                newContact.main_bank_id = bankContactId;

            contactDS.Contact.AddContactRow(newContact);

            bank.ContactId = ContactBO.Create(contactDS, null).ToString();
        }

        /// <summary>
        /// Reverse of FillDebtorRow. Dates are formatted as dd.MM.yyyy, a null purpose becomes "0",
        /// and a null note becomes an empty string.
        /// </summary>
        public static DebtorBankAccount GetDebtorBankAccount(DeptorAccountDS.DeptorAccountRow row)
        {
            DebtorBankAccount account = new DebtorBankAccount();

            account.DebtorBankAccountId = row.Isdeptor_account_idNull() ? String.Empty : row.deptor_account_id.ToString();
            account.BankContactId = row.Isaccount_contact_idNull() ? String.Empty : row.account_contact_id.ToString();
            account.BankName = row.bank_fullname;
            account.BankAccountNumber = row.account;
            account.BankAccountType = row.account_form;
            account.IsBankAccountClosed = row.is_close;
            account.BankAccountDateOpen = row.Isopen_dateNull() ? "" : row.open_date.ToString("dd.MM.yyyy");
            account.BankAccountPurpose = row.Isaccount_typeNull() ? "0" : row.account_type.ToString();
            account.Notes = row.Isaccount_noteNull() ? "" : row.account_note;

            // Blocked is checked after closed, so a row with both flags set reads as
            // "Заблокирован", with blocked_date in BankAccountDateClose. An open account leaves
            // BankAccountDateClose unset.
            string status = "Открыт";
            if (row.is_close)
            {
                status = "Закрыт";
                account.BankAccountDateClose = row.Isclose_dateNull() ? "" : row.close_date.ToString("dd.MM.yyyy");
            }
            if (row.is_blocked)
            {
                status = "Заблокирован";
                account.BankAccountDateClose = row.Isblocked_dateNull() ? "" : row.blocked_date.ToString("dd.MM.yyyy");
            }
            account.BankAccountStatus = status;


            return account;
        }

        /// <summary>
        /// An empty ContactFullName is filled on the row itself with shortname, or with lastname
        /// when shortname is empty, so the change stays on the passed row.
        /// </summary>
        public static BankInfo ConstructBankModel(ContactDS.ContactRow row)
        {
            if (string.IsNullOrEmpty(row.ContactFullName))
            {
                row.ContactFullName = string.IsNullOrEmpty(row.shortname) ? row.lastname :  row.shortname;
            }
            return new BankInfo()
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
        /// Extension that maps a Кредитная_организация object. ContactId stays unset, and Address
        /// and Addressf get the same text.
        /// </summary>
        public static BankInfo ConstructBankModel(this Кредитная_организация bank)
        {
            return new BankInfo()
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
        /// Copies the plain account fields, then resolves the bank contact into MainBank and, for a
        /// branch, BranchBank.
        /// </summary>
        public static DebtorAccount ConstructDebtorAccountModel(DebtorBankAccount account)
        {
            DebtorAccount debtorAccount = new DebtorAccount()
            {
                DebtorBankAccountId = account.DebtorBankAccountId,
                BankAccountNumber = account.BankAccountNumber,
                BankAccountType = account.BankAccountType,
                BankAccountDateOpen = account.BankAccountDateOpen,
                BankAccountDateClose = account.BankAccountDateClose,
                IsBankAccountClosed = account.IsBankAccountClosed,
                BankAccountPurpose = account.BankAccountPurpose,
                BankAccountStatus = account.BankAccountStatus,
                Notes = account.Notes
                
            };

            // Without a bank contact id, the result has neither MainBank nor BranchBank.
            if (string.IsNullOrEmpty(account.BankContactId))
            {
                return debtorAccount;
            }

            ContactDS.ContactRow bankRow = ContactBO.GetById(new Guid(account.BankContactId) ).Contact.FirstOrDefault();
            if (bankRow == null)
            {
                throw new ArgumentNullException("Контрагент-банк заданного счёта не найден!");
            }
            var bankModel = ConstructBankModel(bankRow);
            
            // A main_bank_id that differs from the row's own id means the account's bank is a
            // branch. That bank becomes BranchBank, and the referenced row is loaded as MainBank.
            // A null main_bank_id or a self-reference means the bank is itself the main one.
            if (!bankRow.Ismain_bank_idNull() && bankRow.contact_id != bankRow.main_bank_id)
            {
                debtorAccount.BranchBank = bankModel;

                //ищем основной банк
                bankRow = ContactBO.GetById(bankRow.main_bank_id).Contact.FirstOrDefault();
                if (bankRow == null)
                {
                    throw new ArgumentNullException("Контрагент-банк заданного счёта не найден!");
                }
                var mainBankModel = ConstructBankModel(bankRow);

                debtorAccount.MainBank = mainBankModel;
            }
            else
            {
                debtorAccount.MainBank = bankModel;
            }

            return debtorAccount;
        }

        /// <summary>
        /// Inverse of ConstructDebtorAccountModel. It returns the row so calls can be chained.
        /// </summary>
        public static DeptorAccountDS.DeptorAccountRow FillByDebtorAccount(this DeptorAccountDS.DeptorAccountRow row, DebtorAccount account, Guid debtorId)
        {
            row.deptor_id = debtorId;
            

            // The branch is preferred, so account_contact_id points to the most specific bank.
            // ConstructDebtorAccountModel later resolves that id back into branch plus main.
            BankInfo bank = null;
            if (account.BranchBank != null && !string.IsNullOrEmpty(account.BranchBank.ContactId))
            {
                bank = account.BranchBank;
            }
            else if (account.MainBank != null && !string.IsNullOrEmpty(account.MainBank.ContactId))
            {
                bank = account.MainBank;
            }
            row.account_contact_id = new Guid(bank.ContactId);
            row.bank_fullname = bank.Name;
            row.account = account.BankAccountNumber;
            row.account_form = account.BankAccountType;

            // Status is compared case-insensitively. Any other text, including "Открыт", clears
            // both flags and both dates.
            string status = account.BankAccountStatus.ToLower();

            if (status == "Закрыт".ToLower())
            {
                row.is_close = true;
                row.is_blocked = false;
                row.close_date = StringUtils.GetDateFromString(account.BankAccountDateClose);
            }
            else if (status == "Заблокирован".ToLower())
            {
                row.is_close = false;
                row.is_blocked = true;
                if (!string.IsNullOrEmpty(account.BankAccountDateClose))
                {
                    row.blocked_date = StringUtils.GetDateFromString(account.BankAccountDateClose);
                }
                else
                {
                    row.Setblocked_dateNull();
                }
            }
            else
            {
                row.is_close = false;
                row.is_blocked = false;
                row.Setblocked_dateNull();
                row.Setclose_dateNull();
            }

            if (!string.IsNullOrEmpty(account.BankAccountDateOpen))
            {
                row.open_date = StringUtils.GetDateFromString(account.BankAccountDateOpen);
            }
            else
            {
                row.Setopen_dateNull();
            }

            // These checks run after the status branch and decide the final dates. close_date
            // survives only for a closed account with a non-empty date, so the value set in the
            // closed branch is recomputed here.
            if (row.is_close && !string.IsNullOrEmpty(account.BankAccountDateClose))
            {
                row.close_date = StringUtils.GetDateFromString(account.BankAccountDateClose);
            }
            else
            {
                row.Setclose_dateNull();
            }

            if (row.is_blocked && !string.IsNullOrEmpty(account.BankAccountDateClose))
            {
                row.blocked_date = StringUtils.GetDateFromString(account.BankAccountDateClose);
            }
            else
            {
                row.Setblocked_dateNull();
            }

            // Same purpose rule as FillDebtorRow: the parse throws on non-numeric text, and only 1
            // marks the account active.
            row.account_type = Int64.Parse(account.BankAccountPurpose);
            row.is_active = row.account_type == 1 ? true : false;
            row.account_note = account.Notes;
            return row;
        }

        /// <summary>
        /// Creates one row per account through DeptorAccountBO, fills it, then adds it to the
        /// table. An empty sequence adds nothing.
        /// </summary>
        public static void FillByDebtorAccounts(this DeptorAccountDS ds, IEnumerable<DebtorAccount> debtorAccounts, Guid debtorId)
        {
            foreach (var account in debtorAccounts)
            {
                var app_row = DeptorAccountBO.NewDeptorAccountRow(ds);
                FillByDebtorAccount(app_row, account, debtorId);
                ds.DeptorAccount.AddDeptorAccountRow(app_row);
            }
        }

        /// <summary>
        /// Name joins lastname, firstname and middlename with single spaces, so "A", "B" and "C"
        /// give "A B C".
        /// </summary>
        public static PaymentReceiver ConstructPaymentReceiver(this ContactDS.ContactRow contactRow)
        {
            PaymentReceiver receiver = new PaymentReceiver();
            receiver.Id = contactRow.contact_id.ToString();
            receiver.Name = contactRow.lastname + " " + contactRow.firstname + " " + contactRow.middlename;
            receiver.BIK = contactRow.bank_bik;
            receiver.INN = contactRow.inn;
            receiver.OGRN = contactRow.ogrn;
            receiver.Address = StringUtils.GetFullAddress(contactRow.post_index, contactRow.region1, contactRow.city, contactRow.a_address);
            receiver.AccountNumber = contactRow.bank_schet;
            // MainBank gets the linked bank contact id, or null when the column is null.
            // BranchBank carries only a name.
            receiver.MainBank = new BankInfo()
            {
                ContactId = contactRow.Isaccount_contact_idNull() ? null : contactRow.account_contact_id.ToString(),
                Name = contactRow.bank_name
            };
            receiver.BranchBank = new BankInfo()
            {
                Name = contactRow.bank_branch_name
            };
            return receiver;
        }

        /// <summary>
        /// When living_wage_account_group and transfer_living_wage_kind are both 1 and
        /// living_wage_requisites is non-empty, the stored JSON supplies the receiver, bank details
        /// included. Otherwise the receiver starts empty. In both cases name, INN, OGRN and address
        /// come from the debtor row and overwrite any values from the JSON.
        /// </summary>
        public static PaymentReceiver ConstructPaymentReceiver(this DeptorDS.DeptorRow debtorRow)
        {
            PaymentReceiver receiver = (debtorRow.living_wage_account_group == 1 && debtorRow.transfer_living_wage_kind == 1
                && !string.IsNullOrEmpty(debtorRow.living_wage_requisites))
                            ? JsonConvert.DeserializeObject<PaymentReceiver>(debtorRow.living_wage_requisites)
                            : new PaymentReceiver();
            receiver.Name = debtorRow.fullname;
            receiver.INN = debtorRow.inn;
            receiver.OGRN = debtorRow.ogrn;
            receiver.Address = StringUtils.GetFullAddress(debtorRow.post_index, debtorRow.region1, debtorRow.city, debtorRow.a_address);

            return receiver;
        }
    }
}
