/*
 * Converts a debtor's bank accounts and bank contacts between database rows
 * (AccountSet.AccountEntry, BankContactCollection.ContactRow, DebtorTable.DebtorRow), the
 * DebtorBankAccount model and the DebtorBankAccountJS client object. It also finds or creates the
 * bank contact row that an account points to. Status strings from StringTable set the IsClosed and
 * IsBlocked flags and decide which dates are kept; the single text field BankAccountDateClose
 * carries the close date for closed accounts and the block date for blocked ones. LinkBankContact
 * and LinkBankInfo write the found or inserted contact id back into their argument, where the
 * mapping methods later parse it as BankContactId. ToAccountRecord follows a contact's
 * MainContactId to a second contact when the two differ.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GARTARO.Domain.Debtor.BankAccount;
using OBVEVO.Domain.Bank;
using OBVEVO.Domain.Debtor.ReceivingPayments;
using Newtonsoft.Json;
using AmaCore;
using DataAccess;
using CreditorRegistry;
using App.Data4;
using App.Resources;
using Addresses;
using DataSync;

namespace App.Shared
{
    /// <summary>
    /// Банк
    /// </summary>
    public static class BankAccountMapper
    {
        /// <summary>
        /// Конвертация из Банковского счета на выдачу выплат в объект для хранения в БД
        /// </summary>
        /// <param name="item"></param>
        /// <param name="bankEntity"></param>
        /// <param name="debtorGuid"></param>
        public static void FillBankAccountEntity(DebtorBankAccount item, AccountSet.AccountEntry bankEntity, Guid debtorGuid)
        {
            // Both objects are written: the entity gets the stored values, and item gets its
            // closed and blocked flags re-derived from the status, so the caller's model matches
            // the row.
            bankEntity.DebtorId = debtorGuid;
            // new Guid throws if BankContactId is null or not in GUID form, so the id has to be
            // filled first, for example by LinkBankContact.
            bankEntity.BankContactId = new Guid(item.BankContactId);
            bankEntity.BankName = item.BankName;
            bankEntity.AccountNumber = item.BankAccountNumber;
            bankEntity.AccountType = item.BankAccountType;
            // The status is compared case-sensitively. If it matches none of the three texts, both
            // objects keep whatever closed and blocked flags they already had.
            if (item.BankAccountStatus == StringTable.StatusClosed())
            {
                bankEntity.IsClosed = true;
                bankEntity.IsBlocked = false;
                item.IsBankAccountClosed = true;
                item.IsBankAccountBlocked = false;
            }
            else if (item.BankAccountStatus == StringTable.StatusBlocked())
            {
                bankEntity.IsClosed = false;
                bankEntity.IsBlocked = true;
                item.IsBankAccountClosed = false;
                item.IsBankAccountBlocked = true;
            }
            else if (item.BankAccountStatus == StringTable.StatusOpened())
            {
                bankEntity.IsClosed = false;
                bankEntity.IsBlocked = false;
                item.IsBankAccountClosed = false;
                item.IsBankAccountBlocked = false;
            }

            // An empty or null open date clears the stored column instead of leaving an old value.
            if (!string.IsNullOrEmpty(item.BankAccountDateOpen))
            {
                bankEntity.DateOpen = TextUtils.ParseExactDate(item.BankAccountDateOpen);
            }
            else
            {
                bankEntity.SetDateOpenNull();
            }

            // A close date is stored only for a closed account. For any other status DateClose is
            // nulled, even if text is present.
            if (bankEntity.IsClosed && !string.IsNullOrEmpty(item.BankAccountDateClose))
            {
                bankEntity.DateClose = TextUtils.ParseExactDate(item.BankAccountDateClose);                
            }
            else
            {
                bankEntity.SetDateCloseNull();
            }

            // The same BankAccountDateClose text becomes DateBlocked for a blocked account. For
            // example, status blocked with a date gives DateBlocked set and DateClose null.
            if (bankEntity.IsBlocked && !string.IsNullOrEmpty(item.BankAccountDateClose))
            {
                bankEntity.DateBlocked = TextUtils.ParseExactDate(item.BankAccountDateClose);
            }
            else
            {
                bankEntity.SetDateBlockedNull();
            }

            // long.Parse throws on null, empty or non-numeric text. Purpose 1 marks the main
            // account: "1" gives IsMain true, while "2" gives false.
            bankEntity.Purpose = long.Parse(item.BankAccountPurpose);

            bankEntity.IsMain = bankEntity.Purpose == 1;

            bankEntity.Notes = item.Notes;
        }

        /// <summary>
        /// Looks up bank contacts with Inn and Ogrn and reuses the first one with exactly the same
        /// name. Otherwise it inserts a new bank-kind contact and stores its id in
        /// bankInfo.BankContactId.
        /// </summary>
        public static void LinkBankContact(DebtorBankAccount bankInfo)
        {
            BankContactCollection result = AddressRepository.FindByNameAndCity(bankInfo.Inn, bankInfo.Ogrn);
            foreach (var contact in result.Contacts)
            {
                // The name match is exact and case-sensitive. On a hit nothing is written to the
                // repository.
                if (contact.Name == bankInfo.BankName)
                {
                    bankInfo.BankContactId = contact.Id.ToString();
                    return;
                }
            }

            // The row is created from the loaded collection's own table so it has that table's
            // columns. The whole collection is then passed to InsertAddresses.
            BankContactCollection.ContactRow contact1 = result.Contacts.NewContactRow();
            contact1.Id = Guid.NewGuid();
            contact1.KindId = RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Bank);
            contact1.Bik = bankInfo.Bik;
            contact1.Name = bankInfo.BankName;            
            contact1.CorrespondentAccount = bankInfo.Korrschet;
            contact1.Phone = bankInfo.Phone;
            contact1.Inn = bankInfo.Inn;
            contact1.Kpp = bankInfo.Kpp;
            contact1.Ogrn = bankInfo.Ogrn;
            contact1.Director = bankInfo.Director;

            // Legal and actual address parts both come from the single Address string. There is no
            // empty-address check here, unlike LinkBankInfo.
            contact1.LegalRegion = AddressSplitter.GetRegion(bankInfo.Address);
            contact1.LegalCity = AddressSplitter.GetCity(bankInfo.Address);
            contact1.LegalStreet = AddressSplitter.GetStreet(bankInfo.Address);
            contact1.LegalBuilding = AddressSplitter.GetBuilding(bankInfo.Address);

            contact1.ActualRegion = AddressSplitter.GetRegion(bankInfo.Address);
            contact1.ActualCity = AddressSplitter.GetCity(bankInfo.Address);
            contact1.ActualStreet = AddressSplitter.GetStreet(bankInfo.Address);
            contact1.ActualBuilding = AddressSplitter.GetBuilding(bankInfo.Address);
            
            result.Contacts.AddContactRow(contact1);
            // The returned id is kept as a string, the form FillBankAccountEntity parses back into
            // a Guid.
            bankInfo.BankContactId = AddressRepository.InsertAddresses(result, null).ToString();

        }

        /// <summary>
        /// Добавление в БД если его нет, обновление если есть
        /// </summary>
        /// <param name="bankInfo"></param>
        /// <param name="mainContactId"></param>
        public static void LinkBankInfo(BankInfo bankInfo, Guid? mainContactId = null)
        {
            // Contacts are loaded by BIK. Among them, the one whose name matches is reused and
            // updated; if none matches, a new row is inserted.
            BankContactCollection result = AddressRepository.LoadByAddressId(bankInfo.BIK);
            foreach (var contact in result.Contacts)
            {
                // Case and surrounding spaces are ignored, so " Bank " matches "BANK". A null Name
                // on either side throws NullReferenceException.
                if (contact.Name.ToLower().Trim() == bankInfo.Name.ToLower().Trim())
                {
                    // The caller's name is replaced by the stored spelling, so later mappings use
                    // the repository's form.
                    bankInfo.Name = contact.Name;
                    bankInfo.ContactId = contact.Id.ToString();
                    // Guid.Empty is treated like null. Only a real id redirects this contact to
                    // another main contact.
                    if (mainContactId != null && mainContactId != Guid.Empty)
                    {
                        contact.MainContactId = mainContactId.Value;
                        AddressRepository.UpdateRow(result, null, Guid.Empty, null);
                        return;
                    }
                    // A contact that points at itself is read by ToAccountRecord as having no
                    // newer requisites.
                    contact.MainContactId = contact.Id;
                    AddressRepository.UpdateRow(result, null, Guid.Empty, null);
                    return;
                }
            }

            BankContactCollection.ContactRow contact1 = result.Contacts.NewContactRow();
            contact1.Id = Guid.NewGuid();
            contact1.KindId = RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Bank);
            contact1.Bik = bankInfo.BIK;
            contact1.Name = bankInfo.Name;            
            contact1.CorrespondentAccount = bankInfo.CorrespodentAccount;
            contact1.Inn = bankInfo.INN;
            contact1.Kpp = bankInfo.KPP;
            contact1.Ogrn = bankInfo.OGRN;
            contact1.Director = bankInfo.Director;

            // Address parts are filled only for a non-empty address; otherwise those columns keep
            // the new row's defaults.
            if (!string.IsNullOrEmpty(bankInfo.Address))
            {
                contact1.LegalRegion = AddressSplitter.GetRegion(bankInfo.Address);
                contact1.LegalCity = AddressSplitter.GetCity(bankInfo.Address);
                contact1.LegalStreet = AddressSplitter.GetStreet(bankInfo.Address);
                contact1.LegalBuilding = AddressSplitter.GetBuilding(bankInfo.Address);

                contact1.ActualRegion = AddressSplitter.GetRegion(bankInfo.Address);
                contact1.ActualCity = AddressSplitter.GetCity(bankInfo.Address);
                contact1.ActualStreet = AddressSplitter.GetStreet(bankInfo.Address);
                contact1.ActualBuilding = AddressSplitter.GetBuilding(bankInfo.Address);
            }

            // The same main-contact rule applies as for a matched row. With no id supplied, the
            // new contact becomes its own main contact.
            if (mainContactId != null && mainContactId != Guid.Empty)
            {
                contact1.MainContactId = mainContactId.Value;
            }
            else
            {
                contact1.MainContactId = contact1.Id;
            }
            
            result.Contacts.AddContactRow(contact1);
            bankInfo.ContactId = AddressRepository.InsertAddresses(result, null).ToString();

        }

        /// <summary>
        /// Turns a stored account row back into the DebtorBankAccount model. Null columns become
        /// empty strings or StringTable texts instead of throwing on access.
        /// </summary>
        public static DebtorBankAccount CreateDebtorBankAccount(AccountSet.AccountEntry bankContract)
        {
            DebtorBankAccount bankInfo = new DebtorBankAccount();

            // A null contact id becomes string.Empty, which ToAccountRecord treats as having no
            // linked contact.
            bankInfo.DebtorBankAccountId = (bankContract.IsIdNull() ? string.Empty : bankContract.Id.ToString());
            bankInfo.BankContactId = (bankContract.IsBankContactIdNull() ? string.Empty : bankContract.BankContactId.ToString());
            bankInfo.BankName = bankContract.BankName;
            bankInfo.BankAccountNumber = bankContract.AccountNumber;
            bankInfo.BankAccountType = bankContract.AccountType;
            bankInfo.IsBankAccountClosed = bankContract.IsClosed;
            bankInfo.BankAccountDateOpen = bankContract.IsDateOpenNull() ? StringTable.EmptyValue() : bankContract.DateOpen.ToString(StringTable.DateFormat());
            // A missing purpose is replaced by a StringTable text instead of a number.
            bankInfo.BankAccountPurpose = (bankContract.IsPurposeNull() ? StringTable.LocalText511() : bankContract.Purpose.ToString());
            bankInfo.Notes = (bankContract.IsNotesNull() ? StringTable.EmptyValue() : bankContract.Notes);

            // The status starts as opened. Blocked is checked after closed, so if both flags are
            // true the status is blocked and BankAccountDateClose holds DateBlocked.
            string bankAccountStatus = StringTable.StatusOpened();
            if (bankContract.IsClosed)
            {
                bankAccountStatus = StringTable.StatusClosed();
                // BankAccountDateClose is assigned only in the closed and blocked branches and is
                // left untouched for an open account.
                bankInfo.BankAccountDateClose = bankContract.IsDateCloseNull() ? StringTable.EmptyValue() : bankContract.DateClose.ToString(StringTable.DateFormat());
            }
            if (bankContract.IsBlocked)
            {
                bankAccountStatus = StringTable.StatusBlocked();
                bankInfo.BankAccountDateClose = bankContract.IsDateBlockedNull() ? StringTable.EmptyValue() : bankContract.DateBlocked.ToString(StringTable.DateFormat());
            }
            bankInfo.BankAccountStatus = bankAccountStatus;

            return bankInfo;
        }

        /// <summary>
        /// Modifies the row itself: an empty ShortName is filled from FullName, or from Name when
        /// FullName is empty too, and the result is used as the bank name.
        /// </summary>
        public static BankInfo ToBankInfo(BankContactCollection.ContactRow contact)
        {
            if (string.IsNullOrEmpty(contact.ShortName))
            {
                contact.ShortName = string.IsNullOrEmpty(contact.FullName) ? contact.Name : contact.FullName;
            }
            
            // Address is built from legal parts and Addressf from actual parts; both include the
            // district.
            return new BankInfo
            {
                ContactId = contact.Id.ToString(),
                Name = contact.ShortName,
                INN = contact.Inn,
                OGRN = contact.Ogrn,
                BIK = contact.Bik,
                KPP = contact.Kpp,
                Address = TextUtils.JoinAddressParts(contact.LegalRegion, contact.LegalDistrict, contact.LegalCity, contact.LegalStreet, contact.LegalBuilding, false),
                Addressf = TextUtils.JoinAddressParts(contact.ActualRegion, contact.ActualDistrict, contact.ActualCity, contact.ActualStreet, contact.ActualBuilding, false),
                CorrespodentAccount = contact.CorrespondentAccount,
                Director = contact.Director
            };
        }

        /// <summary>
        /// Maps the generic fields of a DetailedRecord onto bank fields, using the one
        /// ReferenceAlternate value for both addresses. ContactId is left unset.
        /// </summary>
        public static BankInfo ToBankInfoFromCounterparty(this DetailedRecord data)
        {
            return new BankInfo
            {
                Name = data.Code,
                INN = data.Category,
                OGRN = data.CategoryAlternate,
                BIK = data.CodeAlternate,
                KPP = data.Reference,
                Address = data.ReferenceAlternate,
                Addressf = data.ReferenceAlternate,
                CorrespodentAccount = data.Description,
                Director = data.Notes,
            };
        }

        /// <summary>
        /// Конвертация из БД в локальный объект
        /// </summary>
        /// <param name="banksContract"></param>
        /// <returns></returns>
        public static DebtorBankAccountJS ToAccountRecord(DebtorBankAccount banksContract)
        {
            // Plain account fields are copied first; the contact objects are attached below only
            // when a contact id exists.
            DebtorBankAccountJS item = new DebtorBankAccountJS
            {
                DebtorBankAccountId = banksContract.DebtorBankAccountId,
                BankAccountNumber = banksContract.BankAccountNumber,
                BankAccountType = banksContract.BankAccountType,
                BankAccountDateOpen = banksContract.BankAccountDateOpen,
                BankAccountDateClose = banksContract.BankAccountDateClose,
                IsBankAccountClosed = banksContract.IsBankAccountClosed,
                BankAccountPurpose = banksContract.BankAccountPurpose,
                BankAccountStatus = banksContract.BankAccountStatus,
                Notes = banksContract.Notes,
            };

            // With no contact id the item is returned with Contact and ContactBank both null.
            if (string.IsNullOrEmpty(banksContract.BankContactId)) { return item; }

            // Only the first loaded row is used. A missing contact throws ArgumentNullException
            // with a StringTable message.
            var contact = AddressRepository.LoadByKey(new Guid(banksContract.BankContactId), null, null).Contacts.FirstOrDefault();

            if (contact is null)
            {
                throw new ArgumentNullException(StringTable.ContactNotFound());
            }

            BankInfo bankInfo = ToBankInfo(contact);

            //Если есть новый реквизит банка
            if (!contact.IsMainContactIdNull() && contact.Id != contact.MainContactId)
            {
                // When the account's contact has been redirected, the old requisites go to Contact
                // and the main contact goes to ContactBank. For example, account contact A with
                // MainContactId B gives Contact A and ContactBank B.
                item.Contact = bankInfo;
                // Only one step is followed; B's own MainContactId is not read.
                contact = AddressRepository.LoadByKey(contact.MainContactId, null, null).Contacts.FirstOrDefault();
                
                if (contact is null)
                {
                    throw new ArgumentNullException(StringTable.ContactNotFound());
                }

                BankInfo bankInfo1 = ToBankInfo(contact);
                item.ContactBank = bankInfo1;
            }
            else
            {
                // Without a redirect, Contact stays null and only ContactBank is filled.
                item.ContactBank = bankInfo;
            }

            return item;
        }

        /// <summary>
        /// Конвертация из локального объекта счету в БД
        /// </summary>
        /// <param name="bankContract"></param>
        /// <param name="item"></param>
        /// <param name="debtorGuid"></param>
        /// <returns></returns>
        public static AccountSet.AccountEntry ApplyDebtorAccount(this AccountSet.AccountEntry bankContract, DebtorBankAccountJS item, Guid debtorGuid)
        {
            // Maps a client account object onto an existing or new entry and returns that same
            // entry so calls can be chained.
            bankContract.DebtorId = debtorGuid;

            BankInfo contact = null;

            // Contact is preferred over ContactBank, so an account shown with old requisites keeps
            // its old contact id. If neither has an id, contact stays null and the next line
            // throws NullReferenceException.
            if(item.Contact != null && !string.IsNullOrEmpty(item.Contact.ContactId))
            {
                contact = item.Contact;                
            }
            else if (item.ContactBank != null && !string.IsNullOrEmpty(item.ContactBank.ContactId))
            {
                contact = item.ContactBank;
            }

            bankContract.BankContactId = new Guid(contact.ContactId);
            bankContract.BankName = contact.Name;
            bankContract.AccountNumber = item.BankAccountNumber;
            bankContract.AccountType = item.BankAccountType;

            // The comparison here ignores case, unlike in FillBankAccountEntity. Any unrecognised
            // status is handled as opened, and a null status throws.
            string status = item.BankAccountStatus.ToLower();
            if (status == StringTable.StatusClosed().ToLower())
            {
                bankContract.IsClosed = true;
                bankContract.IsBlocked = false;
                // The date steps below recompute DateClose and DateBlocked from the flags set
                // here, so they decide the final stored values.
                bankContract.DateClose = TextUtils.ParseExactDate(item.BankAccountDateClose);
            }
            else if (status == StringTable.StatusBlocked().ToLower())
            {
                bankContract.IsClosed = false;
                bankContract.IsBlocked = true;
                
                if(!string.IsNullOrEmpty(item.BankAccountDateClose))
                {
                    bankContract.DateBlocked = TextUtils.ParseExactDate(item.BankAccountDateClose);
                }
                else
                {
                    bankContract.SetDateBlockedNull();
                }
            }
            else
            {
                bankContract.IsClosed = false;
                bankContract.IsBlocked = false;
                bankContract.SetDateBlockedNull();
                bankContract.SetDateCloseNull();
            }

            // The date rules match FillBankAccountEntity: an empty open date clears the column,
            // and the close text is stored as DateClose or DateBlocked according to the flag.
            if (!string.IsNullOrEmpty(item.BankAccountDateOpen))
            {
                bankContract.DateOpen = TextUtils.ParseExactDate(item.BankAccountDateOpen);
            }
            else
            {
                bankContract.SetDateOpenNull();
            }

            if (bankContract.IsClosed && !string.IsNullOrEmpty(item.BankAccountDateClose))
            {
                bankContract.DateClose = TextUtils.ParseExactDate(item.BankAccountDateClose);
            }
            else
            {
                bankContract.SetDateCloseNull();
            }

            if (bankContract.IsBlocked && !string.IsNullOrEmpty(item.BankAccountDateClose))
            {
                bankContract.DateBlocked = TextUtils.ParseExactDate(item.BankAccountDateClose);
            }
            else
            {
                bankContract.SetDateBlockedNull();
            }

            // Purpose has to be numeric text, and 1 marks the main account, as in
            // FillBankAccountEntity.
            bankContract.Purpose = long.Parse(item.BankAccountPurpose);

            bankContract.IsMain = bankContract.Purpose == 1;

            bankContract.Notes = item.Notes;

            return bankContract;
        }

        /// <summary>
        /// Запись информации о счетах должника в БД
        /// </summary>
        /// <param name="bankContracts"></param>
        /// <param name="banksContract"></param>
        /// <param name="debtorGuid"></param>
        public static void ApplyDebtorAccounts(this AccountSet bankContracts, IEnumerable<DebtorBankAccountJS> banksContract, Guid debtorGuid)
        {
            // Every item becomes a new entry in Accounts. Nothing here matches or removes existing
            // entries, so the same list applied twice adds each account twice.
            foreach (var item in banksContract)
            {
                // Each entry is added only after its mapping has succeeded. An exception partway
                // through leaves the earlier items already added.
                var contract = EntryRepository.NewEntry(bankContracts);
                ApplyDebtorAccount(contract, item, debtorGuid);
                bankContracts.Accounts.AddAccountEntry(contract);
            }
        }

        #region Методы для банковских операций в перечислениях


        /// <summary>
        /// Конвертация из БД в локальный объект
        /// </summary>
        /// <param name="bankContract"></param>
        /// <returns></returns>
        public static PaymentReceiver ToPaymentReceiver(this BankContactCollection.ContactRow bankContract)
        {
            // Builds a payment receiver from a contact row. The display Name joins the bank name,
            // BIK and correspondent account with StringTable.Separator(), while the BIK and
            // AccountNumber fields take the receiver columns.
            PaymentReceiver item = new PaymentReceiver();

            item.Id = bankContract.Id.ToString();
            item.Name = bankContract.Name + StringTable.Separator() + bankContract.Bik + StringTable.Separator() + bankContract.CorrespondentAccount;
            item.BIK = bankContract.ReceiverBik;
            item.INN = bankContract.Inn;
            item.OGRN = bankContract.Ogrn;
            // Unlike ToBankInfo, the district is not part of this address.
            item.Address = TextUtils.JoinWithSeparators(bankContract.LegalRegion, bankContract.LegalCity, bankContract.LegalStreet, bankContract.LegalBuilding);
            item.AccountNumber = bankContract.ReceiverAccount;

            // MainBank gets an id, or null when the column is null, plus a name. BranchBank gets
            // only a name.
            item.MainBank = new BankInfo
            {
                ContactId = bankContract.IsMainBankIdNull() ? null : bankContract.MainBankId.ToString(),
                Name = bankContract.MainBankName
            };

            item.BranchBank = new BankInfo
            {
                Name = bankContract.BranchName,
            };

            return item;
        }

        /// <summary>
        /// Конвертация из БД в локальный объект
        /// </summary>
        /// <param name="banksContract"></param>
        /// <returns></returns>
        public static PaymentReceiver ToPaymentReceiverFromStored(this DebtorTable.DebtorRow banksContract)
        {
            // Stored JSON is used only when ReceiverType and ReceiverFormat are both 1 and details
            // are present; otherwise an empty receiver is started.
            var item = (banksContract.ReceiverType == 1 && banksContract.ReceiverFormat == 1 && !string.IsNullOrEmpty(banksContract.ReceiverDetails))
                ? JsonConvert.DeserializeObject<PaymentReceiver>(banksContract.ReceiverDetails)
                : new PaymentReceiver();

            // Name, INN, OGRN and address are always taken from the debtor row, overriding any
            // values read from the JSON.
            item.Name = banksContract.Name;
            item.INN = banksContract.Inn;
            item.OGRN = banksContract.Ogrn;            
            item.Address = TextUtils.JoinWithSeparators(banksContract.Region, banksContract.City, banksContract.Street, banksContract.Building);

            return item;
        }
        #endregion
    }
}
