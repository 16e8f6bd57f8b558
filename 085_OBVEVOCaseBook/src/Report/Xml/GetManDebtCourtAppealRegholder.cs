/*
 * Builds the model objects for a case-book XML report and its on-screen preview, each from a
 * manager procedure row or id. The model covers the manager, the debtor and its bank accounts and
 * cards, court case dates, appeals, the register holder, how the creditor registry was formed,
 * restructuring queue claims, and the measures taken. Each method reads related rows through
 * static BO lookups and turns null database columns into null or empty strings. Several parts are
 * deserialized from JSON text held in procedure columns. The class keeps no fields, so its public
 * methods can be called in any order and do not depend on each other's results.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Web.Script.Serialization;
using Ext = OBVEVO.Common.ExclusionWordsName;
using StrUtil = OBVEVO.Common.StringUtils;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Data.BO.Mail;
using DataSet = OBVEVO.Data.ManagerProcedureDS;
using DepAccBO = OBVEVO.Data.BO.DeptorAccountBO;
using DepAccDS = OBVEVO.Data.DeptorAccountDS;
using AccBO = OBVEVO.Data.BO.AccountBO;
using AccDS = OBVEVO.Data.AccountDS;
using AccTransBO = OBVEVO.Data.BO.AccountTransactionBO;
using AccTransDS = OBVEVO.Data.InternalDS;
using ManagerProcedureType = OBVEVO.Data.DBCommon.ManagerProcedureType;
using System.Windows.Forms;
using GARTARO.PersonalProperty.Core;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;
using OBVEVO.Common;
using OBVEVO.CaseBook.Xml;


namespace OBVEVO.CaseBook.Report.Xml
{
	/// <summary>
	/// Stateless builder: every method reads fresh data from the BO layer on each call, and the
	/// instance carries nothing between calls.
	/// </summary>
	public class GetManDebtCourtAppealRegholder
	{
        #region АУ и должник
        /// <summary>
        /// Builds the manager block for the XML report from the manager linked by the procedure's
        /// manager_id. The СРО name comes from the shortsro column. The main insurance comes from
        /// the manager row, while the additional insurance is taken from the procedure row, so it
        /// can differ between procedures run by the same manager.
        /// </summary>
        public Управляющий GetManagerInfo(DataSet.ManagerProcedureRow procedureInfo)
        {
            ManagerDS manager = ManagerBO.GetById(procedureInfo.manager_id);
            // Requires the manager id to resolve to at least one row; only the first row is used,
            // and an empty table would make this index throw.
            ManagerDS.ManagerRow manager_row = manager.Manager[0];
            

            // Each nullable column is tested with its Is...Null method before it is read, because
            // a typed DataRow getter throws on a DBNull value instead of returning null.
            СРО sro = new СРО
            {
                Название = manager_row.IsshortsroNull() ? null : manager_row.shortsro,
                Адрес = manager_row.Issro_addressNull() ? null : manager_row.sro_address,
                ИНН = manager_row.Issro_innNull() ? null : manager_row.sro_inn,
                ЕГРСРОАУ = manager_row.Ismember_noNull() ? null : manager_row.member_no,
            };

            Страхование insurence = new Страхование
            {
                Страховщик = manager_row.Isensurence_nameNull() ? null : manager_row.ensurence_name,
                ИНН = null, // здесь пока нет ИНН
                Договор = manager_row.Isensurence_numberNull() ? null : manager_row.ensurence_number,
            };

            // The additional insurance reads ensurence_dop_* from the procedure row, not from the
            // manager row used for the main insurance above.
            Страхование insurence_dop = new Страхование
            {
              
                Страховщик = procedureInfo.Isensurence_dop_nameNull() ? null : procedureInfo.ensurence_dop_name,
                ИНН = null, // здесь пока нет ИНН
                Договор = procedureInfo.Isensurence_dop_numberNull() ? null : procedureInfo.ensurence_dop_number,
            };

            // The three name parts are read without null checks, so these columns must hold values
            // for this row.
            Управляющий manager_struct = new Управляющий
            {
                Фамилия = manager_row.lastname,
                Имя = manager_row.firstname,
                Отчество = manager_row.middlename,
                ИНН = manager_row.IsinnNull() ? null : manager_row.inn,
                Адрес_корреспонденции = manager_row.Isc_addressNull() ? null : manager_row.c_address,
                СРО = sro,
                Страхование = insurence,
                Доп_страхование = insurence_dop,
            };

            return manager_struct;
        }

        /// <summary>
        /// Preview variant of GetManagerInfo. It differs in three ways: the СРО name is read from
        /// memberof instead of shortsro, the raw insurance_json text is passed through as
        /// Страховки, and a_city is exposed as Место_составления.
        /// </summary>
        public ManagerInsurance GetManagerInfoForPreview(DataSet.ManagerProcedureRow procedureInfo)
        {
            ManagerDS manager = ManagerBO.GetById(procedureInfo.manager_id);
            ManagerDS.ManagerRow manager_row = manager.Manager[0];

            СРО sro = new СРО
            {
                Название = manager_row.IsmemberofNull() ? null : manager_row.memberof,
                Адрес = manager_row.Issro_addressNull() ? null : manager_row.sro_address,
                ИНН = manager_row.Issro_innNull() ? null : manager_row.sro_inn,
                ЕГРСРОАУ = manager_row.Ismember_noNull() ? null : manager_row.member_no
            };

            Страхование insurence = new Страхование
            {
                Страховщик = manager_row.Isensurence_nameNull() ? null : manager_row.ensurence_name,
                ИНН = null, // здесь пока нет ИНН
                Договор = manager_row.Isensurence_numberNull() ? null : manager_row.ensurence_number,
            };

            Страхование insurence_dop = new Страхование
            {

                Страховщик = procedureInfo.Isensurence_dop_nameNull() ? null : procedureInfo.ensurence_dop_name,
                ИНН = null,
                Договор = procedureInfo.Isensurence_dop_numberNull() ? null : procedureInfo.ensurence_dop_number,
            };

            ManagerInsurance manager_struct = new ManagerInsurance
            {
                Фамилия = manager_row.lastname,
                Имя = manager_row.firstname,
                Отчество = manager_row.middlename,
                ИНН = manager_row.IsinnNull() ? null : manager_row.inn,
                Адрес_корреспонденции = manager_row.Isc_addressNull() ? null : manager_row.c_address,
                СРО = sro,
                Страхование = insurence,
                Доп_страхование = insurence_dop,
                Страховки = manager_row.Isinsurance_jsonNull() ? null : manager_row.insurance_json,
                Место_составления = manager_row.Isa_cityNull() ? null : manager_row.a_city

            };

            return manager_struct;
        }

        /// <summary>
        /// Returns an empty Должник, not null, when no debtor row exists, so callers can read its
        /// properties without a null check.
        /// </summary>
        public Должник GetDeptorInfo(Guid deptorId)
        {
            //должник
            Должник deptor_struct = new Должник();

            DeptorDS deptor = DataExchangeDeptorBO.GetById( deptorId );
            if (deptor.Deptor.Count > 0)
            {
                DeptorDS.DeptorRow drow = deptor.Deptor[0];
                // Unlike the preview variant, the addresses here are the raw a_address and
                // a_address2 columns, with no region, city or index added in front.
                deptor_struct = new Должник
                {

                    Наименование = drow.fullname,
                    Сокращенное_наименование = drow.name,
                    ИНН = drow.IsinnNull() ? null : drow.inn,
                    ОКВЭД = drow.IsokvedNull() ? null : drow.okved,
                    Категория = drow.IscategoryNull() ? null : drow.category,
                    Юридический_адрес = drow.Isa_addressNull() ? null : drow.a_address,
                    Почтовый_адрес = drow.Isa_address2Null() ? null : drow.a_address2,
                };
            }

            return deptor_struct;
        }

        /// <summary>
        /// Preview debtor block. Physical persons get a genitive name, a labelled registration
        /// address and any previous names appended to their name. Legal entities get composed legal
        /// and postal addresses, and the legal address includes a postal index for some procedure
        /// types. Returns an empty DebtorExtended when no row is found.
        /// </summary>
        public DebtorExtended GetDebtorInfoForPreview(Guid debtorId, Guid procedureId)
        {
            //должник
            DebtorExtended debtor_struct = new DebtorExtended();

            DeptorDS deptor = DataExchangeDeptorBO.GetById(debtorId);
            // Physical-person status is taken from the first debtor row and decides below how the
            // name and the addresses are built.
            bool isPhysical = DeptorBO.IsPhysical(deptor.Deptor[0]);

            // The procedure type matters only in the legal-entity branch, where it decides whether
            // the postal index goes into the legal address.
            var procedureType = DBCommon.GetProcedureType(procedureId);
            if (deptor.Deptor.Count > 0)
            {
                DeptorDS.DeptorRow drow = deptor.Deptor[0];
                debtor_struct = new DebtorExtended
                {
                    Наименование = drow.fullname,
                    Сокращенное_наименование = drow.name,
                    Наименование_без_предыдущего_ФИО = drow.fullname,
                    ИНН = drow.IsinnNull() ? null : drow.inn,
                    ОКВЭД = drow.IsokvedNull() ? null : drow.okved,
                    Категория = drow.IscategoryNull() ? null : drow.category,
                    СНИЛС = drow.IssnilsNull() ? null : drow.snils,
                    Дата_рождения = drow.Isdate_birthNull() ? null : XMLModelDateHelper.GetDateString(drow.date_birth),
                    Место_рождения = drow.Isplace_birthNull() ? null : drow.place_birth,
                };

                if (isPhysical)
                {
                    // Declines the full name into the genitive case; the sex column is converted
                    // to bool and negated before it is passed.
                    debtor_struct.НаименованиеРод = Ext.GetFIOToPadezh(drow.fullname, Padezh.Родительный, !Convert.ToBoolean(drow.sex));
                    debtor_struct.Юридический_адрес = GetRegistrationAddress(drow);

                    string prevFio = GetPreviousFio(drow);
                    // For example, fullname "A" with a previous-name phrase "B" gives Наименование
                    // "A (B)", while Наименование_без_предыдущего_ФИО stays "A".
                    if (!String.IsNullOrEmpty(prevFio))
                        debtor_struct.Наименование = string.Format("{0} ({1})", debtor_struct.Наименование, prevFio);
                }
                else
                {
                    // For a legal entity the "genitive" name is just the short name, used without
                    // any declension.
                    debtor_struct.НаименованиеРод = drow.name;
                    string index = null;
                    // The postal index is added only for these two procedure types; for any other
                    // type null is passed, and GetFullAddress gets no index.
                    if (procedureType == ManagerProcedureType.ExternalManagementNew || procedureType == ManagerProcedureType.AbsentDebtorNew)
                        index = drow.Ispost_indexNull() ? null : drow.post_index;
                    debtor_struct.Юридический_адрес = StrUtil.GetFullAddress(index, drow.Isregion1Null() ? null : drow.region1, drow.IscityNull() ? null : drow.city, drow.Isa_addressNull() ? null : drow.a_address);
                    // The postal address never gets an index, whatever the procedure type.
                    debtor_struct.Почтовый_адрес = StrUtil.GetFullAddress(null, drow.Isregion2Null() ? null : drow.region2, drow.Iscity2Null() ? null : drow.city2, drow.Isa_address2Null() ? null : drow.a_address2);
                }
            }

            return debtor_struct;
        }

        /// <summary>
        /// Composes a physical debtor's address with the с_приставкой form from index, region1,
        /// city and a_address. When that result is empty, it falls back to the actual residence
        /// taken from region2, or to a blank underline when region2 is null.
        /// </summary>
        private string GetRegistrationAddress(DeptorDS.DeptorRow drow)
        {
            string registrationAddress = StrUtil.Address(drow.post_index, drow.region1, drow.city, drow.a_address,
                                                         StrUtil.AddressForm.с_приставкой);
            if (string.IsNullOrEmpty(registrationAddress))
            {
                if (drow.Isregion2Null())
                {
                    // The underline gives a blank to fill in by hand when neither a registration
                    // address nor region2 is known.
                    registrationAddress = string.Format("Фактическое место жительства: ______________");
                }
                else
                    registrationAddress = string.Format("Фактическое место жительства: {0}", drow.region2);
            }
            else
            {
                // A non-empty composed address is labelled as registration at the place of
                // residence.
                registrationAddress = string.Format("Регистрация по месту жительства: {0}", registrationAddress);
            }
            return registrationAddress;
        }

        /// <summary>
        /// Returns an empty string when previous_fio_list is null. Otherwise it deserializes that
        /// JSON list of DebtorFIO and lets PreviousFIOFormulation turn it into a phrase, using the
        /// current name parts for context.
        /// </summary>
        private string GetPreviousFio(DeptorDS.DeptorRow drow)
        {
            string prevFio = string.Empty;

            GARTARO.Domain.Debtor.DebtorFIO currFio = new GARTARO.Domain.Debtor.DebtorFIO();
            currFio.Lastname = drow.last_name;
            currFio.Firstname = drow.first_name;
            currFio.Middlename = drow.middle_name;
            if (!drow.Isprevious_fio_listNull())
            {
                // previous_fio_list must be a JSON array whose items fit DebtorFIO, or
                // JavaScriptSerializer throws.
                var prevFios = new JavaScriptSerializer().Deserialize<List<GARTARO.Domain.Debtor.DebtorFIO>>(drow.previous_fio_list);
                prevFio = GARTARO.Data.BO.Deptor.PreviousFIOFormulation.GetFullFormulation(currFio, prevFios, false);
            }

            return prevFio;
        }

        /// <summary>
        /// Lists the debtor's bank accounts for the preview, sorted by bank name. The procedure's
        /// accounts, their transactions and the personal-property account items are loaded once
        /// here. They are then passed to SetAccountBalance for every account, so they are not
        /// fetched again per account.
        /// </summary>
        public DebtorBankAccount[] GetDebtorBankAccountsForPreview(System.Guid debtorId, Guid manprocId)
        {
            DeptorAccountDS deptor_accounts = DepAccBO.GetByDeptorId(debtorId);

            List<DebtorBankAccount> accounts = new List<DebtorBankAccount>();

            // An early return with an empty array skips loading accounts, transactions and
            // personal property when the debtor has no accounts.
            if (deptor_accounts.DeptorAccount.Count == 0)
                return accounts.ToArray();

            var accountsOfArbitrationProc = AccBO.GetAll(manprocId);
            var accountTransactions = AccTransBO.GetAll(manprocId, Guid.Empty, true);
            var ppCtrl = new PersonalPropertyController(DB.g_Connection);
            var accountsInPersonalProperty = ppCtrl.GetPersonalPropertyListByGroup(manprocId, PersonalPropertyGroupsHelper.ACCOUNTS_GROUP);
            List<AccountItem> accountsOfPP = new List<AccountItem>();
            foreach(var account in accountsInPersonalProperty)
            {
                var accountInPP = AccountItem.GetAccountItemFromJson(account.ItemInfo);
                // Only account items with subgroup 0 that are linked to a debtor account are kept;
                // these become the fallback balance source in SetAccountBalance.
                if(accountInPP.AccountItemSubGroup == 0 && accountInPP.DebtorAccountId != Guid.Empty)
                    accountsOfPP.Add(accountInPP);
            }
                

            foreach (DeptorAccountDS.DeptorAccountRow drow in deptor_accounts.DeptorAccount)
            { 
                // The bank's address comes from the contact linked to the account row; this
                // contact lookup must return at least one row.
                var debtorAccount = ContactBO.GetById(drow.account_contact_id, null).Contact[0];
                DebtorBankAccount account_struct = new DebtorBankAccount
                {
                    BankName = drow.bank_fullname,
                    BankAddress = StrUtil.GetFullAddress(debtorAccount.post_index, debtorAccount.region1, debtorAccount.city, debtorAccount.a_address),
                    AccountType = string.Format("{0} №{1}", drow.account_form, drow.account),
                    AccountBalance = SetAccountBalance(manprocId, drow, accountsOfPP, accountsOfArbitrationProc, accountTransactions)
                };
                // Called after the initializer, so it works on the object that was already built
                // from this row.
                account_struct.SetMeasureAndResult(drow);
                accounts.Add(account_struct);
            }

            // Sorting by BankName happens after every row is built, so the order of the input rows
            // does not matter.
            return accounts.OrderBy(x => x.BankName).ToArray();
        }

        /// <summary>
        /// Computes one debtor account's balance as a formatted string. The account type is mapped
        /// to a procedure account name, and the starting balance plus the counted transactions of
        /// that account are summed. When this gives zero with fewer than two transactions,
        /// personal-property balances and then cash assets are used instead. Finally the value is
        /// scaled to thousands when the settings ask for it.
        /// </summary>
        public string SetAccountBalance(Guid manprocId, DepAccDS.DeptorAccountRow row, List<AccountItem> personalAccountItems, AccDS accountDS, AccTransDS accountTransactions)
        {
            var divider = 1;
            var numFormat = "{0:#,0.00}";

            var procedureId = ManagerProcedureBO.GetByManProcId(manprocId).ManagerProcedure[0].procedure_id;
            var isPhysicalProcedure = DBCommon.ProcedureForPhysical(procedureId);
            // Physical-person and legal-entity procedures each have their own thousands setting;
            // only the one matching this procedure applies.
            if ((isPhysicalProcedure && OBVEVO.Common.Settings.Instance.AIsUnitThousandPhysical)
                || (!isPhysicalProcedure && OBVEVO.Common.Settings.Instance.AIsUnitThousand))
            {
                divider = 1000;
                // With thousands, the amount is divided by 1000 and shown with three decimals, so
                // 3500.0 becomes 3.5 printed as 3.500 with the current culture's separators.
                numFormat = "{0:#,0.000}";
            }

            // A null starting_balance counts as 0 and is not treated as missing.
            var startingBalance = row.Isstarting_balanceNull() ? 0.0 : (double)row.starting_balance;

            var typeOfAccount = string.Empty;
            // is_active forces "Основной" even when account_type is 2 or 3, because this test
            // comes first. An account with no type that is not active keeps an empty name, and
            // then no procedure account matches.
            if ((!row.Isaccount_typeNull() && row.account_type == 1) || row.is_active)
                typeOfAccount = "Основной";
            else if (!row.Isaccount_typeNull() && row.account_type == 2)
                typeOfAccount = "Задатки";
            else if (!row.Isaccount_typeNull() && row.account_type == 3)
                typeOfAccount = "Залоговый";

            // The list stays empty when no procedure account matches, and then transactions.Count
            // < 2 below holds.
            List<AccTransDS.AccountingAllRow> transactions = new List<AccTransDS.AccountingAllRow>();

            // The debtor account is linked to a procedure account only by the name picked above;
            // FirstOrDefault takes the first account with that name.
            AccDS.AccountRow accountWithTransactions =
                accountDS.Account.FirstOrDefault(x => x.account_name == typeOfAccount);
            if (accountWithTransactions != null)
            {
                transactions =
                    accountTransactions.AccountingAll.Where(
                        x => x.account_id == accountWithTransactions.account_id).ToList();

                foreach (var trans in transactions)
                {
                    // Outgoing and transfer operations count only after the outgoing payment is
                    // confirmed; all other operation types always count.
                    if ((trans.transaction_type == (int) OperationType.Outcome ||
                         trans.transaction_type == (int) OperationType.Transfer) && !trans.outcome_is_confirmed)
                        continue;
                    // For a pledge account (type 3), a transaction tied to a different debtor
                    // account is skipped. A transaction with no debtor account id still counts.
                    if (!row.Isaccount_typeNull() && row.account_type == 3 && !trans.Isdeptor_account_idNull() && row.deptor_account_id != trans.deptor_account_id)
                        continue;

                    // Amounts are added exactly as stored; no sign is applied here. For example,
                    // 1500 starting balance plus a counted 2000 gives 3500.
                    startingBalance += (double)trans.amount;
                }
            }

            // A zero result with two or more transactions stays zero. The fallbacks run only when
            // there were at most one transaction and the sum is still 0.
            if (startingBalance == 0 && transactions.Count< 2)
            {
                var personalAccounts =
                    personalAccountItems.Where(x => x.DebtorAccountId == row.deptor_account_id);
                // Each Balance string has its dots replaced by commas before double.Parse, which
                // uses the current culture. Under a comma-decimal culture, "12.50" is therefore
                // read as 12.5.
                startingBalance = personalAccounts.Sum(k => double.Parse(k.Balance.Replace(".", ",")));

                if (startingBalance == 0)
                {
                    // The last fallback sums the item_sum of cash-asset items linked to this
                    // debtor account in the procedure.
                    var cashAsstes = ItemListBO.GetCashAssetsByAccountId(manprocId, (Guid)row.deptor_account_id);
                    startingBalance = cashAsstes.ItemList.Sum(c => c.item_sum);
                }
            }
            
            return string.Format(numFormat, startingBalance / divider);

        }

        /// <summary>
        /// Lists the debtor's bank cards for the preview in the order they are stored. Returns an
        /// empty array when there are none.
        /// </summary>
        public DebtorBankCard[] GetDebtorBankCardsForPreview(System.Guid debtorId)
        {
            DebtorBankCardDS deptorBankCards = DebtorBankCardBO.GetByDebtorId(debtorId);

            List<DebtorBankCard> resultDebtorBankCards = new List<DebtorBankCard>();

            if (deptorBankCards.DebtorBankCard.Count == 0)
                return resultDebtorBankCards.ToArray();

            
            foreach (DebtorBankCardDS.DebtorBankCardRow drow in deptorBankCards.DebtorBankCard)
            {
                string status = string.Empty;
                // Only these three statuses get text; any other value leaves status empty, so
                // Result reads "Банковская карта " with a trailing space.
                switch ((CardStatus)drow.card_status)
                { 
                    case  CardStatus.Active :
                        status = "активна";
                        break;
                    case CardStatus.Deactive :
                        status = "закрыта";
                        break;
                    case CardStatus.Lock :
                        status = "заблокирована";
                        break;
                }

                resultDebtorBankCards.Add(new DebtorBankCard
                                                {
                                                    BankName = drow.bank_name,
                                                    BankAddress = drow.bank_address,
                                                    Number = drow.card_num,
                                                    Validity = drow.card_exp_date,
                                                    MeasuresTaken = drow.comments,
                                                    Result = string.Format("Банковская карта {0}", status),
                                                });
            }

            return resultDebtorBankCards.ToArray();
        }
        #endregion

        #region Cуденое дело ArtCrtFile
        /// <summary>
        /// Builds the court case block. The court's name is read from the contact's lastname
        /// column. procedure_start, assigned_manager_date and procedure_finish are converted
        /// without null checks, while the other dates become null when their columns are null.
        /// Returns an empty СуденоеДело when the court contact is not found.
        /// </summary>
        public СуденоеДело GetCourtCaseInfo(DataSet.ManagerProcedureRow procedureInfo)
        {
            //судебное дело
            СуденоеДело court_case = new СуденоеДело();

            ContactDS court = ContactBO.GetById(procedureInfo.contact_id, null);

            if (court.Contact.Count >0)
            {
                ContactDS.ContactRow crow = court.Contact[0];
                court_case = new СуденоеДело
                {

                    Суд = crow.IslastnameNull() ? null : crow.lastname,
                    Номер = procedureInfo.Isverdict_def_idNull() ? null : procedureInfo.verdict_def_id,
                    Даты = new ДатыСудебногоДела()
                    {
                        Принято_заявление = (procedureInfo.Isassembly_dateNull() ? null : XMLModelDateHelper.GetDateString(procedureInfo.assembly_date)),
                        Введена_процедура = XMLModelDateHelper.GetDateString(procedureInfo.procedure_start),
                        Резолютивная_часть = procedureInfo.Isproc_start_resoluteNull() ? null : XMLModelDateHelper.GetDateString(procedureInfo.proc_start_resolute),
                        Резолютивная_часть_ау = procedureInfo.Isassigned_manager_resoluteNull() ? null : XMLModelDateHelper.GetDateString(procedureInfo.assigned_manager_resolute),
                        Назначен_АУ = XMLModelDateHelper.GetDateString(procedureInfo.assigned_manager_date),
                        Конец = XMLModelDateHelper.GetDateString(procedureInfo.procedure_finish),
                        Продлена_до = procedureInfo.Isprocedure_continueNull() ? null : XMLModelDateHelper.GetDateString(procedureInfo.procedure_continue),
                    },
                };

                
            }

            return court_case;
        }

        /// <summary>
        /// Preview court case block. It adds three things: the continuation history when that
        /// setting is on, an Основание word taken from beginFoundation, and a Назначен_АУ date that
        /// prefers the resolution date over assigned_manager_date.
        /// </summary>
        public JudicialCaseExtended GetCourtCaseInfoForPreview(DataSet.ManagerProcedureRow procedureInfo)
        {
            //судебное дело
            JudicialCaseExtended court_case = new JudicialCaseExtended();
            ContactDS court = ContactBO.GetById(procedureInfo.contact_id, null);
            Продление[] procedureExtends = null;
            // With the setting off an empty array is used, so the procedureExtends.Any() test
            // below never meets a null.
            if (Settings.Instance.AShowProcedureContinueHistory)
            {
                // The history comes back sorted in ascending order, and getProlongations keeps
                // that order.
                var contOrderedList = ManagerProcedureBO.GetProcedureContinueHistorySortedAsc(procedureInfo);
                procedureExtends = getProlongations(contOrderedList);

            }
            else
            {
                procedureExtends = new Продление[] { };
            }
            
          
            if (court.Contact.Count > 0)
            {
                ContactDS.ContactRow crow = court.Contact[0];
                court_case = new JudicialCaseExtended
                {
                    Суд = crow.IslastnameNull() ? null : crow.lastname,
                    Номер = procedureInfo.Isverdict_def_idNull() ? null : procedureInfo.verdict_def_id,
                    Даты = new ДатыСудебногоДела()
                    {
                        Принято_заявление = (procedureInfo.Isassembly_dateNull() ? null : XMLModelDateHelper.GetDateString(procedureInfo.assembly_date)),
                        Введена_процедура = XMLModelDateHelper.GetDateString(procedureInfo.procedure_start),
                        Резолютивная_часть = procedureInfo.Isproc_start_resoluteNull() ? null : XMLModelDateHelper.GetDateString(procedureInfo.proc_start_resolute),
                        Резолютивная_часть_ау = procedureInfo.Isassigned_manager_resoluteNull() ? null : XMLModelDateHelper.GetDateString(procedureInfo.assigned_manager_resolute),
                        Назначен_АУ = procedureInfo.Isassigned_manager_resoluteNull() ? XMLModelDateHelper.GetDateString(procedureInfo.assigned_manager_date): XMLModelDateHelper.GetDateString(procedureInfo.assigned_manager_resolute),
                        Конец = XMLModelDateHelper.GetDateString(procedureInfo.procedure_finish),
                        Продлена_до = procedureInfo.Isprocedure_continueNull() ? null : XMLModelDateHelper.GetDateString(procedureInfo.procedure_continue),
                        История_продлений_процедуры = procedureExtends.Any() ? procedureExtends:null
                    },
                    Основание = procedureInfo.beginFoundation ? "определения" : "решения"
                };

            }

            return court_case;
        }

        /// <summary>
        /// Turns continuation entries into Продление items, keeping the input order and formatting
        /// dates as dd.MM.yyyy. A missing court document date becomes an empty string, while the
        /// continuation date is always formatted.
        /// </summary>
        private Продление[] getProlongations(IEnumerable<GARTARO.Domain.Procedures.ProcedureContinueInfo> list)
        {


            List<Продление> procedureExtends = new List<Продление>();
            foreach (var item in list)
            {
                Продление procedureExtend = new Продление();
                // ToString("dd.MM.yyyy") still uses the current culture's date separator, because
                // '.' in a custom format is the date separator placeholder.
                procedureExtend.Дата_судебного_акта = item.CourtDocDate.HasValue? item.CourtDocDate.Value.ToString("dd.MM.yyyy"):"";
                procedureExtend.Дата_продления = item.ProcedureContinueDate.ToString("dd.MM.yyyy");
                procedureExtends.Add((procedureExtend));
            }

            return procedureExtends.ToArray();
        }
        #endregion

        #region Обжалования   Appeals
        /// <summary>
        /// Maps each entry of the appeals JSON column one to one onto a Жалоба. An empty list is
        /// returned when the JSON gives null or no entries.
        /// </summary>
        public List<Жалоба> GetAppealsInfo(DataSet.ManagerProcedureRow procedureInfo)
        {

            List<Жалоба> appealList = new List<Жалоба>();
            // The JSON must hold an array of objects whose property names match AppealsJson, or
            // JavaScriptSerializer throws.
            var json2 = new JavaScriptSerializer().Deserialize<List<AppealsJson>>(procedureInfo.appeals);
            if (json2 != null && json2.Count > 0)
            {
                foreach (var row in json2)
                {

                    Жалоба appeal = new Жалоба
                    {
                        Документ_по_итогам = row.НомерДокументаПоИтогам,
                        Заявитель = row.СведенияОЗаявителе,
                        Содержание = row.СодержаниеЖалобы,
                        Квалификация = row.Статья,
                        Рассмотрение = new РассмотревшаяОрганизация
                        {
                            Организация = row.СведенияОРассмотрении,
                            Дата = row.ДатаРассмотрения,
                            Решение = row.ПриятоеРешение
                        },
                        Сведения_о_пересмотре = row.СведенияОПересмотре
                    };
                    appealList.Add(appeal);
                }
            }
            return appealList;
        }

        #endregion

        #region Реестродержатель
        /// <summary>
        /// Builds the register holder block. A separate owner contact is used when the procedure
        /// has one. Otherwise the manager is the holder, and only in that case is the manager's
        /// insurance added. The contract number and date are always null.
        /// </summary>
        public Реестр GetRegisterholderInfo(DataSet.ManagerProcedureRow procedureInfo)
        {
            //реестродержатель

            Реестр register_struct;
            if (!procedureInfo.Isowner_contact_idNull())
            {
                // Requires the owner contact id to resolve to a contact row.
                ContactDS.ContactRow ord = ContactBO.GetById(procedureInfo.owner_contact_id, null).Contact[0];

                var ordLn = ord.lastname;
                // Each optional name part carries its own leading space, and null parts add
                // nothing when concatenated. For example, last "L", first "F" and a null middle
                // name give "L F".
                var ordFn = ord.IsfirstnameNull() ? null : " " + ord.firstname;
                var ordMn = ord.IsmiddlenameNull() ? null : " " + ord.middlename;
            
                
                register_struct = new Реестр
                {
                  ФИО = ordLn + ordFn + ordMn,
                  Адрес = (ord.Isa_addressNull() ? null : ord.a_address),
                  Номер_договора = null,
                  Дата_договора = null

              };
            }
            else
            {

                // Fallback holder: the procedure's manager. Its row must exist.
                ManagerDS.ManagerRow man = ManagerBO.GetById(procedureInfo.manager_id).Manager[0];
                string manLn = man.lastname;
                string manFn = man.IsfirstnameNull() ? null : " " + man.firstname;
                string manMn = man.IsmiddlenameNull() ? null : " " + man.middlename;


                register_struct = new Реестр
                {
                    ФИО = manLn + manFn + manMn,
                    Адрес = man.Isa_addressNull() ? null : man.a_address,                    
                    Номер_договора = null,
                    Дата_договора = null,
                    Страхование = new Страхование
                    {
                        Страховщик = man.Isensurence_nameNull() ? null : man.ensurence_name,
                        ИНН = null, // здесь пока нет ИНН
                        Договор = man.Isensurence_numberNull() ? null : man.ensurence_number
                    }
                };
            }
            

            return register_struct;
        }

        /// <summary>
        /// Preview register holder. It reloads the procedure row by id and builds a name in the
        /// instrumental case plus an address. For the manager it also picks one of the manager's
        /// addresses by default_post_address.
        /// </summary>
        public Реестр GetRegisterholderInfoForPreview(Guid manprocId)
        {
            string holderFullName = string.Empty;
            string holderAddress = string.Empty;

            var procedureInfo = ManagerProcedureBO.GetByManProcId(manprocId).ManagerProcedure[0];
            if (procedureInfo.Isowner_contact_idNull())
            {
                ManagerDS manager = ManagerBO.GetById(procedureInfo.manager_id);
                ManagerDS.ManagerRow managerRow = manager.Manager[0];

                holderFullName = StrUtil.FullName(managerRow.firstname, managerRow.middlename, managerRow.lastname);
                // The result is the manager type text, lowercased and declined to the instrumental
                // case, then the instrumental full name and a closing period, e.g. "<type>
                // <name>.".
                holderFullName = string.Format("{0} {1}.", StrUtil.GetTextToPadezh(DBCommon.GetManagerTypeText(procedureInfo.procedure_id).ToLower(), Padezh.Творительный), Ext.GetFIOToPadezh(holderFullName, Padezh.Творительный, !managerRow.sex));

                // 0 selects the a_* address fields and 1 the h_* fields, both composed with the
                // с_приставкой form. 2 takes c_address as stored, and any other value gives an
                // empty address.
                switch (managerRow.default_post_address)
                {
                    case 0:
                        holderAddress = StrUtil.Address(managerRow.a_index, managerRow.a_region, managerRow.a_city, managerRow.a_address, StrUtil.AddressForm.с_приставкой);
                        break;
                    case 1:
                        holderAddress = StrUtil.Address(managerRow.h_index, managerRow.h_region, managerRow.h_city, managerRow.h_address, StrUtil.AddressForm.с_приставкой);
                        break;
                    case 2:
                        holderAddress = managerRow.c_address;
                        break;
                    default:
                        holderAddress = string.Empty;
                        break;
                }
            }
            else
            {
                var holder = ContactBO.GetById(procedureInfo.owner_contact_id, null);
                ContactDS.ContactRow managerRow = holder.Contact[0];

                // The period is appended before declension, so when the name is declined below the
                // period is part of the string passed in.
                holderFullName = string.Format("{0}.", managerRow.ContactFullName);
                // Only contacts whose type_id equals one of these two fixed ids get their name
                // declined; the others keep ContactFullName with a period unchanged.
                if (managerRow.type_id == Util.ConvertLongToGuid(3) || managerRow.type_id == Util.ConvertLongToGuid(1))
                    holderFullName = Ext.GetFIOToPadezh(holderFullName, Padezh.Творительный, !managerRow.sex);

                holderAddress = StrUtil.Address(managerRow.post_index, managerRow.region1, managerRow.city, managerRow.a_address, StrUtil.AddressForm.с_приставкой);
            }
          
        
            // The preview holder has only a name and an address; the contract fields and insurance
            // stay unset.
            return new Реестр
            {
                ФИО = holderFullName,
                Адрес = holderAddress,                
            };
        }

        #endregion

        #region Формирование реестра
    
            /// <summary>
            /// True only when procType is exactly "РИ" and ogrnip is non-empty; every other
            /// procType gives false whatever ogrnip holds.
            /// </summary>
            public bool GetIndividual(string procType, string ogrnip)
            {
                if (procType == "РИ")
                {
                    return (!string.IsNullOrEmpty(ogrnip));
                }
                else return false;
            }

            /// <summary>
            /// Builds the registry formation block. registry_report_data JSON, when present,
            /// supplies the notification text and the counts entered by hand. Counts not given
            /// there are reported as -1, except the total of reviewed claims, which is computed
            /// instead. The publication data, registry closing date, included creditor count and
            /// claim sum are always computed from the database.
            /// </summary>
            public Информация_о_формировании_реестра GetCreditorRegistryClaimForPreview(DataSet.ManagerProcedureRow manProcRow, 
                GARTARO.Data.ProcedureDS.ProcedureRow procRow, bool isPhysical)
            { 

                // A null result means no JSON data was stored; each field below then takes its
                // computed or -1 value.
                var dataForBankrupt = new JavaScriptSerializer().Deserialize<GARTARO.Domain.Procedures.RegistryReportDataForBD>(manProcRow.registry_report_data);
                Информация_о_формировании_реестра result = new Информация_о_формировании_реестра();

                result.Публикация = getPublicationData(manProcRow);

                // Any deserialized object wins, even when its NotificationCreditorsText is empty,
                // so the computed text is used only when there is no JSON data.
                result.Уведомление_кредиторов = dataForBankrupt != null ? dataForBankrupt.NotificationCreditorsText : getNotificationCreditorsData(manProcRow);

                result.Дата_закрытия_реестра = getRegistryDateClosed(manProcRow);

                // Non-empty strings are converted with Convert.ToInt32, so they must be valid
                // integers. Missing data or empty strings give -1.
                result.Заявлено_и_рассмотрено_возражений = dataForBankrupt != null && !String.IsNullOrEmpty(dataForBankrupt.DeclaredAndReviewed) ? Convert.ToInt32(dataForBankrupt.DeclaredAndReviewed) : -1;
                result.Принято_решений_о_включении = dataForBankrupt != null && !String.IsNullOrEmpty(dataForBankrupt.DecisionsWereMadeToInclude) ? Convert.ToInt32(dataForBankrupt.DecisionsWereMadeToInclude) : -1;
                result.Принято_решений_об_отказе = dataForBankrupt != null && !String.IsNullOrEmpty(dataForBankrupt.DecisionToRefuse) ? Convert.ToInt32(dataForBankrupt.DecisionToRefuse) : -1;
                result.Всего_рассмотрено_заявленных_требований = -1;
                
                // A non-empty TotalReviewedClaim is used as is. When the data or the field is
                // null, the count is computed as of now. When the field is an empty string,
                // neither branch runs and -1 remains.
                if (dataForBankrupt != null && !String.IsNullOrEmpty(dataForBankrupt.TotalReviewedClaim))
                {
                    result.Всего_рассмотрено_заявленных_требований = Convert.ToInt32(dataForBankrupt.TotalReviewedClaim);
                }
                else if (dataForBankrupt == null || dataForBankrupt.TotalReviewedClaim == null)
                {
                    result.Всего_рассмотрено_заявленных_требований = CreditorClaimBO.GetTotalIncludeClaimCountByDate(manProcRow.manproc_id, DateTime.Now);
                }
             
                result.Количество_кредиторов_включенных_в_реестр = getIncludeCreditorCountInRegistry(manProcRow);
                result.Общая_сумма_требований = getIncludeClaimSumInRegVal(manProcRow);

                return result;
            }

            /// <summary>
            /// Fills the newspaper and ЕФРСБ publication details. Every absent value becomes an
            /// empty string, not null. Dates use the current culture's short date format.
            /// </summary>
            private Информация_о_публикации getPublicationData(DataSet.ManagerProcedureRow manProcRow)
            {
                Guid newspaperId = Guid.Empty;
                // Guid.Empty is passed to GetContactName when no newspaper is linked.
                if (!manProcRow.Isnewspaper_contact_idNull())
                    newspaperId = manProcRow.newspaper_contact_id;

                Информация_о_публикации result = new Информация_о_публикации();

                result.Название_газеты = ContactBO.GetContactName(newspaperId, true, true);
                result.Номер_газеты = string.Empty;
                result.Номер_объявления = string.Empty;
                result.Дата_объявлениея = string.Empty;
                result.Номер_публикации_ЕФРСБ = string.Empty;
                result.Дата_объявления_ЕФРСБ = string.Empty;

                if (!manProcRow.Isnewspaper_noNull()) result.Номер_газеты = manProcRow.newspaper_no;
                if (!manProcRow.Isposter_noNull()) result.Номер_объявления = manProcRow.poster_no;
                if (!manProcRow.Ispublication_dateNull()) result.Дата_объявлениея = manProcRow.publication_date.ToShortDateString();
                if (!manProcRow.Isfedresurs_numberNull()) result.Номер_публикации_ЕФРСБ = manProcRow.fedresurs_number;
                if (!manProcRow.Isfedresurs_dateNull()) result.Дата_объявления_ЕФРСБ = manProcRow.fedresurs_date.ToShortDateString();

                return result;
            }

            /// <summary>
            /// Returns the completion date and document body of the notification action for
            /// competitive proceedings, observation and debt restructuring; each of these types has
            /// its own action id. Other procedure types return an empty string at once. Debt
            /// restructuring with no completed notification falls back to a sentence that counts
            /// notified creditors.
            /// </summary>
            private string getNotificationCreditorsData(DataSet.ManagerProcedureRow manProcRow)
            {
                Guid actionId = Guid.Empty;
                string notificationCreditorsData = string.Empty;
                switch (OBVEVO.Data.DBCommon.GetProcedureType(manProcRow.procedure_id))
                {
                    case ManagerProcedureType.CompetitiveProceedingsNew:
                        actionId = Util.ConvertLongToGuid(1146);
                        break;
                    case ManagerProcedureType.ObservationNew:
                        actionId = Util.ConvertLongToGuid(1162);
                        break;
                    case ManagerProcedureType.DebtRestructuring:
                        actionId = Util.ConvertLongToGuid(1011);
                        break;
                    default:
                        return notificationCreditorsData;
                }

                var statH = ActionStatusBO.GetByID(manProcRow.manproc_id, actionId);
                if (statH.ActionStatus.Count > 0)
                {
                    var statRow = statH.ActionStatus[0];
                    // Text is produced only when the action is marked done and has a date; the
                    // document body is then appended after a space.
                    if (statRow.done_action && !statRow.Isdone_dateNull())
                    {
                        notificationCreditorsData += statRow.done_date.ToShortDateString();
                        if (!statRow.Isdocument_bodyNull())
                        {
                            if (!string.IsNullOrEmpty(notificationCreditorsData)) notificationCreditorsData += " ";
                            notificationCreditorsData += statRow.document_body;
                        }
                    }
                }

                // The procedure type is looked up a second time here, and the fallback applies
                // only to debt restructuring when no notification text was found.
                if (DBCommon.GetProcedureType(manProcRow.procedure_id) == ManagerProcedureType.DebtRestructuring && string.IsNullOrEmpty(notificationCreditorsData))
                {
                    int notifiedCreditors = Convert.ToInt32(getIncludeCreditorCountInRegistry(manProcRow));
                    // GetNumEnding picks one of the three forms according to the creditor count,
                    // and the count is then put into the {0} slot.
                    string ending = StringUtils.GetNumEnding(notifiedCreditors, new string[] { "Уведомлен {0} кредитор", "Уведомлены {0} кредитора", "Уведомлены {0} кредиторов" });
                    return string.Format(ending, notifiedCreditors);
                }
                else
                    return notificationCreditorsData;
            }

            /// <summary>
            /// DateTime.MinValue from GetRegistryDateClosed means there is no closing date, and an
            /// underline placeholder is shown instead. Other dates use the current culture's long
            /// date pattern "D".
            /// </summary>
            private string getRegistryDateClosed(DataSet.ManagerProcedureRow manProcRow)
            {
                DateTime registryDateClosed = ManagerProcedureBO.GetRegistryDateClosed(manProcRow);
                if (DateTime.Equals(registryDateClosed, DateTime.MinValue)) return string.Format("__________________");
                else return registryDateClosed.ToString("D");
            }

            /// <summary>
            /// Counts the creditors included in the registry. For competitive proceedings and debt
            /// restructuring the count is taken at the date of the first completed first creditor
            /// meeting, and it is -1 when no such meeting is done. For observation and external
            /// management it is taken as of now. Every other procedure type gives -1.
            /// </summary>
            private int getIncludeCreditorCountInRegistry(DataSet.ManagerProcedureRow manProcRow)
            {
                DateTime registryDate = DateTime.Now;
                int includeCreditorCountInRegistry = -1;

                switch (DBCommon.GetProcedureType(manProcRow.procedure_id))
                {
                    case ManagerProcedureType.CompetitiveProceedingsNew:
                    case ManagerProcedureType.DebtRestructuring:
                        var assH = AssemblyBO.GetFirstDoneAssembly(manProcRow.manproc_id, AssemblyType.FirstCreditorMeet);
                        if (assH.Assembly.Count > 0)
                        {
                            var assRow = assH.Assembly[0];
                            registryDate = assRow.assembly_date;
                            includeCreditorCountInRegistry = (int)CreditorRegistryBO.GetIncludedCreditorCountByDate(manProcRow.manproc_id, registryDate);
                        }
                        break;
                    case ManagerProcedureType.ObservationNew:
                    case ManagerProcedureType.ExternalManagementNew:
                        registryDate = DateTime.Now;
                        includeCreditorCountInRegistry = (int)CreditorRegistryBO.GetIncludedCreditorCountByDate(manProcRow.manproc_id, registryDate);
                        break;
                }

                return includeCreditorCountInRegistry;
            }

            /// <summary>
            /// Sums the claims included in the registry at the date of the first completed first
            /// creditor meeting, whatever the procedure type. Without such a meeting it returns
            /// decimal.MinusOne.
            /// </summary>
            private decimal getIncludeClaimSumInRegVal(DataSet.ManagerProcedureRow manProcRow)
            {
                DateTime registryDate = DateTime.Now;
                decimal includeClaimSumInRegVal = decimal.MinusOne;

                var assH = AssemblyBO.GetFirstDoneAssembly(manProcRow.manproc_id, AssemblyType.FirstCreditorMeet);
                if (assH.Assembly.Count > 0)
                {
                    var assRow = assH.Assembly[0];
                    registryDate = assRow.assembly_date;
                    includeClaimSumInRegVal = CreditorRegistryBO.GetClaimSummByDateForReportNandRD(manProcRow.manproc_id, registryDate);
                }

                return includeClaimSumInRegVal;
            }
      #endregion

        #region План и ФПУ
        /// <summary>
        /// Lists registry claims for the restructuring plan. The list is empty unless
        /// rd_plan_is_approved is set. The queue table is built as of now using the registry
        /// settings, and each queue item that passes the filter adds lines through
        /// getMessagePartCantakevalues.
        /// </summary>
        public Информация_о_плане_реструктуризации GetRestructuringInfo(DataSet.ManagerProcedureRow manProcRow)
        {
            List<Информация_о_требовании> part_message_list = new List<Информация_о_требовании>();
            
            Информация_о_плане_реструктуризации result = new Информация_о_плане_реструктуризации();
            result.План_утвержден = manProcRow.rd_plan_is_approved;
            if (result.План_утвержден)
            {
                DateTime registryDate = DateTime.Now;

                RegistryTotalsArgs args = new RegistryTotalsArgs(manProcRow.manager_id, manProcRow.procedure_id, manProcRow.deptor_id);
                // The registry-off flag and the four advanced queue settings are copied into the
                // arguments, so the queue table follows the same configuration as the registry
                // itself.
                args.RegistryOff = Settings.Instance.ARegistryOff;
                args.InitAdvancedQueue(Settings.Instance.AdvancedQueue1, Settings.Instance.AdvancedQueue2, Settings.Instance.AdvancedQueue3, Settings.Instance.AdvancedQueue4);
                List<QueueItem> t = RegistryFacade.GetQueueTable(args, registryDate, false, manProcRow.deptor_id, true);
                foreach (var item in t)
                {
                    // An item with a non-zero Number always passes. An item with Number 0 passes
                    // only when OurQueue.Unsecured_Claims is also 0 and its Include is non-zero.
                    if (item.Number != 0 || (item.Number == (int)OurQueue.Unsecured_Claims && item.Include != 0))
                        getMessagePartCantakevalues(part_message_list, item);

                }
            }

            result.Список_требований = part_message_list.ToArray();
            return result;
        }

        /// <summary>
        /// Adds lines for one queue item. FPU and Management items become a single line with the
        /// item's Sum, part 0, no creditor name and zero repayment. Other items give one line per
        /// claim, with the item's Include as the part. A claim with Status 1 reports Cancel as both
        /// its claim and repayment sums; any other claim reports Sum as the claim and Cancel as the
        /// repayment.
        /// </summary>
        private void getMessagePartCantakevalues(List<Информация_о_требовании> part_message_list, QueueItem Field)
        {
            if (Field.Number == (int)OurQueue.FPU || Field.Number == (int)OurQueue.Management)
            {
                Информация_о_требовании messagePart = new Информация_о_требовании
                {
                    Номер_очереди = Field.Number,
                    Часть_очереди = 0,
                    Наименование_кредитора = string.Empty,
                    Сумма_требования = Field.Sum,
                    Сумма_погашения = 0,
                    Плановая_дата_погашения = null,
                    Фактическая_дата_погашения = null,
                };
                part_message_list.Add(messagePart);
            }
            else
            {
                foreach (var claim in Field.Claims)
                {
                    // Для кредиторов с notPaid=1(Прекращено на сумму 0,00)  и totalCanceled = 0,00 (Удовлетворено 0,00) не выводим строчку
                    if (claim.Status != 1 || claim.Cancel != 0)
                    {
                        Информация_о_требовании messagePart = new Информация_о_требовании
                        {
                            Номер_очереди = Field.Number,
                            Часть_очереди = Field.Include,
                            Наименование_кредитора = claim.Name,
                            Сумма_требования = claim.Status == 1 ? claim.Cancel : claim.Sum,
                            //шоб суммы в строчках совпадали с полями Итого.

                            Сумма_погашения = claim.Cancel,
                            Плановая_дата_погашения = null,
                            Фактическая_дата_погашения = null,
                        };
                        part_message_list.Add(messagePart);
                    }
                }
            }
        }
      #endregion   

        #region Меры (Сеты)

        /// <summary>
        /// Lists the measures taken. First come the measures stored as JSON in the procedure's
        /// measure column, in their stored order. Then comes one "Иные меры" entry per outgoing
        /// letter flagged for the report and falling in the period from the procedure's start to
        /// now. Each such entry's result text is built from the replies to that letter.
        /// </summary>
        public Информация_о_мере[] GetMeasuresInfo(DataSet.ManagerProcedureRow manProcRow)
        {
            List<Информация_о_мере> measures_list = new List<Информация_о_мере>();

            // A null deserialization result skips the JSON measures, and only the mail-based
            // entries are added.
            var MeasureJson = new JavaScriptSerializer().Deserialize<List<Model.Procedures.MeasureInfo>>(manProcRow.measure);
            if (MeasureJson != null)
            {
                foreach (var row in MeasureJson)
                {
                    Информация_о_мере prof = new Информация_о_мере { 
                        Дата_принятой_меры = row.ДатаПринятойМеры,
                        Вид_меры = row.ВидМеры,
                        Принятая_мера = row.ПринятаяМера,
                        Результат = row.Результат
                    };
                    measures_list.Add(prof);
                }
            }

            DateTime dateCutOff;
            // The period starts at the resolution date when it is known and otherwise at
            // procedure_start.
            if (manProcRow.Isproc_start_resoluteNull()) 
                dateCutOff = manProcRow.procedure_start;
            else
                dateCutOff = manProcRow.proc_start_resolute;

            List<GARTARO.Data.MailOutDS.MailOutRow> mailOutList = MailOutBO.GetByManProcIdAndDatePeriodAndIncludeReport(manProcRow.manproc_id,
                                                                                                                        dateCutOff, DateTime.Now, true).MailOut.ToList();
            if (mailOutList.Count > 0)
            {
                // The debtor info is fetched once as object, because composeMailInfo reads its
                // properties by name through reflection.
                object deptorInfo = DeptorBO.GetDebtorInfo(manProcRow.deptor_id);
                // All incoming letters flagged for the report are loaded once and then matched to
                // each outgoing letter inside composeMailInfo.
                List<GARTARO.Data.MailDS.MailInRow> mailInList = MailInBO.GetByManProcIdAndIncludeReport(manProcRow.manproc_id, true).MailIn.ToList();

                foreach (var mailOut in mailOutList)
                {
                    Информация_о_мере prof = new Информация_о_мере();

                    if (mailOut.Issend_dateNull()) prof.Дата_принятой_меры = null;
                    else prof.Дата_принятой_меры = mailOut.send_date;
                    prof.Вид_меры = "Иные меры";
                    // The letter's own report_string is preferred; document_name is used when that
                    // text is empty or whitespace.
                    if (string.IsNullOrWhiteSpace(mailOut.report_string)) prof.Принятая_мера = mailOut.document_name;
                    else prof.Принятая_мера = mailOut.report_string;
                    prof.Результат = composeMailInfo(mailOut, mailInList, deptorInfo);

                    measures_list.Add(prof);
                }
            }

            return measures_list.ToArray();
        }

        /// <summary>
        /// Возвращает строку с информацией о получении ответа на запрос
        /// </summary>
        /// <param name="queryMail">Почта исходящая</param>
        /// <param name="mailList">Все почты</param>
        /// <param name="deptorInfo">Информация о должнике (нужен object для того, чтобы можно было вызывать рефлексию)</param>
        /// <returns></returns>
        private string composeMailInfo(GARTARO.Data.MailOutDS.MailOutRow queryMail, List<GARTARO.Data.MailDS.MailInRow> mailList, object deptorInfo)
        {
            // Replies are matched to the outgoing letter through reply_id = mail_id. Each reply
            // flagged include_report adds a fragment. Several fragments are appended one after
            // another with no separator between them.
            StringBuilder strData = new StringBuilder();

            //берем список ответов (у исходящей в запросе, которая нам пришла)
            var mailInList = mailList.Where(m => (!m.Isreply_idNull()) && (m.reply_id == queryMail.mail_id)).ToList();
            // The sender name carries over between loop passes but is assigned again on every
            // included reply before it is used.
            string removeFullName = string.Empty;

            // The runtime type of deptorInfo must expose the string properties read below, since
            // GetProperty returns null for a missing name and GetValue would then throw.
            Type deptorType = deptorInfo.GetType();
            foreach (var mailIn in mailInList)
            {
                if (mailIn.include_report)
                {
                    // With no request type, the reply's sender, declined to the genitive case,
                    // names who answered.
                    if (queryMail.Istype_requestNull())
                        removeFullName = StringUtils.GetTextToPadezh(mailIn.sender, Padezh.Родительный);
                    else
                    {
                        // type_request holds the enum's integer as text, so it is compared with
                        // that number's string form.
                        if (queryMail.type_request == ((int)GARTAROMailType.Garbage).ToString()) //кому письма
                            removeFullName = (string)deptorType.GetProperty("полноеИмяРодПадеж").GetValue(deptorInfo, null);
                        else if (queryMail.type_request == ((int)GARTAROMailType.Bankery).ToString()) // банкам
                        {
                            // For bank requests the debtor's short name is used, followed by the
                            // head's name in the genitive case when one is known.
                            removeFullName = (string)deptorType.GetProperty("сокрИмя").GetValue(deptorInfo, null);
                            string headName = (string)deptorType.GetProperty("рукИмя").GetValue(deptorInfo, null);
                            if (!string.IsNullOrEmpty(headName))
                                removeFullName = removeFullName + ", " + Ext.GetFIOToPadezh(headName, Padezh.Родительный, false);
                        }
                        else
                            removeFullName = StringUtils.GetTextToPadezh(mailIn.sender, Padezh.Родительный);
                    }
                    

                    // Without a receipt date, a reply with no report text gives a generic
                    // "received from" sentence; otherwise its trimmed text is used as is.
                    if (mailIn.Isreceipt_dateNull())
                    {
                        //указанно содержимое вручную 
                        if (mailIn.Isreport_stringNull() || string.IsNullOrEmpty(mailIn.report_string))
                            strData.AppendFormat("Получен ответ от {0}", removeFullName);
                        else
                            strData.Append(mailIn.report_string.Trim());
                    }
                    else
                    {
                        //указанно содержимое вручную
                        if (mailIn.Isreport_stringNull())
                            strData.AppendFormat("{0} получен ответ от {1}", mailIn.receipt_date.ToShortDateString(), removeFullName);
                        else
                        {
                            //регуляркой пытаемся удалить дактуиндексацию
                            // Проблемы с пересылкой полной даты могут повлечь за собой неправильный разбор ответа, 
                            //который будет напечатан в следующем отчете.

                            string s = string.Empty;
                            // Report strings of length 0 or 1 are used unchanged; longer ones have
                            // a leading date stripped and their first letter lowercased.
                            if (mailIn.report_string.Length > 1)
                            {
                                // The pattern is anchored at the start, so only a date in
                                // dd.MM.yyyy form at the very beginning is removed; dates later in
                                // the text stay.
                                Regex r = new Regex(@"^\d\d\.\d\d\.\d\d\d\d");
                                string b = mailIn.report_string;
                                if (r.Match(mailIn.report_string).Success)
                                    b = r.Replace(b, "").Trim();
                                // For example, a text that starts with a date followed by "Ответ
                                // получен" becomes "ответ получен", so it reads naturally after
                                // the receipt date added below.
                                if (b.Length > 1)
                                    s = b.Substring(0, 1).ToLower() + b.Substring(1, b.Length - 1);
                                else
                                    s = b;
                            }
                            else
                                s = mailIn.report_string;
                            // Each fragment starts with the receipt date in the current culture's
                            // short format, followed by the cleaned text.
                            strData.AppendFormat("{0} {1}", mailIn.receipt_date.ToShortDateString(), s.Trim());
                        }
                    }
                }
            }
            // An empty string is returned when no reply to the letter is flagged for the report.
            return strData.ToString();
        }

        #endregion
    }
}
