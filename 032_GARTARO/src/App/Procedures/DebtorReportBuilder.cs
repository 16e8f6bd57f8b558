/*
 * Builds the debtor section of a procedure report as a Должник model: names, identifiers,
 * addresses, bank cards and bank accounts. BuildDebtorFromManagerProcedure looks up the debtor and
 * procedure ids from a manager procedure and calls BuildDebtor. BuildDebtor fills fields from the
 * first debtor row and branches on whether the debtor is physical, then calls BuildBankCards and
 * BuildAccounts. An optional report date is passed down to both. There it turns card and account
 * statuses changed after that date back to their earlier state, and it drops accounts opened after
 * it. Account balances are taken from procedure transactions, with personal property items and
 * cash assets as fallbacks.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.Declension;

using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using GARTARO.Data.CS.ManagerProcedure.Report.Helpers;
using GARTARO.NameDeclension.Core;
using System.Web.Script.Serialization;
using OBVEVO.Domain.PersonalProperty;
using GARTARO.PersonalProperty.Core;
using GARTARO.Common.CS;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;
using GARTARO.Data.CS.ImportBankStatement.Model;

namespace App.Procedures
{
    /// <summary>
    /// Holds no state of its own: every member is static and reads its data through the BO calls
    /// each time it is called.
    /// </summary>
    class DebtorReportBuilder
    {
        /// <summary>
        /// Returns null when debtorId has no row, and only the first row is used. Physical debtors
        /// get a declined genitive name, a residence address and any previous names. Other debtors
        /// get legal and postal addresses. Cards and accounts are built for both kinds.
        /// </summary>
        public static Должник BuildDebtor(Guid managerProcedureId, Guid debtorId, Guid procedureId, DateTime? reportDate = null)
        {
            var debtorDS = DataExchangeDeptorBO.GetById(debtorId);
            // A missing debtor produces null rather than an exception, so callers must check the
            // result.
            if (debtorDS.Deptor.Count == 0)
            {
                return null;
            }

            // is_ip picks the name and address branch below. It also gates the sole-trader flag,
            // which is true only for a physical debtor with a non-empty OGRN.
            bool is_ip = DeptorBO.IsPhysical(debtorDS.Deptor[0]);
            // The procedure type is only read in the non-physical branch, where it decides whether
            // a postal index goes into the legal address.
            DBCommon.ManagerProcedureType mp_type = OBVEVO.Data.DBCommon.GetProcedureType(procedureId);

            var row = debtorDS.Deptor[0];
            // Each nullable column is checked with its Is...Null method before it is read, because
            // reading a null column through a typed DataSet accessor throws.
            var result = new Должник
            {
                Наименование = row.fullname,
                Сокращенное_наименование = row.name,
                Наименование_без_предыдущего_ФИО = row.fullname,
                ИНН = row.IsinnNull() ? null : row.inn,
                ОКВЭД = row.IsokvedNull() ? null : Convert.ToString(row.okved),
                Категория = row.IscategoryNull() ? null : row.category,
                СНИЛС = row.IssnilsNull() ? null : row.snils,
                Дата_рождения = row.Isdate_birthNull() ? null : XMLModelDateHelper.GetDateString(row.date_birth),
                Место_рождения = row.Isplace_birthNull() ? null : row.place_birth,
                Индивидуальный_предприниматель = (is_ip) ? !row.IsogrnNull() && !string.IsNullOrEmpty(row.ogrn) : false
            };
            if (is_ip)
            {
                // Declension is requested with both extra arguments null, and only the genitive
                // full name is kept.
                var declension = DebtorDeclension.GetNameDeclension(row, null, null);
                result.НаименованиеРод = DeclensionUtils.GetFullName(declension, Padezh.Genitive);
                result.Юридический_адрес = GetResidenceAddress(row);
                // Previous names are appended in parentheses: a full name "A" with formulation "B"
                // becomes "A (B)". Наименование_без_предыдущего_ФИО keeps the plain full name.
                string previousFio = GetPreviousFioFormulation(row);
                if (!string.IsNullOrEmpty(previousFio))
                {
                    result.Наименование = string.Format("{0} ({1})", result.Наименование, previousFio);
                }
            }
            else
            {
                // Non-physical debtors are not declined; the short name is used as the genitive
                // form.
                result.НаименованиеРод = row.name;
                string postIndex = null;
                // Only the two "New" procedure types include the postal index. For any other type,
                // null is passed and the address has no index.
                if (mp_type == DBCommon.ManagerProcedureType.AbsentDebtorNew || mp_type == DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
                {
                    postIndex = row.Ispost_indexNull() ? null : row.post_index;
                }
                result.Юридический_адрес = StringUtils.GetFullAddress(postIndex,
                    row.Isregion1Null() ? null : row.region1,
                    row.IscityNull() ? null : row.city,
                    row.Isa_addressNull() ? null : row.a_address);
                // The postal address comes from the second set of address columns and never
                // includes an index.
                result.Почтовый_адрес = StringUtils.GetFullAddress(null,
                    row.Isregion2Null() ? null : row.region2,
                    row.Iscity2Null() ? null : row.city2,
                    row.Isa_address2Null() ? null : row.a_address2);
            }

            result.Банковские_карты_должника = BuildBankCards(debtorId, reportDate);
            result.Счета_должника = BuildAccounts(managerProcedureId, debtorId, reportDate);

            return result;
        }


        /// <summary>
        /// Any failure, including an empty ManagerProcedure table when [0] is indexed, is rethrown
        /// with a generic message and the original as the inner exception. A null result from
        /// BuildDebtor is returned as is.
        /// </summary>
        public static Должник BuildDebtorFromManagerProcedure(Guid managerProcedureId)
        {
            try
            {
                var managerProcedure = ManagerProcedureBO.GetByManProcId(managerProcedureId).ManagerProcedure[0];
                Guid deptorId = managerProcedure.deptor_id;
                Guid procedure_id = managerProcedure.procedure_id;
                // No report date is passed, so card statuses are not adjusted for a date and all
                // accounts are listed.
                return BuildDebtor(managerProcedureId, deptorId, procedure_id);
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при сборе данных о должнике", ex);
            }

        }

        /// <summary>
        /// Prefers the registration address built in short form from the first address columns. If
        /// that comes out empty, it falls back to region2 as the actual place of residence, or to a
        /// blank placeholder line when region2 is null.
        /// </summary>
        private static string GetResidenceAddress(DeptorDS.DeptorRow row)
        {
            string address = StringUtils.Address(row.Ispost_indexNull() ? null : row.post_index,
                row.Isregion1Null() ? null : row.region1,
                row.IscityNull() ? null : row.city,
                row.Isa_addressNull() ? null : row.a_address, StringUtils.AddressForm.Short);
            if (string.IsNullOrEmpty(address))
            {
                // The fallback uses only region2; the other second-address columns are not read
                // here.
                if (row.Isregion2Null())
                {
                    address = string.Format("Фактическое место жительства: ______________");
                }
                else
                {
                    address = string.Format("Фактическое место жительства: {0}", row.region2);
                }
            }
            else
            {
                address = string.Format("Регистрация по месту жительства: {0}", address);
            }
            return address;
        }

        /// <summary>
        /// Returns an empty string when previous_fio_list is null. Otherwise that column is read as
        /// a JSON array of DebtorFIO and combined with the current name into one formulation.
        /// </summary>
        private static string GetPreviousFioFormulation(DeptorDS.DeptorRow debtorRow)
        {
            string result = string.Empty;
            DebtorFIO dbtFIO = new DebtorFIO();
            dbtFIO.Lastname = debtorRow.last_name;
            dbtFIO.Firstname = debtorRow.first_name;
            dbtFIO.Middlename = debtorRow.middle_name;

            if (!debtorRow.Isprevious_fio_listNull())
            {
                var serializer = new JavaScriptSerializer();
                List<DebtorFIO> previousFIOs = serializer.Deserialize<List<DebtorFIO>>(debtorRow.previous_fio_list);

                result = OBVEVO.Data.BO.Deptor.PreviousFIOFormulation.GetFullFormulation(dbtFIO, previousFIOs, false);
            }
            return result;
        }

        /// <summary>
        /// Returns an empty array when the debtor has no cards. Each card row gives one Карта,
        /// whose result text is "Банковская карта " followed by the mapped status.
        /// </summary>
        internal static Карта[] BuildBankCards(Guid debtorId, DateTime? reportDate = null)
        {
            var dt = DebtorBankCardBO.GetByDebtorId(debtorId);
            List<Карта> result = new List<Карта>();
            if (dt.DebtorBankCard.Count == 0)
            {
                return result.ToArray();
            }
            foreach (var row in dt.DebtorBankCard)
            {
                string status = string.Empty;
                // A status value outside the three cases leaves status empty, so the result text
                // ends after "Банковская карта ".
                switch ((CardStatus)row.card_status)
                {
                    case CardStatus.Open:
                        status = "активна";
                        break;
                    case CardStatus.Closed:
                        // A closed card counts as active if its status changed after reportDate.
                        // For example, a card closed on 10 March gives "активна" in a report dated
                        // 1 March. Without a report date or a change date, the current status is
                        // used.
                        if (!row.Isstatus_changed_dateNull() && reportDate.HasValue && row.status_changed_date > reportDate.Value)
                        {
                            status = "активна";
                        }
                        else
                        {
                            status = "закрыта";
                        }
                        break;
                    case CardStatus.Blocked:
                        // Blocked cards follow the same date rule as closed ones.
                        if (!row.Isstatus_changed_dateNull() && reportDate.HasValue && row.status_changed_date > reportDate.Value)
                        {
                            status = "активна";
                        }
                        else
                        {
                            status = "заблокирована";
                        }
                        break;
                }
                result.Add(new Карта
                {
                    Наименование_банка = row.bank_name,
                    Адрес_банка = row.bank_address,
                    Номер_карты = row.card_num,
                    Срок_действия = row.card_exp_date,
                    Действия_по_карте = row.comments,
                    Результат_действий = string.Format("Банковская карта {0}", status)
                });
            }
            return result.ToArray();
        }

        /// <summary>
        /// Returns an empty array when the debtor has no accounts. Otherwise the procedure's
        /// accounts, transactions and cash-in-account property items are loaded once and passed to
        /// GetAccountBalance for every account row.
        /// </summary>
        internal static Счет[] BuildAccounts(Guid managerProcedureId, Guid debtorId, DateTime? reportDate = null)
        {
            var dt = DeptorAccountBO.GetByDeptorId(debtorId);
            var res = new List<Счет>();
            if (dt.DeptorAccount.Count == 0)
            {
                return res.ToArray();
            }
            var accounts = AccountBO.GetAll(managerProcedureId); //получение всех счетов на от.п.
            var internalDS = AccountTransactionBO.GetAll(managerProcedureId, Guid.Empty, true);

            // Only property items in the cash-in-account subgroup that are linked to a debtor
            // account are kept. They serve as a balance fallback.
            var acctList = new GARTARO.PersonalProperty.Core.PersonalPropertyController(OBVEVO.Data.DB.g_Connection).GetPersonalPropertyListByGroup(managerProcedureId, PersonalPropertyGroupsHelper.ACCOUNTS_GROUP);

            List<AccountItem> accountItems = new List<AccountItem>();

            foreach (var item in acctList)
            {
                var accountItem = AccountItem.GetAccountItemFromJson(item.ItemInfo);

                if (accountItem.AccountItemSubGroup == (int)AccountItem.CashSubGroup.CashInaccount &&
                   accountItem.DebtorAccountId != Guid.Empty)
                    accountItems.Add(accountItem);
            }

            // Accounts without an open date are always listed. Dated accounts are listed only if
            // opened on or before reportDate, so with no report date all accounts appear.
            foreach (var row in dt.DeptorAccount.Where(d => d.Isopen_dateNull() || !reportDate.HasValue || d.open_date <= reportDate.Value))
            {
                // The bank address comes from the first contact row of the account's contact.
                var acctContactDS = ContactBO.GetById(row.account_contact_id);
                var acctContactInfo = acctContactDS.Contact[0];
                string close_blocked_date = string.Empty;
                // Shows "-" for an account that is neither blocked nor closed. If both dates
                // exist, the blocked date wins because it is assigned last. A flagged account with
                // no dates stays empty.
                if (!row.is_blocked && !row.is_close)
                {
                    close_blocked_date = "-";
                }
                else
                {
                    if (!row.Isclose_dateNull())
                    {
                        close_blocked_date = row.close_date.ToShortDateString();
                    }
                    if (!row.Isblocked_dateNull())
                    {
                        close_blocked_date = row.blocked_date.ToShortDateString();
                    }
                }
                // The type and number are joined as "form №number": form "X" with account "123"
                // gives "X №123".
                var debtorAccount = new Счет
                {
                    Наименование_банка = row.bank_fullname,
                    Адрес_банка = StringUtils.GetFullAddress(acctContactInfo.post_index, acctContactInfo.region1, acctContactInfo.city, acctContactInfo.a_address),
                    Тип_и_номер_счета = string.Format("{0} №{1}", row.account_form, row.account),
                    Остаток_на_счете = GetAccountBalance(managerProcedureId, row, accountItems, accounts, internalDS, reportDate),
                    Дата_открытия_счета = (!row.Isopen_dateNull()) ? row.open_date.ToShortDateString() : string.Empty,
                    Дата_закрытия_блокировки_счета = close_blocked_date,
                    Признак_основного_счёта = row.is_active
                };

                string actionsOnAcc = string.Empty;
                string accountState = string.Empty;

                // The action and state texts depend on account type and flags, and reportDate can
                // hide a close or block that happens later.
                GetAccountActions(row, out actionsOnAcc, out accountState, reportDate);

                debtorAccount.Действия_по_счету = actionsOnAcc;
                debtorAccount.Результат_действий = accountState;

                res.Add(debtorAccount);

            }

            // Accounts marked is_active come first, and the rest are ordered by bank name.
            return res.OrderByDescending(a => a.Признак_основного_счёта)
                      .ThenBy(a => a.Наименование_банка)
                      .ToArray();
        }

        /// <summary>
        /// Returns the balance as text, in roubles with two decimals or in thousands with three,
        /// depending on the settings for physical or non-physical procedures. For example, 12345.6
        /// in thousands becomes 12.346.
        /// </summary>
        private static string GetAccountBalance(Guid managerProcedureId, DeptorAccountDS.DeptorAccountRow deptorAccount, List<AccountItem> accountItems, AccountDS accounts, InternalDS internalDS, DateTime? reportDate = null)
        {
            int unit = 1;
            string format = "{0:0.00}";
            // The procedure id is looked up again for every account this method handles.
            var procId = ManagerProcedureBO.GetByManProcId(managerProcedureId).ManagerProcedure[0].procedure_id;
            if ((DBCommon.ProcedureForPhysical(procId) && Settings.Instance.AIsUnitThousandPhysical) ||
                (!DBCommon.ProcedureForPhysical(procId) && Settings.Instance.AIsUnitThousand))
            {
                unit = 1000;
                format = "{0:0.000}";
            }
            double balance = deptorAccount.Isstarting_balanceNull() ? 0 : deptorAccount.starting_balance;
            string accountName = string.Empty;
            // is_active makes the account "Основной" whatever its stored type. Types other than
            // Main, Earnest and Pledge leave accountName empty.
            if ((!deptorAccount.Isaccount_typeNull() && (int)deptorAccount.account_type == (int)DBCommon.AccountTypeEnum.Main) || deptorAccount.is_active)
            {
                accountName = "Основной";
            }
            else if (!deptorAccount.Isaccount_typeNull() && (int)deptorAccount.account_type == (int)DBCommon.AccountTypeEnum.Earnest)
            {
                accountName = "Задатки";
            }
            else if (!deptorAccount.Isaccount_typeNull() && (int)deptorAccount.account_type == (int)DBCommon.AccountTypeEnum.Pledge)
            {
                accountName = "Залоговый";
            }
            var transactions = new List<OBVEVO.Data.InternalDS.AccountingAllRow>();
            // If no procedure account has that name, transactions stays empty and the balance is
            // the starting balance or a fallback.
            var account = accounts.Account.FirstOrDefault(m => m.account_name == accountName);
            if (account != null)
            {
                // Transactions count only when a report date is given and they are dated on or
                // before it. With no reportDate, the list is empty.
                transactions = internalDS.AccountingAll.Where(n => n.account_id == account.account_id && reportDate.HasValue && n.transaction_date <= reportDate.Value).ToList();
                foreach (var transaction in transactions)
                {
                    // Transaction types 2 and 3 are added only when outcome_is_confirmed is set;
                    // all other types are always added.
                    if ((transaction.transaction_type != 2 && transaction.transaction_type != 3) || transaction.outcome_is_confirmed)
                    {
                        // For a pledge account, only transactions with no debtor account or with
                        // this account's id are summed. Other account types take all of them.
                        if (deptorAccount.Isaccount_typeNull() || deptorAccount.account_type != (int)DBCommon.AccountTypeEnum.Pledge || transaction.Isdeptor_account_idNull() || deptorAccount.deptor_account_id == transaction.deptor_account_id)
                            balance += (double)transaction.amount;
                    }
                }
            }
            // Fallbacks apply only when the sum is exactly zero and fewer than two transactions
            // were read, so a zero result from one transaction still falls through.
            if (balance == 0 && transactions.Count < 2)
            {
                // double.Parse uses the current culture, so "." is first swapped for ","; "12.50"
                // then parses as 12.5 where the comma is the decimal separator.
                balance = accountItems.Where(a => a.DebtorAccountId == deptorAccount.deptor_account_id)
                               .Sum(a => double.Parse(a.Balance.Replace(".", ",")));

                // If the property items also sum to zero, the cash assets listed for this debtor
                // account are used.
                if (balance == 0)
                    balance = ItemListBO.GetCashAssetsByAccountId(managerProcedureId, deptorAccount.deptor_account_id).ItemList.Sum(b => b.item_sum);
            }
            // The unit divides the sum here, so the stored values are always in roubles.
            return string.Format(format, balance / unit);
        }

        /// <summary>
        /// Sets the action and state texts. The switch sets defaults by type, and the checks for
        /// closed and blocked after it can overwrite the state.
        /// </summary>
        private static void GetAccountActions(DeptorAccountDS.DeptorAccountRow accountRow, out string accountActions, out string accountState, DateTime? reportDate = null)
        {
            accountActions = string.Empty;
            accountState = string.Empty;
            // With no type or an Undefined type, the action depends only on is_blocked, and the
            // state stays empty unless the checks below set it.
            if (accountRow.Isaccount_typeNull() || accountRow.account_type == (int)DBCommon.AccountTypeEnum.Undefined)
            {
                if (accountRow.is_blocked)
                {
                    accountActions = "Направлено уведомление-запрос о необходимости заблокировать счет и перенести остаток на Основной счет";
                }
                else
                {
                    accountActions = "Направлено уведомление-запрос о необходимости закрыть счет и перенести остаток на Основной счет";
                }
            }
            else
            {
                // For Main, a state is set only when the account is neither blocked nor closed.
                // For Earnest and Pledge, closing takes precedence over blocking in the action
                // text.
                switch ((DBCommon.AccountTypeEnum)accountRow.account_type)
                {
                    case DBCommon.AccountTypeEnum.Main:
                        accountActions = "Направлено уведомление-запрос, информирующее, что счет выбран Основным.";
                        if (!accountRow.is_blocked && !accountRow.is_close)
                        {
                            accountState = "Счет выбран для использования в качестве Основного";
                        }
                        break;
                    case DBCommon.AccountTypeEnum.Earnest:
                        if (accountRow.is_close)
                        {
                            accountActions = "Направлено уведомление-запрос о необходимости закрыть счет";
                        }
                        else if (accountRow.is_blocked)
                        {
                            accountActions = "Направлено уведомление-запрос о необходимости заблокировать счет";
                        }
                        else
                        {
                            accountActions = "Открыт счет Для задатков";
                            accountState = "Специальный счет, открытый для получения Задатков";
                        }
                        break;
                    case DBCommon.AccountTypeEnum.Pledge:
                        if (accountRow.is_close)
                        {
                            accountActions = "Направлено уведомление-запрос о необходимости закрыть счет";
                        }
                        else if (accountRow.is_blocked)
                        {
                            accountActions = "Направлено уведомление-запрос о необходимости заблокировать счет";
                        }
                        else
                        {
                            accountActions = "Открыт Залоговый счет ";
                            accountState = "Специальный счет для получения средств от продажи залогового имущества";
                        }
                        break;
                }
            }
            // A closed account gets a closed state, with its date when one is recorded.
            if (accountRow.is_close)
            {
                if (accountRow.Isclose_dateNull())
                {
                    accountState = "Счет закрыт";
                }
                else
                {
                    // If the account closed after reportDate, for example on 20 May in a report
                    // for 1 May, the method returns with the state the switch set and skips the
                    // blocked check.
                    if (reportDate.HasValue && accountRow.close_date > reportDate.Value)
                    {
                        return;
                    }
                    accountState = "Счет закрыт " + accountRow.close_date.ToShortDateString();
                }
            }
            // This runs after the closed check, so a blocked state replaces a closed one. A block
            // dated after reportDate returns early and keeps any closed state.
            if (accountRow.is_blocked)
            {
                if (!accountRow.Isblocked_dateNull() && reportDate.HasValue && accountRow.blocked_date > reportDate.Value)
                {
                    return;
                }
                accountState = "Счет заблокирован";
                if (!accountRow.Isblocked_dateNull())
                {
                    accountState += " " + accountRow.blocked_date.ToShortDateString();
                }
            }
        }


    }
}
