/*
 * Builds the report model objects for a bankruptcy procedure: the manager, debtor, bank accounts
 * and cards, court case, appeals, register holder, creditor registry, restructuring plan and
 * measures taken. Each public method is independent. It fetches data-set rows through the manager
 * classes and maps them to the Cyrillic-named model types. Throughout, a nullable column is read
 * as "has-flag ? null : value", so a set has-flag yields null in the model. The class has no
 * fields. The only internal call chains are from the public methods into the private helpers and
 * into SetAccountBalance, which GetDebtorBankAccountsForPreview calls once per account with data
 * it loads once.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Web.Script.Serialization;
using OBVEVO.CaseBook.Report.Models;
using OBVEVO.CaseBook.Validator;
using OBVEVO.CaseBook.Xml;
using OBVEVO.CreditorRegistryCommon.Model;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.PersonalProperty;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;
using OBVEVO.Domain.Procedures;
using obvevo.declarantsandcreditors;

namespace OBVEVO.CaseBook.Report.Xml
{
  public class GetManDebtCourtAppealRegholder
  {
    /// <summary>
    /// Reads the first worker row for procedureInfo.manbuttoc and builds three nested blocks from
    /// it: the SRO, the worker's own insurance and an additional insurance taken from the procedure
    /// row. These are wrapped in one Управляющий.
    /// </summary>
    public Управляющий GetManagerInfo(manprocguts procedureInfo)
    {
      // The worker lookup must return at least one row; indexing [0] on an empty workertable
      // throws.
      var managerRow = WorkerManager.GetWorker(procedureInfo.manbuttoc).workertable[0];
      var manager = new СРО
      {
        Название = managerRow.hasuchsru ? null : managerRow.sru,
        Адрес = managerRow.hasochsru ? null : managerRow.isru,
        ИНН = managerRow.hasihsru ? null : managerRow.jsru,
        ЕГРСРОАУ = managerRow.hasyhsru ? null : managerRow.ysru
      };
      // The insurer's ИНН is never filled here; only the insurer name and contract come from the
      // worker row.
      var manageInsurance = new Страхование
      {
        Страховщик = managerRow.hasfhsru ? null : managerRow.fre,
        ИНН = null,
        Договор = managerRow.hasdhsru ? null : managerRow.dre
      };
      // The additional insurance is read from the procedure row (ksru, lsru), not from the worker
      // row, through the procedure's own has-flags.
      var doppManageInsurance = new Страхование
      {
        Страховщик = procedureInfo.hasanasru ? null : procedureInfo.ksru,
        ИНН = null,
        Договор = procedureInfo.hasbhasru ? null : procedureInfo.lsru
      };

      // The three name parts are copied as they are, while ИНН and the correspondence address go
      // through their has-flags.
      var manager_result = new Управляющий
      {
        Фамилия = managerRow.csru,
        Имя = managerRow.dsru,
        Отчество = managerRow.esru,
        ИНН = managerRow.hasipsru ? null : managerRow.psru,
        Адрес_корреспонденции = managerRow.hasfipsru ? null : managerRow.ere,
        СРО = manager,
        Страхование = manageInsurance,
        Доп_страхование = doppManageInsurance
      };

      return manager_result;
    }

    /// <summary>
    /// Same mapping as GetManagerInfo, but it returns ManagerInsurance with two extra text fields.
    /// The SRO name here is read from the hasfsru/hsru pair, whereas GetManagerInfo reads the
    /// hasuchsru/sru pair.
    /// </summary>
    public ManagerInsurance GetManagerInfoForPreview(manprocguts procedureInfo)
    {
      var managerRow = WorkerManager.GetWorker(procedureInfo.manbuttoc).workertable[0];
      var manager = new СРО
      {
        Название = managerRow.hasfsru ? null : managerRow.hsru,
        Адрес = managerRow.hasochsru ? null : managerRow.isru,
        ИНН = managerRow.hasihsru ? null : managerRow.jsru,
        ЕГРСРОАУ = managerRow.hasyhsru ? null : managerRow.ysru
      };
      var manageInsurance = new Страхование
      {
        Страховщик = managerRow.hasfhsru ? null : managerRow.fre,
        ИНН = null,
        Договор = managerRow.hasdhsru ? null : managerRow.dre
      };
      var doppManageInsurance = new Страхование
      {
        Страховщик = procedureInfo.hasanasru ? null : procedureInfo.ksru,
        ИНН = null,
        Договор = procedureInfo.hasbhasru ? null : procedureInfo.lsru
      };

      // Страховки and Место_составления exist only in this preview model, each null when its
      // has-flag is set.
      var manager_result = new ManagerInsurance
      {
        Фамилия = managerRow.csru,
        Имя = managerRow.dsru,
        Отчество = managerRow.esru,
        ИНН = managerRow.hasipsru ? null : managerRow.psru,
        Адрес_корреспонденции = managerRow.hasfipsru ? null : managerRow.ere,
        СРО = manager,
        Страхование = manageInsurance,
        Доп_страхование = doppManageInsurance,
        Страховки = managerRow.hasblkru ? null : managerRow.blkru,
        Место_составления = managerRow.hastru ? null : managerRow.tru
      };

      return manager_result;
    }
    /// <summary>
    /// Returns a fresh empty Должник, not null, when the debtor table has no rows, so callers can
    /// read its properties without a null check.
    /// </summary>
    public Должник GetDeptorInfo(Guid deptorId)
    {
      var result = new Должник();

      var debtorTable = DebtorManager.Current().GetDebtor(deptorId);
      // Only the first debtor row is used; any further rows for the same id are ignored.
      if (debtorTable.Debtor.Count > 0)
      {
        var debtorTableRow = debtorTable.Debtor[0];

        result = new Должник
        {
          Наименование = debtorTableRow.nameru,
          Сокращенное_наименование = debtorTableRow.fcaru,
          ИНН = debtorTableRow.codesru ? null : debtorTableRow.noru,
          ОКВЭД = debtorTableRow.hasfruru ? null : debtorTableRow.mru,
          Категория = debtorTableRow.hasiruru ? null : debtorTableRow.fcru,
          Юридический_адрес = debtorTableRow.hasibuuru ? null : debtorTableRow.aqbruuru,
          Почтовый_адрес = debtorTableRow.hasdcuuru ? null : debtorTableRow.aqcuruuru
        };
      }

      return result;
    }
    /// <summary>
    /// Информация о должнике для окна предварительного просмотра.
    /// </summary>
    /// <param name="debtorId">Идентификатор должника</param>
    /// <param name="procedureId">Идентификатор процедуры</param>
    public DebtorExtended GetDebtorInfoForPreview(Guid debtorId, Guid procedureId)
    {
      // The result starts empty and is replaced only when a debtor row exists. After the common
      // fields are set, the physical and non-physical branches fill the genitive name and the
      // addresses differently.
      DebtorExtended result = new DebtorExtended();
      var debtorTable = DebtorManager.Current().GetDebtor(debtorId);
      var isPhysicalDebtor = DebtorManagerCommon.IsPhysical(debtorTable.Debtor[0]);
      // The procedure type is used only in the non-physical branch, to decide whether nsru takes
      // part in the legal address.
      var procType = ProcedureManagerCommon.GetProcedureType(procedureId);
      if (debtorTable.Debtor.Count > 0)
      {
        var debtorTableRow = debtorTable.Debtor[0];
        // Наименование_без_предыдущего_ФИО keeps the plain nameru, because Наименование may later
        // get previous names appended for a physical debtor.
        result = new DebtorExtended
        {
          Наименование = debtorTableRow.nameru,
          Сокращенное_наименование = debtorTableRow.fcaru,
          Наименование_без_предыдущего_ФИО = debtorTableRow.nameru,
          ИНН = debtorTableRow.codesru ? null : debtorTableRow.noru,
          ОКВЭД = debtorTableRow.hasfruru ? null : debtorTableRow.mru,
          Категория = debtorTableRow.hasiruru ? null : debtorTableRow.fcru,
          СНИЛС = debtorTableRow.hashsru ? null : debtorTableRow.osru,
          Дата_рождения = debtorTableRow.hascsru ? null : XMLModelDateHelper.GetDateString(debtorTableRow.dsru),
          Место_рождения = debtorTableRow.hasbbsru ? null : debtorTableRow.qru
        };

        if (isPhysicalDebtor)
        {
          // The genitive form of the person's name is obtained with a flag built as the negation
          // of mruru converted to bool.
          result.НаименованиеРод = OtherAPI.Current().GetPersonPartInfo(debtorTableRow.nameru, FormulationPartsTypesEnum.genitive, !Convert.ToBoolean(debtorTableRow.mruru));
          result.Юридический_адрес = GetFormulationAdressForPhysical(debtorTableRow);
          var strPreviousFIO = GetFormulationPreviousFIO(debtorTableRow);
          if (!string.IsNullOrEmpty(strPreviousFIO))
          {
            // For example, name "A" with previous names text "B" becomes "A (B)"; an empty
            // previous-names string leaves the name unchanged.
            result.Наименование = string.Format("{0} ({1})", result.Наименование, strPreviousFIO);
          }
        }
        else
        {
          result.НаименованиеРод = debtorTableRow.fcaru;
          string name = null;
          // The first address part (nsru) is passed only for ManagerReportFinal and FinReportFinal
          // procedures; for any other type it is null, and the renderer receives only the
          // remaining three parts.
          if (procType == ObjectProcType.ManagerReportFinal || procType == ObjectProcType.FinReportFinal)
          {
            name = debtorTableRow.hasnsru ? null : debtorTableRow.nsru;
          }
          result.Юридический_адрес = AddressRenderer.Current().Formulate(name, debtorTableRow.hasnoruru ? null : debtorTableRow.norururu,
            debtorTableRow.hasnnsru ? null : debtorTableRow.nnsru, debtorTableRow.hasibuuru ? null : debtorTableRow.aqbruuru);
          // The postal address always passes null as its first part, so nsru never appears in it.
          result.Почтовый_адрес = AddressRenderer.Current().Formulate(null, debtorTableRow.hasdnuuru ? null : debtorTableRow.dnruuru,
            debtorTableRow.hasdnnuuru ? null : debtorTableRow.dnsuuru, debtorTableRow.hasdcuuru ? null : debtorTableRow.aqcuruuru);
        }
      }

      return result;
    }

    /// <summary>
    /// Builds the residence line for a physical debtor. It first tries the registration address
    /// from four columns in NotPartRn mode and labels it as registration. If that yields an empty
    /// string, it falls back to the actual residence column dnruuru. When hasdnuuru is set, it uses
    /// a blank line of underscores instead.
    /// </summary>
    private string GetFormulationAdressForPhysical(DebtorDataSet.DebtorRow debtorRow)
    {
      string residenceAdress = AddressRenderer.Current().Formulate(debtorRow.nsru, debtorRow.norururu, debtorRow.nnsru, debtorRow.aqbruuru,
        AddressRenderer.FormulateType.NotPartRn);

      // Only an empty rendered registration address triggers the fallback, so a partial address
      // still counts as registration.
      if (string.IsNullOrEmpty(residenceAdress))
      {
        if (debtorRow.hasdnuuru)
        {
          residenceAdress = string.Format("Фактическое место жительства: ______________");
        }
        else
        {
          residenceAdress = string.Format("Фактическое место жительства: {0}", debtorRow.dnruuru);
        }
      }
      else
      {
        residenceAdress = string.Format("Регистрация по месту жительства: {0}", residenceAdress);
      }

      return residenceAdress;
    }

    /// <summary>
    /// Returns the previous-names text for a physical debtor. It returns an empty string when
    /// hasjfoteru is set, because no stored name history is read in that case.
    /// </summary>
    private string GetFormulationPreviousFIO(DebtorDataSet.DebtorRow debtorRow)
    {
      string fioPart = string.Empty;

      // The current name is assembled from the three name columns so that
      // PhysicalCommon.GetPreviousFio can compare the stored history against it.
      DebtorFIO currFio = new DebtorFIO();
      currFio.Lastname = debtorRow.hfoteru;
      currFio.Firstname = debtorRow.efoteru;
      currFio.Middlename = debtorRow.ifoteru;

      if (!debtorRow.hasjfoteru)
      {
        var deserializer = new JavaScriptSerializer();
        // kfoteru is expected to hold a JSON array of DebtorFIO objects; malformed JSON makes the
        // deserializer throw.
        List<DebtorFIO> dop_fio = deserializer.Deserialize<List<DebtorFIO>>(debtorRow.kfoteru);
        fioPart = PhysicalCommon.GetPreviousFio(currFio, dop_fio, false);
      }

      return fioPart;
    }

    /// <summary>
    /// Returns one DebtorBankAccount per debtor account, sorted by bank name. The procedure
    /// accounts, procedure transactions and account-type property items are loaded once here and
    /// passed into SetAccountBalance for every account, rather than being fetched again per
    /// account.
    /// </summary>
    public DebtorBankAccount[] GetDebtorBankAccountsForPreview(Guid debtorId, Guid manprocId)
    {
      var debtorAccounts = DebtorBankAccountManager.Current().GetDebtorBankAccounts(debtorId);

      var resultAccountsInfo = new List<DebtorBankAccount>();
      // With no debtor accounts the method returns an empty array before any procedure,
      // transaction or property lookups run.
      if (debtorAccounts.debtorbankacctable.Count == 0)
        return resultAccountsInfo.ToArray();

      var manProcAccount = ProcedureAccountManager.GetProcedureAccounts(manprocId);

      // Transactions are fetched once for the whole procedure; SetAccountBalance later filters
      // them per procedure account.
      var debtorTransactionItems = DebtorTransactionManager.Current().GetDebtorTransactions(manprocId, Guid.Empty, true);

      IList<PersonalPropertyItem> debtorIdPersonalProperty = new PersonalPropertyItemManager(TypeOfPaymentDocument.DebtorPersonalProperty)
        .GetDebtorItemsForDebtor(manprocId, PropertyItemGroup.Account);

      List<Domain.PersonalProperty.PropertyItemsSerialization.AccountItem> personalAccountItems =
        new List<Domain.PersonalProperty.PropertyItemsSerialization.AccountItem>();
      // Each property item's ItemInfo is parsed from JSON. An item is kept only if its subgroup is
      // DefaultAccountItem and it references a debtor account. These kept items are the fallback
      // balance source in SetAccountBalance.
      foreach (var propertyItem in debtorIdPersonalProperty)
      {
        var propertyItemParse = Domain.PersonalProperty.PropertyItemsSerialization.AccountItem.GetAccountItemFromJson(
            propertyItem.ItemInfo);

        if (propertyItemParse.AccountItemSubGroup == AccountItemSubGroup.DefaultAccountItem && propertyItemParse.DebtorAccountId != Guid.Empty)
        {
          personalAccountItems.Add(propertyItemParse);
        }
      }

      foreach (var debtorAccount in debtorAccounts.debtorbankacctable)
      {
        // The bank entity lookup by bankidbba must return at least one row; its four address
        // columns feed the bank address.
        var bankDetails = EntityManager.GetByID(debtorAccount.bankidbba, null).entitiestable[0];
        var bankAccount = new DebtorBankAccount
        {
          BankName = debtorAccount.nameba,
          BankAddress = AddressRenderer.Current().Formulate(bankDetails.nzba, bankDetails.noba, bankDetails.nsba, bankDetails.qsba),
          AccountType = string.Format("{0} №{1}", debtorAccount.tcckeybb, debtorAccount.noba),
          AccountBalance = SetAccountBalance(manprocId, debtorAccount, personalAccountItems, manProcAccount, debtorTransactionItems),
        };
        bankAccount.SetMeasureAndResult(debtorAccount);
        resultAccountsInfo.Add(bankAccount);
      }

      // LINQ OrderBy is stable, so accounts with the same bank name keep the order of
      // debtorbankacctable.
      return resultAccountsInfo.OrderBy(a => a.BankName).ToArray();
    }

    /// <summary>
    /// Computes one account's balance as formatted text in three steps. It starts from isishisruiru
    /// (0 when null). It then adds the procedure transactions on the procedure account whose name
    /// matches this account's kind. If the result is zero and fewer than two transactions matched,
    /// it falls back to the property items and then to the transaction cache.
    /// </summary>
    public string SetAccountBalance(Guid manprocId, DebtorBankAccountDataSetGut.debtorbankacctableRow row, List<Domain.PersonalProperty.PropertyItemsSerialization.AccountItem> personalAccountItems, ProcedureAccountDataSetGut accountDS, DebtorTransactionDataSet accountTransactions)
    {
      int morphInRubbles = 1;
      string stringFormatBalance = "{0:#,0.00}";

      var procedureId = ProcedureManager.Current().GetManProcRow(manprocId).manProc;

      // Because && binds tighter than ||, this reads as (juridical and
      // JuridicalBalanceInThousands) or (not juridical and PhysicalBalanceInThousands). Either
      // way, balances are divided by 1000 and printed with three decimals instead of two.
      if (ProcedureManagerCommon.IsJuridicalProcedure(procedureId) && CommonInfo.Current().JuridicalBalanceInThousands || !ProcedureManagerCommon.IsJuridicalProcedure(procedureId) && CommonInfo.Current().PhysicalBalanceInThousands)
      {
        morphInRubbles = 1000;
        stringFormatBalance = "{0:#,0.000}";
      }

      double totalBalance = row.IsishisruiruNull() ? 0 : row.isishisruiru;

      var accountName = string.Empty;
      // ippsruiru 1, or a set hashisru, maps to "Основной", 2 to "Задатки" and 3 to "Залоговый".
      // Any other value leaves an empty name, which matches only a procedure account whose chruiru
      // is itself empty.
      if ((!row.IsippsruiruNull() && row.ippsruiru == 1) || row.hashisru)
      {
        accountName = "Основной";
      }
      else if (!row.IsippsruiruNull() && row.ippsruiru == 2)
      {
        accountName = "Задатки";
      }
      else if (!row.IsippsruiruNull() && row.ippsruiru == 3)
      {
        accountName = "Залоговый";
      }

      List<DebtorTransactionDataSet.DebtorTransactionRow> debtorTransactionRows = new List<DebtorTransactionDataSet.DebtorTransactionRow>();
      // The first procedure account whose chruiru equals the derived name is used. When there is
      // none, no transactions are added and the list stays empty for the fallback check.
      ProcedureAccountDataSetGut.ProcedureAccountRow accountRow = accountDS.razhruru.FirstOrDefault(x => x.chruiru == accountName);
      if (accountRow != null)
      {
        debtorTransactionRows = accountTransactions.dtauru.Where(x => x.hauru == accountRow.accountid).ToList();
        foreach (var transactionRow in debtorTransactionRows)
        {
          // Transactions with horuru 2 or 3 count only after processedru is set; all other horuru
          // values count regardless of processedru.
          if ((transactionRow.horuru == 2 || transactionRow.horuru == 3) && !transactionRow.processedru)
          {
            continue;
          }
          // For a kind-3 account, a transaction is added only when its siru is null or equals this
          // account's jruiru. For every other account, all remaining transactions on the matched
          // procedure account are added.
          if (row.IsippsruiruNull() || row.ippsruiru != 3 || transactionRow.IssiruNull() || transactionRow.siru == row.jruiru)
          {
            totalBalance += (double)transactionRow.dauru;
          }
        }
      }

      // The fallback runs only on an exact zero and fewer than two matched transactions, where the
      // count also includes the skipped ones. For example, one matched transaction of 0 triggers
      // it, while two transactions of +500 and -500 do not.
      if (totalBalance == 0 && debtorTransactionRows.Count < 2)
      {
        // Sums the Balance strings of property items tied to this account's jruiru. Each "." is
        // replaced with "," before double.Parse, so a value such as "1500.50" is parsed as
        // "1500,50" under the current culture.
        totalBalance = personalAccountItems.Where(x => x.DebtorAccountId == row.jruiru).
          Sum(x => double.Parse(x.Balance.Replace(".", ",")));
        if (totalBalance == 0)
        {
          //не нашли баланс выбранного счета в персональном имуществе должника, берем за основу кэшированные транзакции
          totalBalance = DebtorTransactionCacheManager.GetDebtorAccountBalance(manprocId, row.jruiru).jup.Sum(x => x.isAP);
        }
      }

      // For example, a total of 2500 with thousands mode on gives 2.5, printed with three
      // decimals. With thousands mode off it is printed with two decimals and group separators.
      return string.Format(stringFormatBalance, totalBalance / morphInRubbles);
    }

    /// <summary>
    /// Maps each debtor card row to a DebtorBankCard and returns an empty array when there are
    /// none. The card state code sets the wording of Result.
    /// </summary>
    public DebtorBankCard[] GetDebtorBankCardsForPreview(Guid debtorId)
    {
      var debtorBankCards = DebtorBankCardManager.Current().GetDebtorBankCards(debtorId);

      var resultInfo = new List<DebtorBankCard>();
      if (debtorBankCards.debtorbankcardtable.Count == 0)
        return resultInfo.ToArray();

      foreach (var repeatingCard in debtorBankCards.debtorbankcardtable)
      {
        var cardStateString = string.Empty;

        // Only the Active, Closed and Blocked codes get a word. Any other code leaves the state
        // empty, so Result reads "Банковская карта " with a trailing space.
        switch ((DebtorBankCard_CardState)repeatingCard.statecodemhh)
        {
          case DebtorBankCard_CardState.Active:
            cardStateString = "активна";
            break;
          case DebtorBankCard_CardState.Closed:
            cardStateString = "закрыта";
            break;
          case DebtorBankCard_CardState.Blocked:
            cardStateString = "заблокирована";
            break;
          default:
            break;
        }
        resultInfo.Add(new DebtorBankCard
        {
          BankName = repeatingCard.nameqb,
          BankAddress = repeatingCard.bankadrpph,
          Number = repeatingCard.noph,
          Validity = repeatingCard.validpph,
          MeasuresTaken = repeatingCard.comjkd,
          Result = String.Format("Банковская карта {0}", cardStateString)
        });
      }

      return resultInfo.ToArray();
    }

    /// <summary>
    /// Looks up the court entity by courtcasekeyru and fills the court name, case number and dates.
    /// It returns an empty СуденоеДело when the entity table has no rows. The procedure-introduced,
    /// manager-appointed and end dates are formatted without a has-flag check.
    /// </summary>
    public СуденоеДело GetCourtCaseInfo(manprocguts procedureInfo)
    {
      var result = new СуденоеДело();

      var courtTable = EntityManager.GetByID(procedureInfo.courtcasekeyru, null);

      if (courtTable.entitiestable.Count > 0)
      {
        var courtRow = courtTable.entitiestable[0];

        result = new СуденоеДело
        {
          Суд = courtRow.hasbruu ? null : courtRow.bruu,
          Номер = procedureInfo.hasiruiru ? null : procedureInfo.iruiru,
          Даты = new ДатыСудебногоДела
          {
            Принято_заявление = procedureInfo.hasbuiru ? null : XMLModelDateHelper.GetDateString(procedureInfo.kruiru),
            Введена_процедура = XMLModelDateHelper.GetDateString(procedureInfo.jruiru),
            Резолютивная_часть = procedureInfo.hasjbiru ? null : XMLModelDateHelper.GetDateString(procedureInfo.fbiru),
            Резолютивная_часть_ау = procedureInfo.haskbiru ? null : XMLModelDateHelper.GetDateString(procedureInfo.managerresolutiondate),
            Назначен_АУ = XMLModelDateHelper.GetDateString(procedureInfo.managerappointdate),
            Конец = XMLModelDateHelper.GetDateString(procedureInfo.kiru),
            Продлена_до = procedureInfo.hawru ? null : XMLModelDateHelper.GetDateString(procedureInfo.lruiru),
          }
        };
      }

      return result;
    }

    /// <summary>
    /// Preview variant of GetCourtCaseInfo. It adds the procedure extension history (only when
    /// UseProcedureExtensionHistory is on) and an Основание word. It also chooses the appointment
    /// date by haskbiru.
    /// </summary>
    public JudicialCaseExtended GetCourtCaseInfoForPreview(manprocguts procedureInfo)
    {
      var result = new JudicialCaseExtended();

      var courtTable = EntityManager.GetByID(procedureInfo.courtcasekeyru, null);
      Продление[] procContinueHistory = null;
      if (CommonInfo.Current().UseProcedureExtensionHistory)
      {
        var procContinueHistories = ManProcExtensionHistoryManager.GetHistories(procedureInfo);
        procContinueHistory = MapToReportPreviewProcedureContinueHistory(procContinueHistories);
      }
      else
      {
        // An empty array keeps the later Any() call valid; an empty history is then written as
        // null rather than as an empty list.
        procContinueHistory = new Продление[] { };
      }
      if (courtTable.entitiestable.Count > 0)
      {
        var courtRow = courtTable.entitiestable[0];

        // When haskbiru is set, Назначен_АУ uses managerappointdate; otherwise it uses
        // managerresolutiondate. Основание is "определения" when jru is true and "решения"
        // otherwise.
        result = new JudicialCaseExtended
        {
          Суд = courtRow.hasbruu ? null : courtRow.bruu,
          Номер = procedureInfo.hasiruiru ? null : procedureInfo.iruiru,
          Даты = new ДатыСудебногоДела
          {
            Принято_заявление = procedureInfo.hasbuiru ? null : XMLModelDateHelper.GetDateString(procedureInfo.kruiru),
            Введена_процедура = XMLModelDateHelper.GetDateString(procedureInfo.jruiru),
            Резолютивная_часть = procedureInfo.hasjbiru ? null : XMLModelDateHelper.GetDateString(procedureInfo.fbiru),
            Резолютивная_часть_ау = procedureInfo.haskbiru ? null : XMLModelDateHelper.GetDateString(procedureInfo.managerresolutiondate),
            Назначен_АУ = procedureInfo.haskbiru ? XMLModelDateHelper.GetDateString(procedureInfo.managerappointdate) : XMLModelDateHelper.GetDateString(procedureInfo.managerresolutiondate),
            Конец = XMLModelDateHelper.GetDateString(procedureInfo.kiru),
            Продлена_до = procedureInfo.hawru ? null : XMLModelDateHelper.GetDateString(procedureInfo.lruiru),
            История_продлений_процедуры = procContinueHistory.Any() ? procContinueHistory : null
          },
          Основание = procedureInfo.jru ? "определения" : "решения"
        };
      }

      return result;
    }

    /// <summary>
    /// Converts stored extension records in their given order. The court document date is formatted
    /// dd.MM.yyyy, or set to an empty string when it has no value. The extension date is always
    /// formatted the same way.
    /// </summary>
    private Продление[] MapToReportPreviewProcedureContinueHistory(IEnumerable<ProcedureContinueInfo> procContinueHistoriesDb)
    {
      List<Продление> procContinueHistories = new List<Продление>();

      foreach (var procContinueHistoryDb in procContinueHistoriesDb)
      {
        Продление procContinueHistory = new Продление();
        procContinueHistory.Дата_судебного_акта = procContinueHistoryDb.CourtDocDate.HasValue
                                        ? procContinueHistoryDb.CourtDocDate.Value.ToString("dd.MM.yyyy")
                                        : "";
        procContinueHistory.Дата_продления = procContinueHistoryDb.ProcedureContinueDate.ToString("dd.MM.yyyy");
        procContinueHistories.Add(procContinueHistory);
      }

      return procContinueHistories.ToArray();

    }

    /// <summary>
    /// Deserializes the appeals JSON from oppgru and copies each entry's fields one-for-one into
    /// Жалоба. A null or empty oppgru, or an empty array, gives an empty list.
    /// </summary>
    public List<Жалоба> GetAppealsInfo(manprocguts procedureInfo)
    {
      var result = new List<Жалоба>();

      var serializer = new JavaScriptSerializer();
      var appealsJson = string.IsNullOrEmpty(procedureInfo.oppgru) ? null : serializer.Deserialize<List<AppealsJson>>(procedureInfo.oppgru);

      if (appealsJson != null && appealsJson.Count > 0)
      {
        foreach (var appealJson in appealsJson)
        {
          var appealInfo = new Жалоба();

          appealInfo.Документ_по_итогам = appealJson.НомерДокументаПоИтогам;

          appealInfo.Заявитель = appealJson.СведенияОЗаявителе;
          appealInfo.Содержание = appealJson.СодержаниеЖалобы;
          appealInfo.Квалификация = appealJson.Статья;
          // The review organization, date and decision are grouped into their own nested object,
          // separate from the appeal's other fields.
          var originatingOrganization = new РассмотревшаяОрганизация()
          {
            Организация = appealJson.СведенияОРассмотрении,
            Дата = appealJson.ДатаРассмотрения,
            Решение = appealJson.ПриятоеРешение
          };
          appealInfo.Рассмотрение = originatingOrganization;
          appealInfo.Сведения_о_пересмотре = appealJson.СведенияОПересмотре;
          result.Add(appealInfo);
        }
      }

      return result;
    }

    /// <summary>
    /// hasosru chooses the register holder's source. When it is false, the holder is an entity
    /// record with no insurance block. When it is true, the holder is the procedure's worker, and
    /// that worker's own insurance is attached. Contract number and date are null in both branches.
    /// </summary>
    public Реестр GetRegisterholderInfo(manprocguts procedureInfo)
    {
      var manager = procedureInfo.hasosru;

      string regholderName;
      string regholderMiddleName;
      string regholderAdress;

      Реестр regholderInfo;

      if (!manager)
      {
        var entitiesTableRow = EntityManager.GetByID(procedureInfo.regholderid, null).entitiestable[0];

        // bruu and, unless hasaruru is set, " " + dsru are joined; then " " + esru is added unless
        // hasdruru is set. For example, "X", "Y" and "Z" give "X Y Z", and regholderMiddleName
        // ends up holding this whole string.
        regholderName = string.Concat(entitiesTableRow.bruu, entitiesTableRow.hasaruru ? null : string.Concat(" ", entitiesTableRow.dsru));

        // string.Concat treats a null argument as empty, so a set flag simply drops that part
        // without leaving an extra space.
        string regholderSecondName = string.Concat(entitiesTableRow.hasdruru ? null : string.Concat(" ", entitiesTableRow.esru));
        regholderMiddleName = string.Concat(regholderName, regholderSecondName);

        regholderAdress = entitiesTableRow.hasgruru ? null : entitiesTableRow.qsba;

        regholderInfo = new Реестр
        {
          ФИО = regholderMiddleName,
          Адрес = regholderAdress,
          Номер_договора = null,
          Дата_договора = null,
          Страхование = null
        };
      }
      else
      {
        var managerRow = WorkerManager.GetWorker(procedureInfo.manbuttoc).workertable[0];

        regholderName = managerRow.csru;

        // The name is built from csru, then " " + dsru unless hasasru is set, then " " + esru
        // unless hasbsru is set.
        var regholderFamilyName = managerRow.hasasru ? null : string.Concat(" ", managerRow.dsru);
        var regholderFatherName = managerRow.hasbsru ? null : string.Concat(" ", managerRow.esru);

        regholderMiddleName = string.Concat(regholderName, regholderFamilyName, regholderFatherName);

        regholderAdress = managerRow.hasgsru ? null : managerRow.gsru;

        regholderInfo = new Реестр
        {
          ФИО = regholderMiddleName,
          Адрес = regholderAdress,
          Номер_договора = null,
          Дата_договора = null,
          Страхование = new Страхование
          {
            Страховщик = managerRow.hasfhsru ? null : managerRow.fre,
            ИНН = null,
            Договор = managerRow.hasdhsru ? null : managerRow.dre
          }
        };
      }
      return regholderInfo;
    }

    /// <summary>
    /// Preview variant that loads the procedure row itself by id. It returns only the name and
    /// address text, leaving the contract and insurance fields unset.
    /// </summary>
    public Реестр GetRegisterholderInfoForPreview(Guid manprocId)
    {
      var regholderMiddleName = string.Empty;
      var regholderAdress = string.Empty;


      var manProcRow = ProcedureManager.Current().GetManProcRow(manprocId);

      if (manProcRow.hasosru)
      {
        var managerRow = WorkerManager.GetWorker(manProcRow.manbuttoc).workertable[0];

        var regholderName = WordConverter.GetFullName(managerRow.dsru, managerRow.esru, managerRow.csru);
        // Produces "<procedure type word> <full name>.". The type word is the lower-cased genitive
        // procedure type declined to nominative, and the name is put through GetPersonPartInfo
        // with the negation of fsru.
        regholderMiddleName = string.Format("{0} {1}.",
            WordConverter.Decline(DanmanApi.Current().GetProcedureTypeInRod(manProcRow.manProc).ToLower(), FormulationPartsTypesEnum.nominative),
            OtherAPI.Current().GetPersonPartInfo(regholderName, FormulationPartsTypesEnum.nominative, !managerRow.fsru));

        // addresstype 0 and 1 render different four-column address sets in NotPartRn mode, 2 takes
        // the free-text ere column, and any other value gives an empty address.
        switch (managerRow.addresstype)
        {
          case 0:
            regholderAdress = AddressRenderer.Current().Formulate(managerRow.nsru, managerRow.norururu, managerRow.nnsru, managerRow.gsru,
             AddressRenderer.FormulateType.NotPartRn);
            break;
          case 1:
            regholderAdress = AddressRenderer.Current().Formulate(managerRow.ipsru, managerRow.usru, managerRow.vsru, managerRow.qpsru,
             AddressRenderer.FormulateType.NotPartRn);
            break;
          case 2:
            regholderAdress = managerRow.ere;
            break;
          default:
            regholderAdress = string.Empty;
            break;
        }
      }
      else
      {
        var newRegholderRow = EntityManager.GetByID(manProcRow.regholderid, null).entitiestable[0];

        regholderMiddleName = string.Format("{0}.", newRegholderRow.tprh);

        // Only for the two hashprh values produced by GuidHelper.ToGuid(3L) and ToGuid(1L) is the
        // name passed through GetPersonPartInfo. Otherwise the tprh text with its trailing period
        // is used as is.
        if (newRegholderRow.hashprh == GuidHelper.ToGuid(3L) || newRegholderRow.hashprh == GuidHelper.ToGuid(1L))
        {
          regholderMiddleName = OtherAPI.Current().GetPersonPartInfo(regholderMiddleName, FormulationPartsTypesEnum.nominative, !newRegholderRow.hasnhprh);
        }

        regholderAdress = AddressRenderer.Current().Formulate(newRegholderRow.nzba, newRegholderRow.noba, newRegholderRow.nsba, newRegholderRow.qsba,
            AddressRenderer.FormulateType.NotPartRn);
      }

      return new Реестр() { ФИО = regholderMiddleName, Адрес = regholderAdress };
    }

    /// <summary>
    /// True only when procType equals "РИ" exactly (case-sensitive) and ogrnip is non-empty.
    /// </summary>
    public bool GetIndividual(string procType, string ogrnip)
    {
      return procType == "РИ" && !string.IsNullOrEmpty(ogrnip);
    }

    /// <summary>
    /// Fills the creditor registry section. Saved values come from the umehlsru JSON; where that
    /// JSON has no value, the figure is computed from the procedure instead. Each of the three
    /// counters is -1 when it is missing from the saved data. A non-numeric saved string makes
    /// Convert.ToInt32 throw.
    /// </summary>
    public Информация_о_формировании_реестра GetCreditorRegistryClaimForPreview(manprocguts manProcRow, procedures procRow, bool isPhysical)
    {
      RegistryReportDataForBD row = new JavaScriptSerializer().Deserialize<RegistryReportDataForBD>(manProcRow.umehlsru);
      Информация_о_формировании_реестра creditorRegistryInfo = new Информация_о_формировании_реестра();
      creditorRegistryInfo.Публикация = GetPublication(manProcRow);
      // Saved notification text wins whenever the JSON object exists, even if that text is empty;
      // only a missing object triggers the computed notice.
      creditorRegistryInfo.Уведомление_кредиторов = (row != null) ? row.NotificationCreditorsText : GetProcedureStartNoticeResult(manProcRow);
      creditorRegistryInfo.Дата_закрытия_реестра = GetCloseDate(manProcRow);

      creditorRegistryInfo.Заявлено_и_рассмотрено_возражений = (row != null && !string.IsNullOrEmpty(row.DeclaredAndReviewed)) ?
        Convert.ToInt32(row.DeclaredAndReviewed) : -1;
      creditorRegistryInfo.Принято_решений_о_включении = (row != null && !string.IsNullOrEmpty(row.DecisionsWereMadeToInclude)) ?
        Convert.ToInt32(row.DecisionsWereMadeToInclude) : -1;
      creditorRegistryInfo.Принято_решений_об_отказе = (row != null && !string.IsNullOrEmpty(row.DecisionToRefuse)) ?
        Convert.ToInt32(row.DecisionToRefuse) : -1;
      creditorRegistryInfo.Всего_рассмотрено_заявленных_требований = -1;
      // An empty-string TotalReviewedClaim falls through both branches and stays -1. Only a
      // missing object or a null field triggers counting the reviewed claims as of now.
      if (row != null && !string.IsNullOrEmpty(row.TotalReviewedClaim))
      {
        creditorRegistryInfo.Всего_рассмотрено_заявленных_требований = Convert.ToInt32(row.TotalReviewedClaim);
      }
      else if (row == null || row.TotalReviewedClaim == null)
      {
        creditorRegistryInfo.Всего_рассмотрено_заявленных_требований = CreditorClaimManager.GetReviewedClaimsCount(manProcRow.morsru, DateTime.Now);
      }

      creditorRegistryInfo.Количество_кредиторов_включенных_в_реестр = GetAcceptedApplications(manProcRow);
      creditorRegistryInfo.Общая_сумма_требований = GetCreditorRegistryTotalSum(manProcRow);

      return creditorRegistryInfo;
    }

    /// <summary>
    /// Builds the publication block with every text field defaulting to an empty string. Each field
    /// is overwritten only when its has-flag is clear. Dates use ToShortDateString, so their layout
    /// follows the current culture.
    /// </summary>
    private Информация_о_публикации GetPublication(manprocguts manProcRow)
    {
      var mediaId = Guid.Empty;
      // With hasnguuru set, Guid.Empty is passed to GetEntityName for the newspaper name.
      if (!manProcRow.hasnguuru)
        mediaId = manProcRow.nguuru;

      var publication = new Информация_о_публикации
      {
        Название_газеты = EntityManager.GetEntityName(mediaId, true, true),
        Номер_газеты = string.Empty,
        Номер_объявления = string.Empty,
        Дата_объявлениея = string.Empty,
        Номер_публикации_ЕФРСБ = string.Empty,
        Дата_объявления_ЕФРСБ = string.Empty
      };

      if (!manProcRow.hasnewspaperno)
        publication.Номер_газеты = manProcRow.newspaperno;
      if (!manProcRow.hasannouncementno)
        publication.Номер_объявления = manProcRow.announcementno;
      if (!manProcRow.hasannouncementdate)
        publication.Дата_объявлениея = manProcRow.announcementdate.ToShortDateString();
      if (!manProcRow.hasefrsbno)
        publication.Номер_публикации_ЕФРСБ = manProcRow.efrsbno;
      if (!manProcRow.hasefrsbdate)
        publication.Дата_объявления_ЕФРСБ = manProcRow.efrsbdate.ToShortDateString();

      return publication;
    }

    /// <summary>
    /// Builds the start-of-procedure notice text for the creditor registry section. FinBankruptcy,
    /// AdmProduction and ImpBankruptcy each pick a fixed result id. Every other procedure type
    /// returns an empty string at once.
    /// </summary>
    private string GetProcedureStartNoticeResult(manprocguts manProcRow)
    {
      var resultGuid = Guid.Empty;
      var procedureNoticeResult = string.Empty;

      var procedureType = ProcedureManager.Current().GetProcedureType(manProcRow.manProc);

      switch (procedureType)
      {
        case ObjectProcType.FinBankruptcy:
          resultGuid = GuidHelper.ToGuid(1146L);
          break;
        case ObjectProcType.AdmProduction:
          resultGuid = GuidHelper.ToGuid(1162L);
          break;
        case ObjectProcType.ImpBankruptcy:
          resultGuid = GuidHelper.ToGuid(1011L);
          break;
        default:
          return procedureNoticeResult;
      }

      var measures = DanmanApi.Current().GetProcedureResultsDataTransfer(manProcRow.morsru, resultGuid);
      if (measures.procedurespublicationsmeasurestable.Count > 0)
      {
        var measureRow = measures.procedurespublicationsmeasurestable[0];

        // The text is produced only when the first measure row is marked published and its date
        // flag is clear. It is the short date, followed by " " and ohmcru when hasbhmcru is clear.
        if (measureRow.publishemmru && !measureRow.hasyhmcru)
        {
          procedureNoticeResult += measureRow.timehmcru.ToShortDateString();
          if (!measureRow.hasbhmcru)
          {
            if (!string.IsNullOrEmpty(procedureNoticeResult))
              procedureNoticeResult += " ";

            procedureNoticeResult += measureRow.ohmcru;
          }
        }
      }

      // For ImpBankruptcy with no published notice, the text falls back to a count of accepted
      // applications. GetPluralForm picks one of the three wording patterns by that count, and the
      // count is then inserted into the chosen pattern.
      if (ProcedureManager.Current().GetProcedureType(manProcRow.manProc) == ObjectProcType.ImpBankruptcy && String.IsNullOrEmpty(procedureNoticeResult))
      {
        int currCount = Convert.ToInt32(GetAcceptedApplications(manProcRow));
        return String.Format(WordConverter.GetPluralForm(currCount, "Уведомлен {0} кредитор", "Уведомлены {0} кредитора", "Уведомлены {0} кредиторов"), currCount);
      }

      return procedureNoticeResult;
    }

    /// <summary>
    /// ProcedureManager signals a missing end date with DateTime.MinValue, which becomes a blank
    /// line of underscores. Any other date uses the long "D" format of the current culture.
    /// </summary>
    private string GetCloseDate(manprocguts manProcRow)
    {
      var registryCloseDate = ProcedureManager.Current().GetProcedureEndDate(manProcRow);
      if (DateTime.Equals(registryCloseDate, DateTime.MinValue))
      {
        return string.Format("__________________");
      }
      else
      {
        return registryCloseDate.ToString("D");
      }
    }

    /// <summary>
    /// Counts claims by procedure type. FinBankruptcy and ImpBankruptcy count as of the date in the
    /// first formalising-communication result row, and return -1 when there is no such row.
    /// ManagerReportFinal and AdmProduction count as of now. Every other type returns -1.
    /// </summary>
    private int GetAcceptedApplications(manprocguts manProcRow)
    {
      var resultDate = DateTime.Now;
      var applicationsCount = -1;
      var procedureType = ProcedureManager.Current().GetProcedureType(manProcRow.manProc);

      switch (procedureType)
      {
        case ObjectProcType.ImpBankruptcy:
        case ObjectProcType.FinBankruptcy:
          var measures = DanmanApi.Current().GetProcedureResults(manProcRow.morsru, ResultTypes.FormalisingCommunicationResult);
          if (measures.procedurespublicationstable.Count > 0)
          {
            resultDate = measures.procedurespublicationstable[0].textru;
            applicationsCount = (int)CreditorRegistryHelper.GetClaims(manProcRow.morsru, resultDate);
          }
          break;
        case ObjectProcType.ManagerReportFinal:
        case ObjectProcType.AdmProduction:
          resultDate = DateTime.Now;
          applicationsCount = (int)CreditorRegistryHelper.GetClaims(manProcRow.morsru, resultDate);
          break;
        default:
          break;
      }

      return applicationsCount;
    }

    /// <summary>
    /// Sums claims as of the date in the first formalising-communication result row, for any
    /// procedure type. It returns -1 when no such row exists.
    /// </summary>
    private decimal GetCreditorRegistryTotalSum(manprocguts manProcRow)
    {
      var resultDate = DateTime.Now;
      var result = -1.0m;
      var measures = DanmanApi.Current().GetProcedureResults(manProcRow.morsru, ResultTypes.FormalisingCommunicationResult);
      if (measures.procedurespublicationstable.Count > 0)
      {
        resultDate = measures.procedurespublicationstable[0].textru;
        result = CreditorRegistryHelper.GetClaimsSum(manProcRow.morsru, resultDate);
      }

      return result;
    }

    /// <summary>
    /// Lists restructuring-plan claims only when hasafru marks the plan as approved; otherwise the
    /// list is empty. The payment manager takes its debt-calculation switch and four debt types
    /// from CommonInfo before the payment queues are built as of now.
    /// </summary>
    public Информация_о_плане_реструктуризации GetRestructuringInfo(manprocguts manProcRow)
    {
      var claimInfoList = new List<Информация_о_требовании>();

      var planInfo = new Информация_о_плане_реструктуризации();
      planInfo.План_утвержден = manProcRow.hasafru;

      if (planInfo.План_утвержден)
      {
        var currentTime = DateTime.Now;
        RestructurePaymentsManager paymentManager = new RestructurePaymentsManager(manProcRow.manbuttoc, manProcRow.manProc, manProcRow.debtorId)
        {
          IsCalcDebes = CommonInfo.Current().CalculateDebes
        };
        paymentManager.SetDebesTypes(CommonInfo.Current().FirstDebesType, CommonInfo.Current().SecondDebesType, CommonInfo.Current().ThirdDebesType, CommonInfo.Current().FourthDebesType);

        foreach (var row in RestructureQueueManager.GetRestructurePayment(paymentManager, currentTime, false, manProcRow.debtorId, true))
        {
          // Every queue with a non-zero QueueId is passed on; queue 0 is skipped.
          if (row.QueueId != 0
                || (row.QueueId == 3 && row.QueuePart != 0))
          {
            AddClaimRestructuringInfo(claimInfoList, row);
          }
        }
      }

      planInfo.Список_требований = claimInfoList.ToArray();
      return planInfo;


    }

    /// <summary>
    /// Queues 50 and 4 become one summary claim each, with the queue total, part 0, no creditor
    /// name and a zero repayment. Other queues add one claim per row, where the repayment is always
    /// CalcTotal. For Fair rows the claim sum is also CalcTotal, and a Fair row whose CalcTotal is
    /// 0 is skipped. Planned and actual repayment dates are always null.
    /// </summary>
    private void AddClaimRestructuringInfo(List<Информация_о_требовании> claimList, Payment queue)
    {
      if (queue.QueueId == 50 || queue.QueueId == 4)
      {
        var claim = new Информация_о_требовании
        {
          Номер_очереди = queue.QueueId,
          Часть_очереди = 0,
          Наименование_кредитора = string.Empty,
          Сумма_требования = queue.Total,
          Сумма_погашения = 0,
          Плановая_дата_погашения = null,
          Фактическая_дата_погашения = null
        };
        claimList.Add(claim);
      }
      else
      {
        foreach (var row in queue.Rows)
        {
          if (row.DataType != RestructurePaymentRowDataType.Fair || row.CalcTotal != 0.0d)
          {
            var claim = new Информация_о_требовании
            {
              Номер_очереди = queue.QueueId,
              Часть_очереди = queue.QueuePart,
              Наименование_кредитора = row.RowName,
              Сумма_требования = row.DataType == RestructurePaymentRowDataType.Fair ? row.CalcTotal : row.Total,
              Сумма_погашения = row.CalcTotal,
              Плановая_дата_погашения = null,
              Фактическая_дата_погашения = null
            };

            claimList.Add(claim);
          }
        }
      }


    }

    /// <summary>
    /// Collects measures from two sources in order. First come the JSON events stored in nhiru,
    /// then outgoing mail from the start date until now. Each mail item becomes an "Иные меры"
    /// entry whose result is built from the replies linked to it.
    /// </summary>
    public Информация_о_мере[] GetMeasuresInfo(manprocguts manProcRow)
    {
      var measureInfoList = new List<Информация_о_мере>();

      var serializer = new JavaScriptSerializer();
      var jsonMeasureList = serializer.Deserialize<List<EventsInMeasuresJson>>(manProcRow.nhiru);

      if (jsonMeasureList != null)
      {
        foreach (var jsonMeasure in jsonMeasureList)
        {
          var measureInfo = new Информация_о_мере();
          measureInfo.Дата_принятой_меры = jsonMeasure.GetDate();
          measureInfo.Вид_меры = jsonMeasure.GetMeasureType();
          measureInfo.Принятая_мера = jsonMeasure.GetMeasure();
          measureInfo.Результат = jsonMeasure.GetResult();

          measureInfoList.Add(measureInfo);
        }
      }

      // The mail window starts at jruiru when hasjbiru is set and at fbiru otherwise.
      DateTime beginDate;
      if (manProcRow.hasjbiru)
        beginDate = manProcRow.jruiru;
      else
        beginDate = manProcRow.fbiru;

      List<MailOutDataSet.MailOutRow> mailOutDBList = MailOutManager.GetMailsOutList(manProcRow.morsru, beginDate, DateTime.Now, true).mailouttable.ToList();
      if (mailOutDBList.Count > 0)
      {
        // debtorInfo is typed as object because GetMeasureResult reads its name properties by
        // reflection, so its runtime type must expose them.
        object debtorInfo = DebtorManagerCommon.GetDebtorInfo(manProcRow.debtorId);
        var mailInDBList = MailInManager.GetMailInList(manProcRow.morsru, true).mailintable.ToList();

        foreach (var outMail in mailOutDBList)
        {
          var measureInfo = new Информация_о_мере();

          // A set hasccuubh leaves the measure date null; otherwise ccuubh is used.
          if (outMail.hasccuubh)
            measureInfo.Дата_принятой_меры = null;
          else
            measureInfo.Дата_принятой_меры = outMail.ccuubh;

          measureInfo.Вид_меры = "Иные меры";
          // sinubh is preferred as the measure text; sabh is used when sinubh is null, empty or
          // only whitespace.
          if (string.IsNullOrWhiteSpace(outMail.sinubh))
            measureInfo.Принятая_мера = outMail.sabh;
          else
            measureInfo.Принятая_мера = outMail.sinubh;

          measureInfo.Результат = GetMeasureResult(outMail, mailInDBList, debtorInfo);
          measureInfoList.Add(measureInfo);
        }
      }

      return measureInfoList.ToArray();
    }

    /// <summary>
    /// Builds one outgoing letter's result from the incoming letters that reply to it. A reply is
    /// matched when ffu equals naybh and hasifu is clear, and only replies with hausbh set add
    /// text. The texts of several replies are appended back to back with no separator.
    /// </summary>
    private string GetMeasureResult(MailOutDataSet.MailOutRow mailOutRow, List<MailInDataSet.MailInRow> listMailIn, object debtorInfo)
    {

      var resultStr = new StringBuilder();

      var listWithoutVisitors = listMailIn.Where(x => !x.hasifu && x.ffu == mailOutRow.naybh).ToList();
      var senderName = "";
      var debtorInfoType = debtorInfo.GetType();
      foreach (var mail in listWithoutVisitors)
      {
        if (mail.hausbh)
        {
          // The sender name depends on nkubh. When nkubh is absent or unrecognised, tybh is
          // declined to genitive. The namegenitive code reads the debtor's genitive full name by
          // reflection. The shortname code reads the short name and appends the genitive head name
          // when one is present.
          if (mailOutRow.hasnkubh)
            senderName = WordConverter.Decline(mail.tybh, FormulationPartsTypesEnum.genitive);
          else if (mailOutRow.nkubh == ((int)FormulationPartsTypesEnum.namegenitive).ToString())
            senderName = (string)debtorInfoType.GetProperty("полноеИмяРодПадеж").GetValue(debtorInfo, null);
          else if (mailOutRow.nkubh == ((int)FormulationPartsTypesEnum.shortname).ToString())
          {
            senderName = (string)debtorInfoType.GetProperty("сокрИмя").GetValue(debtorInfo, null);
            var shortDebtorName = (string)debtorInfoType.GetProperty("рукИмя").GetValue(debtorInfo, null);
            if (!String.IsNullOrEmpty(shortDebtorName))
              senderName = senderName + ", " + OtherAPI.Current().GetPersonPartInfo(shortDebtorName, FormulationPartsTypesEnum.genitive, false);
          }
          else
            senderName = WordConverter.Decline(mail.tybh, FormulationPartsTypesEnum.genitive);
          // With refubh set, the result is "Получен ответ от <sender>" when reubh is set or sbh is
          // empty, and the trimmed sbh otherwise; no date prefix is added in this branch.
          if (mail.refubh)
          {
            if (mail.reubh || String.IsNullOrEmpty(mail.sbh))
              resultStr.AppendFormat("Получен ответ от {0}", senderName);
            else
              resultStr.Append(mail.sbh.Trim());
          }
          else
          {
            // Without refubh, the date of anubh is always prefixed. With reubh set, the rest of
            // the line is the reply-received phrase; otherwise it is the cleaned sbh text.
            if (mail.reubh)
              resultStr.AppendFormat("{0} получен ответ от {1}", mail.anubh.ToShortDateString(), senderName);
            else
            {
              string measResult = "";
              if (mail.sbh != null && mail.sbh.Length > 1)
              {
                // A leading dd.dd.dddd date in sbh is removed and the rest trimmed, so that only
                // the date of anubh appears. For example, sbh holding a ten-character date
                // followed by "Запрос исполнен" yields "<anubh date> запрос исполнен".
                Regex rgx = new Regex("^\\d\\d\\.\\d\\d\\.\\d\\d\\d\\d");
                string rawMeasResult = mail.sbh;
                if (rgx.Match(mail.sbh).Success)
                  rawMeasResult = rgx.Replace(rawMeasResult, "").Trim();
                //Меняем первую букву на маленькую
                if (rawMeasResult.Length > 1)
                {
                  // A remaining text of one character is kept as is, and an sbh of length 0 or 1
                  // skips the cleaning entirely (null becomes empty).
                  measResult = rawMeasResult.Substring(0, 1).ToLower() + rawMeasResult.Substring(1, rawMeasResult.Length - 1);
                }
                else
                  measResult = rawMeasResult;
              }
              else
                measResult = mail.sbh ?? string.Empty;

              resultStr.AppendFormat("{0} {1}", mail.anubh.ToShortDateString(), measResult.Trim());
            }
          }
        }
      }

      return resultStr.ToString();
    }
  }
}
