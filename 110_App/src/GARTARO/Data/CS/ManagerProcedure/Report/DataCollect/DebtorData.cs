/*
 * Builds the debtor section of a manager procedure report. Collect loads the debtor row and fills
 * the identity fields. It then branches on whether the debtor is an individual: individuals get a
 * genitive name, a registration address and any previous names, while organisations get legal and
 * postal addresses. Bank cards and bank accounts are attached last, and both are judged against an
 * optional report date, so a closing or blocking dated after it does not show. The account path
 * loads the procedure's account data, posted transactions and property account items once, hands
 * them to the balance computation for each account, and sorts the result with the base account
 * first.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using OBVEVO.Domain.PersonalProperty;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;
using OBVEVO.Domain.Declension;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using AmaCore;
using DataAccess;
using CreditorRegistry;
using PersonalPropertyReports;
using App.Mail.Tracking;
using App.Formats2;
using AppointmentSync;
using DataSync;
using App.Data4;
using Dialogs2;
using Accounting;

namespace GARTARO.Data.CS.ManagerProcedure.Report.DataCollect
{
    /// <summary>
    /// Вспомогательный класс в целях вызова необходимых процедур, обращений к базе данных
    /// </summary>
    class DebtorData
    {
        /// <summary>
        /// Получение объекта с информация о должнике
        /// </summary>
        public static Должник Collect(Guid manProcId, Guid debtorId, Guid procedureTypeId, DateTime? dateReport = null)
        {
            DebtorTable Debtor = PersonRecordLoader.LoadByGuid(debtorId);
            // With no debtor row the section is not built, and the caller gets null instead of an
            // exception.
            if (Debtor.Debtor.Count == 0) return null;
            // This decides which branch below fills the name and address fields.
            bool isPhisique = DebtorRepository.IsIndividualDebtor(Debtor.Debtor[0]);
            // The asset type is read only in the legal-entity branch, where it decides whether the
            // legal address starts with the postal index.
            RecordHelper.OwnershipType2 procType = RecordHelper.FindAssetType(procedureTypeId, null);

            var debtor = Debtor.Debtor[0];


            // Nullable columns are checked with Is...Null before they are read, because typed
            // DataRow getters throw on DBNull. The entrepreneur flag is true only for an
            // individual whose ISIP column is not null and whose OGRNIP is not empty.
            Должник a = new Должник
            {
                Наименование = debtor.FULLNAME,
                Сокращенное_наименование = debtor.DEBTORNAME,
                Наименование_без_предыдущего_ФИО = debtor.FULLNAME,
                ИНН = !debtor.IsINNNull() ? debtor.INN : null,
                ОКВЭД = !debtor.IsOKVEDNull() ? debtor.OKVED : null,
                Категория = !debtor.IsCATEGORYNull() ? debtor.CATEGORY : null,
                СНИЛС = !debtor.IsSNILSNull() ? debtor.SNILS : null,
                Дата_рождения = !debtor.IsBIRTHDATENull() ? DateFormatter.FormatDate(debtor.BIRTHDATE) : null,
                Место_рождения = !debtor.IsBIRTHPLACENull() ? debtor.BIRTHPLACE : null,
                Индивидуальный_предприниматель = isPhisique && !debtor.IsISIPNull() && !String.IsNullOrEmpty(debtor.OGRNIP)
            };

            if (isPhisique)
            {
                // The declined full name gives the genitive form used in report phrases.
                DeclensionFIOInfo fio = FioDeclensionFormatter.DeclineFioInfo(debtor, null, null);
                a.НаименованиеРод = DeclensionExtensions.DeclineFullName(fio, Padezh.Genitive);
                a.Юридический_адрес = GetFormulationAdressForPhysical(debtor);
                
                // If a previous name exists, only Наименование gets it appended, so
                // Наименование_без_предыдущего_ФИО keeps the bare FULLNAME; for example "X" with
                // previous name text "Y" becomes "X (Y)".
                var prevFio = GetFormulationPreviousFIO(debtor);
                if (!string.IsNullOrEmpty(prevFio))
                {
                    a.Наименование = $"{a.Наименование} ({prevFio})";
                }
            }
            else
            {
                // For organisations the short name is used as the genitive form without
                // declension.
                a.НаименованиеРод = debtor.DEBTORNAME;
                string index = null;
                // Only Primary and Secondary asset types put the legal index in front of the
                // address; for other types the address starts at the region.
                if (procType == RecordHelper.OwnershipType2.Primary || procType == RecordHelper.OwnershipType2.Secondary)
                {
                    index = !debtor.IsLEGALINDEXNull() ? debtor.LEGALINDEX : null;
                    
                }
                a.Юридический_адрес = TextUtils.JoinWithSeparators(index,
                     !debtor.IsLEGALREGIONNull() ? debtor.LEGALREGION : null,
                     !debtor.IsLEGALCITYNull() ? debtor.LEGALCITY : null,
                     !debtor.IsLEGALADDRESSNull() ? debtor.LEGALADDRESS : null);

                // The postal address never includes an index, so null is passed in its place.
                a.Почтовый_адрес = TextUtils.JoinWithSeparators(null,
                     !debtor.IsPOSTALREGIONNull() ? debtor.POSTALREGION : null,
                     !debtor.IsPOSTALCITYNull() ? debtor.POSTALCITY : null,
                     !debtor.IsPOSTALADDRESSNull() ? debtor.POSTALADDRESS : null);

            }

            // Both lists honour dateReport; accounts also need manProcId for balance lookups.
            a.Банковские_карты_должника = GetDebtorBankCards(debtorId, dateReport);
            a.Счета_должника = GetDebtorBankAccounts(manProcId, debtorId, dateReport);

            return a;
        }


        /// <summary>
        /// Loads the debtor and procedure type from the procedure and collects with no report date,
        /// so card states are current and all accounts are listed. Any
        /// failure is wrapped with a common message, and the original error is kept as the inner
        /// exception.
        /// </summary>
        public static Должник Collect(Guid manProcId)
        {
            try
            {
                ManagerProcedureDataSet MPDebtorDS = ProcedureService.LoadByIdentifier(manProcId);
                // Only the first procedure-debtor row is used; an empty table throws here and is
                // wrapped by the catch below.
                var MPDebtor = MPDebtorDS.ManagementProcedureDebtor[0];
                var debtorId = MPDebtor.DEBTORID;
                var procedureTypeId = MPDebtor.PROCEDURETYPEID;

                return Collect(manProcId, debtorId, procedureTypeId);
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при сборе данных о должнике", ex);
            }
        }

        

        /// <summary>
        /// Формирование строки для блока адреса в секции данных о должнике для Физических/Юр. лиц
        /// </summary>
        private static string GetFormulationAdressForPhysical(DebtorTable.DebtorRow debtorRow)
        {
            // Null registration address fields are passed to JoinParts as null, as in the
            // legal-entity branch in Collect.
            string result = TextUtils.JoinParts(debtorRow.IsLEGALINDEXNull() ? null : debtorRow.LEGALINDEX,
                    debtorRow.IsLEGALREGIONNull() ? null : debtorRow.LEGALREGION,
                    debtorRow.IsLEGALCITYNull() ? null : debtorRow.LEGALCITY,
                    debtorRow.IsLEGALADDRESSNull() ? null : debtorRow.LEGALADDRESS,
                    TextUtils.JoinMode.Standard);
            // When all registration parts are empty, the text falls back to the actual place of
            // residence, filled from POSTALREGION only, or a blank line when that is null.
            if (string.IsNullOrEmpty(result))
            {

                if (debtorRow.IsPOSTALREGIONNull())
                    result = string.Format("Фактическое место жительства: ______________", Array.Empty<object>());
                else
                    result = string.Format("Фактическое место жительства: {0}", debtorRow.POSTALREGION);
            }
            else result = string.Format("Регистрация по месту жительства: {0}", result);
            // Examples: registration parts "A, B" give "Регистрация по месту жительства: A, B";
            // empty parts with POSTALREGION "R" give "Фактическое место жительства: R".
            return result;
        }

        /// <summary>
        /// Получение строки о предыдущем ФИО должника в формате ФИО (ФИО_Род)
        /// </summary>
        private static string GetFormulationPreviousFIO(DebtorTable.DebtorRow debtorRow)
        {
            // The result stays empty when there is no change list, so Collect leaves the name
            // unchanged.
            string prevFIO = string.Empty;
            OBVEVO.Domain.Debtor.DebtorFIO debtorFIO = new OBVEVO.Domain.Debtor.DebtorFIO();
            debtorFIO.Lastname = debtorRow.LASTNAME;
            debtorFIO.Firstname = debtorRow.FIRSTNAME;
            debtorFIO.Middlename = debtorRow.MIDDLENAME;
            if (!debtorRow.IsFIOCHANGELISTNull())
            {
                System.Web.Script.Serialization.JavaScriptSerializer js = new System.Web.Script.Serialization.JavaScriptSerializer();
                // FIOCHANGELIST holds a JSON array of former names, and it is formatted together
                // with the current name built above.
                List<OBVEVO.Domain.Debtor.DebtorFIO> lstPrevFio = js.Deserialize<List<OBVEVO.Domain.Debtor.DebtorFIO>>(debtorRow.FIOCHANGELIST);
                prevFIO = DebtorNameFormatter.FormatCountAndNames(debtorFIO, lstPrevFio, false);
            }
            return prevFIO;
        }
        /// <summary>
        /// Maps each stored card of the debtor to a report row. With a report date, a closed or
        /// blocked card whose UpdatedAt is later than that date is still shown as active, because
        /// it had not changed yet on that date. Without a report date, status alone decides. An
        /// unlisted status leaves the state empty, giving "Банковская карта " with nothing after
        /// it.
        /// </summary>
        internal static Карта[] GetDebtorBankCards(Guid debtorId,
     DateTime? dateReport   = null)
        {
            DebtorBankCardDataSet DebtorBankCard = AppointmentSync.RecordStore.LoadById(debtorId, null);
            List<Карта> cards = new List<Карта>();
            // No cards gives an empty array, not null.
            if (DebtorBankCard.DebtorBankCardTable.Count == 0) return cards.ToArray();
            foreach (var card in DebtorBankCard.DebtorBankCardTable)
            {
                string resultStateCard = string.Empty;
                switch ((ParticipantKind)card.Status)
                {
                    case ParticipantKind.Active2:
                        resultStateCard = "активна";
                        
                        break;
                    case ParticipantKind.Closed:
                        // Example: a card closed with UpdatedAt on the 10th, reported for the 5th,
                        // reads "активна"; reported for the 15th, it reads "закрыта".
                        if(!card.IsUpdatedAtNull() && dateReport.HasValue && card.UpdatedAt > dateReport.Value)
                            resultStateCard = "активна";
                        else resultStateCard = "закрыта";
                        break;
                    case ParticipantKind.Blocked:
                        if(!card.IsUpdatedAtNull() && dateReport.HasValue && card.UpdatedAt > dateReport.Value)
                            resultStateCard = "активна";
                        else resultStateCard = "заблокирована";
                         break;
                
                }


                cards.Add(new Карта
                {
                    Наименование_банка = card.Description,
                    Адрес_банка = card.HolderName,
                    Номер_карты = card.Reference,
                    Срок_действия = card.CurrencyCode,
                    Действия_по_карте = card.Remark,
                    Результат_действий = $"Банковская карта {resultStateCard}"
                });
            }
            return cards.ToArray();
        }
        /// <summary>
        /// Builds one row per debtor account that existed on the report date, with bank address,
        /// balance, closing or blocking date, and the measures and result texts.
        /// </summary>
        internal static Счет[] GetDebtorBankAccounts(Guid manProcId, Guid debtorId,
            DateTime? dateReport   = null)
        {
            AccountSet Debtormoney = EntryRepository.LoadById(debtorId, null);
            List<Счет> accounts = new List<Счет>();


            // With no accounts, the procedure data, transactions and property items are not loaded
            // at all.
            if (Debtormoney.DebtorMoney.Count == 0) return accounts.ToArray();            

            // These three sources are loaded once here and shared by the balance computation for
            // every account.
            AccountDataSet DebtorMoneyDS =
                AccountRepository.LoadAccountDataOnConnection(manProcId, null, null);

            InternalDataSet MutualData =
                AccountRepository2.LoadPostedRows(manProcId, System.Guid.Empty, true, null);
            System.Collections.Generic.IList<OBVEVO.Domain.PersonalProperty.PersonalPropertyItem> personalProperty = new PersonalPropertyService(DbConnectionManager.Connection, default(Guid)).GetItemsByGroup(manProcId, GroupIds.AccountGroupId);
           
            List<AccountItem> personalAccountItems = new List<AccountItem>();
            // Only property items in the ToDebitAccounts subgroup that point at a debtor account
            // are kept; they serve as a fallback balance source.
            foreach (OBVEVO.Domain.PersonalProperty.PersonalPropertyItem item in personalProperty) {
                AccountItem pA = AccountItem.GetAccountItemFromJson(item.ItemInfo);
                    if (pA.AccountItemSubGroup == OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization.AccountItemSubGroup.ToDebitAccounts
                        && pA.DebtorAccountId != Guid.Empty) {
                    personalAccountItems.Add(pA);
                }
            }
            


            // Accounts with no creation date are always listed; dated accounts are listed when no
            // report date is given or the account was opened on or before it.
            foreach (var item in Debtormoney.DebtorMoney.Where(x => x.IsCREATEDATENull() || dateReport == null || x.CREATEDATE <= dateReport))
            {
                // The bank is looked up by BANKID, and its first row supplies the address parts.
                var debtorBank = AddressRepository.LoadByKey(item.BANKID, null, null).DebtorBank[0];
                var перемещение = string.Empty;
                // An open account shows "-". A closed or blocked account shows REMOVEDATE, but
                // MAKELOCK2 overrides it when both are set, and the field stays empty when neither
                // is set.
                if (!item.ISLOCKED && !item.ISCLOSED)
                    перемещение = "-";
                else
                {
                    if (!item.IsREMOVEDATENull())
                        перемещение = item.REMOVEDATE.ToShortDateString();
                    if (!item.IsMAKELOCK2Null())
                        перемещение = item.MAKELOCK2.ToShortDateString();
                }
                Счет cats = new Счет()
                {
                    Наименование_банка = item.BANK,
                    Адрес_банка = TextUtils.JoinWithSeparators(debtorBank.INDEX, debtorBank.REGION, debtorBank.CITY, debtorBank.STREET),
                    Тип_и_номер_счета = $"{item.ACCOUNTNAME} №{item.ACCOUNTID}",
                    Остаток_на_счете = SetAccountBalance(manProcId, item, personalAccountItems, DebtorMoneyDS, MutualData,
                    dateReport),


                    Дата_открытия_счета = item.IsCREATEDATENull() ? string.Empty : item.CREATEDATE.ToShortDateString(),
                    Дата_закрытия_блокировки_счета = перемещение,
                    Признак_основного_счёта = item.ISBASE
                };
              
                string typeActions = string.Empty;
                string result = string.Empty;
                // The measures and result texts come back through ref parameters, because one call
                // yields both.
                SetMeasureAndResult(item, ref typeActions, ref result, dateReport);
                cats.Действия_по_счету = typeActions;
                cats.Результат_действий = result;

                accounts.Add(cats);
            };
            // OrderByDescending on the bool puts base accounts first; ties are ordered by bank
            // name.
            return accounts.OrderByDescending(a => a.Признак_основного_счёта).ThenBy(a => a.Наименование_банка).ToArray();
        }

 

        /// <summary>
        /// Returns the balance text for one account. It starts from RESTSUM, adds qualifying posted
        /// transactions of the matching procedure account up to the report date, and if that yields
        /// zero with fewer than two transactions it falls back to property items, then to
        /// money-state totals.
        /// </summary>
        private static string SetAccountBalance(Guid manprocId, AccountSet.AccountEntry row, List<AccountItem> personalAccountItems, AccountDataSet accountDS, InternalDataSet accountTransactions, DateTime? dateReport   = null)
        {
            int divider = 1; string format = "{0:0.00}";
            // The procedure type is read again from the procedure for each account, to choose the
            // divisor and format below.
            Guid procedureTypeId = ProcedureService.LoadByIdentifier(manprocId).ManagementProcedureDebtor[0].PROCEDURETYPEID;
            if ((RecordHelper.IsJointOwnershipInDb(procedureTypeId) && AppConfig.GetInstance().UseHighContrast)
                || (!RecordHelper.IsJointOwnershipInDb(procedureTypeId) && AppConfig.GetInstance().UseAntialiasing))
            {
                
                 // Example: a balance of 1234567 with divisor 1000 prints as 1234.567, with a
                 // culture-specific separator; with divisor 1 it would print as 1234567.00.
                 divider = 1000; format = "{0:0.000}";
            }

            double balance = row.IsRESTSUMNull() ? 0 : (double)row.RESTSUM;
            string accountName = string.Empty;
            // Precedence is (KIND is 1) or ISBASE, so a base account maps to "Основной" whatever
            // its kind. Other kinds leave the name empty, which matches no procedure account
            // unless one has an empty Email.
            if (!row.IsKINDNull() && row.KIND == 1 || row.ISBASE)
            {
                accountName = "Основной";

            }
            else if (!row.IsKINDNull() && row.KIND == 2)
                accountName = "Задатки";
            else if (!row.IsKINDNull() && row.KIND == 3)
                accountName = "Залоговый";

            var accountTransactionsrows = new List<InternalDataSet.InternalDataRow>();

            var accountRow = accountDS.Accounts.FirstOrDefault(x => x.Email == accountName);
            if (accountRow != null)
            {
                // The date check requires dateReport, so without a report date no transaction is
                // selected and the balance stays at RESTSUM or goes to the fallbacks.
                accountTransactionsrows = accountTransactions.AccountTransactions
                .Where(x => x.ProductId == accountRow.AccountId && (dateReport != null && x.OrderDate <= dateReport.Value))
                .ToList();
                foreach (var transaction in accountTransactionsrows)
                {

                    // A transaction counts if its Count is neither 2 nor 3, or if it is locked.
                    // For pledge accounts (KIND 3), it must also have no Token or a Token equal to
                    // this account's ID.
                    if ((transaction.Count != 2) && (transaction.Count != 3) || transaction.IsLocked)
                    {
                        if (row.IsKINDNull() || row.KIND != 3 ||
                            transaction.IsTokenNull() ||
                            row.ID == transaction.Token)
                        {

                            balance += (double)transaction.UnitPrice;
                        }

                    }
                }
            }

            // Example: RESTSUM null and one transaction adding 0 leaves balance 0 with one row, so
            // the sum of linked property item balances is tried next.
            if (balance == 0 && accountTransactionsrows.Count < 2)
            {
                // Each Balance string has its dots replaced by commas before double.Parse, which
                // uses the current culture; "10.50" is parsed as "10,50".
                balance = personalAccountItems.Where(x => x.DebtorAccountId == row.ID)
                                               .Sum(x => double.Parse((x.Balance.Replace(".", ","))));
                if (balance == 0)
                {
                    // Second fallback: the TOTALSUM values of the account's money states are
                    // summed.
                    balance = (double)RecordRepository2.LoadByCategoryAndKind(manprocId, row.ID)
                                                             .DebtorMoneyMoneyState.Sum(x => x.TOTALSUM);
                }
            }
            return string.Format(format, balance / divider);

           

        }

        /// <summary>
        /// Fills the measures-taken and result texts for one account. The kind sets the base texts,
        /// then closing and blocking set the result, unless the report date comes before the
        /// recorded closing or blocking date.
        /// </summary>
        private static void SetMeasureAndResult(AccountSet.AccountEntry row, ref string MeasuresTaken, ref string Result, DateTime? dateReport   = null)
        {
            MeasuresTaken = string.Empty;
            Result = string.Empty;
            // Accounts with no kind or kind 0 get a request to move the remainder to the base
            // account, worded for blocking or for closing.
            if (row.IsKINDNull() || row.KIND == 0)
            {
                if (row.ISLOCKED)
                    MeasuresTaken = @"Направлено уведомление-запрос о необходимости заблокировать счет и перенести остаток на Основной счет";
                else MeasuresTaken = @"Направлено уведомление-запрос о необходимости закрыть счет и перенести остаток на Основной счет";
            }
            else
            {
                // Kinds not listed here leave both texts empty.
                switch (row.KIND)
                {
                    case (int)ItemKind.Primary:
                        MeasuresTaken = @"Направлено уведомление-запрос, информирующее, что счет выбран Основным.";
                        // A base account gets its result text only while it is neither locked nor
                        // closed.
                        if (!row.ISLOCKED && !row.ISCLOSED) Result = "Счет выбран для использования в качестве Основного";
                        break;
                    case (int)ItemKind.Deposit:
                        if (row.ISCLOSED) MeasuresTaken = "Направлено уведомление-запрос о необходимости закрыть счет";
                        else if (row.ISLOCKED) MeasuresTaken = "Направлено уведомление-запрос о необходимости заблокировать счет";
                        else
                        {
                            MeasuresTaken = "Открыт счет Для задатков";
                            Result = "Специальный счет, открытый для получения Задатков";
                        }

                        break;
                    case (int)ItemKind.Pledge:
                        if (row.ISCLOSED) MeasuresTaken = "Направлено уведомление-запрос о необходимости закрыть счет";
                        else if (row.ISLOCKED) MeasuresTaken = "Направлено уведомление-запрос о необходимости заблокировать счет";
                        else
                        {
                            MeasuresTaken = "Открыт Залоговый счет ";
                            Result =
                                "Специальный счет для получения средств от продажи залогового имущества";
                        }

                        break;
                }
            }
            // A closing recorded after the report date returns at once, keeping the kind's result
            // and also skipping the lock check below.
            if (row.ISCLOSED)
            {
                if (row.IsREMOVEDATENull())
                {
                     Result = "Счет закрыт";
                }
                else
                {
                    if (dateReport != null && row.REMOVEDATE > dateReport)
                    {
                        return;
                    }
                  
                    Result = "Счет закрыт " + row.REMOVEDATE.ToShortDateString();
                }
            }
            // When an account is both closed and locked, the lock result replaces the closing
            // result.
            if (row.ISLOCKED)
            {
                // A lock dated after the report date leaves the result as already set, for example
                // "Счет закрыт" from the step above.
                if (!row.IsMAKELOCK2Null() && dateReport != null && row.MAKELOCK2 > dateReport)
                {
                    return;
                }

                Result = $"Счет заблокирован";
                if (!row.IsMAKELOCK2Null())
                {
                    Result += " " + row.MAKELOCK2.ToShortDateString();
                }
            }
        }
    }
}
