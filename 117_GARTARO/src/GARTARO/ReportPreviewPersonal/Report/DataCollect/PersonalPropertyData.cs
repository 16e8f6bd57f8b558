/*
 * Builds the citizen's property report model (ИмуществоГражданина) for one managed procedure,
 * either straight from the database or from a preloaded ManagerReportPreviewDataBuffer. Both
 * Collect overloads start from the seven fixed categories of CreateCategoryList and then fold in
 * three sources in order: personal-property items, item-list rows grouped by item group, and
 * debtor debts not marked as not included. Each source row becomes an Объект_ИГ through
 * create_ige_object. It is added to its category subtotal with p_add_to_category_sum and, when it
 * carries no foreign currency, to the grand total with p_add_to_sum. Categories are found by a
 * substring of their name, so rows from different sources that map to the same name share one
 * category.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;
using OBVEVO.Domain.PersonalProperty.PropertyItemInterface;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using GARTARO.ReportPreviewPersonal.Report.Models;
using GARTARO.PersonalProperty.Core;
using GARTARO.ReportPreviewPersonal.Models;
using OBVEVO.WebForms.Helpers;
namespace GARTARO.ReportPreviewPersonal.Report.DataCollect
{
  /// <summary>
  /// All members are static and no state is kept between calls; each Collect call builds and
  /// returns a new report object.
  /// </summary>
  public class PersonalPropertyData
  {
    /// <summary>
    /// Used only by ExtractValutaString, to record JSON read failures.
    /// </summary>
    private static readonly log4net.ILog _log = log4net.LogManager.GetLogger(typeof (PersonalPropertyData));
    /// <summary>
    /// Currency name treated as the default in ExtractValutaString: a matching value yields an
    /// empty currency, which lets the item count towards the grand total.
    /// </summary>
    private const string RUBLE_LITERAL = "Рубль";

    /// <summary>
    /// Reads groups, items, item lists, claims, contacts and debts from the database for
    /// manProcRow.manproc_id; the buffer overload below runs the same three passes over preloaded
    /// data.
    /// </summary>
    public static ИмуществоГражданина Collect(ManagerProcedureDS.ManagerProcedureRow manProcRow)
    {
      // Only GetPersonalPropertyGroups and GetPersonalPropertyList are used from this controller,
      // both on the shared DB.g_Connection.
      PersonalPropertyController controller = new PersonalPropertyController(DB.g_Connection, new Guid());
      IList<PersonalPropertyGroup> personPropertyGrps = controller.GetPersonalPropertyGroups();
      // группа "ценные бумаги" всегда пустая, деться некуда, переименуем в целях дополнительной информации
      // взята топорно из фактического печатного отчета
      personPropertyGrps.First<PersonalPropertyGroup>(i => i.GroupId == DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.OtherSecurities)).Title = "Ценные бумаги и прочие финансовые инструменты";
      List<PersonalPropertyGroup> groupsTemplate = personPropertyGrps.ToList<PersonalPropertyGroup>();
      // All personal-property items of the procedure across every group, filtered per group later
      // in memory.
      List<PersonalPropertyItem> allItems = controller.GetPersonalPropertyList(manProcRow.manproc_id).ToList<PersonalPropertyItem>();
      // отсекаем дебиторку с отметкой "не включено в ИГ"
      List<PersonalPropertyItem> anotherItems = new List<PersonalPropertyItem>();
      foreach (PersonalPropertyItem item in allItems)
      {
        // The || short-circuits, so ItemInfo is deserialized only for accounts-receivable items;
        // of those, items whose JSON sets NotIncluded are dropped, and every item of any other
        // group is kept.
        if ((item.GroupId != PersonalPropertyGroupsHelper.ACCOUNTS_RECEIVABLE_GROUP) || (!(JsonConvert.DeserializeObject<DebtorsDebtItem>(item.ItemInfo).NotIncluded)))
          anotherItems.Add(item);
      }

      // The result starts with the seven preset categories and an empty grand total whose
      // Включается and Исключается costs are all null.
      ИмуществоГражданина person_property = new ИмуществоГражданина() { Список_объектов = CreateCategoryList(), Итоговая_стоимость = CreateEmptyCostInfo() };
      // category_num is the number prefix given to a category that has to be appended; it advances
      // only when a lookup finds no existing category, and it carries over across all three
      // passes.
      int category_num = 1;
      // line, temp and item_cat are captured by the lambdas of all three passes; each pass
      // overwrites them before reading them.
      string line = string.Empty;
      Категория_объектов_ИГ temp = new Категория_объектов_ИГ();
      Категория_объектов_ИГ item_cat = new Категория_объектов_ИГ();

      // по привычному алгоритму 

      groupsTemplate.ForEach(delegate(PersonalPropertyGroup group)
      {
        // фильтр по группе
        List<PersonalPropertyItem> groupItems = anotherItems.Where(i => i.GroupId == group.GroupId).ToList<PersonalPropertyItem>();

        // The group title is the lookup key; for the renamed securities group it is the text of
        // preset category 6.
        line = group.Title;
        // Immovable property, means of individualization and every custom group are routed to the
        // Иное имущество category instead of a category named after the group.
        if (group.GroupId == DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.ImmovableProperty)
            || group.GroupId == DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.MeansOfIndividualization)
            || group.IsCustom
            )
        {//пользовательские или импортированные группы или группы других типов - грузим в "иное имущество"
          line = "Иное имущество";
        }
        // A candidate category is built first but kept only when the lookup below finds nothing.
        item_cat = new Категория_объектов_ИГ() { Наименование = category_num.ToString() + ". " + line, Итоговая_стоимость_в_категории = CreateEmptyCostInfo(), Список_объектов = new List<Объект_ИГ>() };
        // Contains is an ordinal, case-sensitive substring test, and the preset names carry a
        // number prefix and a suffix. For example, line Движимое имущество matches 2. Движимое
        // имущество всего, в том числе: but not 1. Недвижимое имущество, whose д is lowercase. The
        // first match in list order wins, and the presets come first.
        temp = person_property.Список_объектов.FirstOrDefault(existingObject => existingObject.Наименование.Contains(line));
        if (temp != null)
        {
          item_cat = temp;
        }
        else
        {
          // No match: the candidate keeps the current number and the counter moves on for the next
          // new category.
          category_num++;
        }

        // проход по группе
        groupItems.ForEach(delegate(PersonalPropertyItem item)
                                {
                                  // BuildSimpleItem picks the name, currency and prices from the
                                  // item's deserialized details.
                                  Объект_ИГ propertyObject = BuildSimpleItem(item);
                                  p_add_to_category_sum(item_cat, propertyObject);
                                  // A foreign-currency item still counts in its category subtotal
                                  // but is left out of the grand total.
                                  if (string.IsNullOrEmpty(propertyObject.Сведения_о_стоимости.Валюта))
                                    p_add_to_sum(person_property, propertyObject);
                                  item_cat.Список_объектов.Add(propertyObject);
                                });

        // Only a newly built category is appended; a matched one is already in the list and was
        // filled in place.
        if (temp == null)
        {
          person_property.Список_объектов.Add(item_cat);
        }
      });

      // блок имущества, высчитываемого из ИТОГО
      List<ItemGroupDS.ItemGroupRow> item_groups = ItemGroupBO.GetList(manProcRow.manproc_id).ItemGroup.ToList<ItemGroupDS.ItemGroupRow>();
      // All item rows of the procedure are loaded once; each group below filters them in memory by
      // group_id.
      List<ItemListDS.ItemListRow> item_lst = ItemListBO.GetItemList(manProcRow.manproc_id).ItemList.ToList<ItemListDS.ItemListRow>();  
      item_groups.ForEach(delegate(ItemGroupDS.ItemGroupRow group)
      {
        // фильтр по группе
        List<ItemListDS.ItemListRow> groupItems = item_lst.Where(i => i.group_id == group.group_id).ToList<ItemListDS.ItemListRow>();

        // The category comes from the system kind of the group, not from the group's own name; see
        // GetCategoryName.
        line = GetCategoryName(group.group_id);
        item_cat = new Категория_объектов_ИГ() { Наименование = category_num.ToString() + ". " + line, Итоговая_стоимость_в_категории = CreateEmptyCostInfo(), Список_объектов = new List<Объект_ИГ>() };
        temp = person_property.Список_объектов.FirstOrDefault(existingObject => existingObject.Наименование.Contains(line));
        if (temp != null)
        {
          item_cat = temp;
        }
        else
        {
          category_num++;
        }

        // проход по группе
        groupItems.ForEach(delegate(ItemListDS.ItemListRow item)
                                {
                                  string reason_for_exclusion = string.Empty;
                                  // A null reason from the database becomes an empty string, so
                                  // create_ige_object always gets text.
                                  if (!item.Isreason_for_exclusionNull()) { reason_for_exclusion = item.reason_for_exclusion; }
                                  #region Получаем данные залогодержателя
                                  string mortgageeContactName = string.Empty;
                                  // A pledge claim on the item leads to the mortgagee. The chain
                                  // is claim row, then its creditor registry row, then that
                                  // registry's contact, and each step reads row 0 of what was
                                  // loaded.
                                  if (!item.Isclaim_idNull())
                                  {
                                    CreditorRegistryDS crDS = new CreditorRegistryDS();
                                    CreditorClaimBO.GetById(item.claim_id, crDS);
                                    CreditorRegistryBO.GetById(crDS.CreditorClaim[0].registry_id, crDS);
                                    ContactDS contactDS = ContactBO.GetById(crDS.CreditorRegistry[0].contact_id);
                                    mortgageeContactName = ContactBO.GetContactName(contactDS.Contact[0].contact_id, true, true);
                                    // The INN follows an HTML <br/> tag, so the mortgagee text is
                                    // built for HTML output.
                                    if (!contactDS.Contact[0].IsinnNull()) { mortgageeContactName = mortgageeContactName + "<br/>ИНН " + contactDS.Contact[0].inn; }

                                  }
                                  #endregion
                                  string valuta = string.Empty;
                                  string name = item.name;
                                  // Default value is the manager's estimate; cash and accounts
                                  // override it below.
                                  double cost = item.price_estimation;
                                  // денежные средства и счета
                                  if (item.group_id == DBCommon.GetGuid(DBCommon.SystemItemGroups.CashAssets) || item.group_id == DBCommon.GetGuid(DBCommon.SystemItemGroups.BankDepositeAccounts))
                                  {
                                    // Exact, case-sensitive comparison with lowercase рубль. Any
                                    // other non-empty value is kept as the currency, which keeps
                                    // the item out of the grand total.
                                    if (item.valuta != "рубль") { valuta = item.valuta; }
                                    // For cash and accounts the report uses item_sum instead of
                                    // price_estimation.
                                    cost = item.item_sum;
                                    if (!item.IsbankNull())
                                    {
                                      // The account is read from the database; when a row exists
                                      // the display name becomes Счет, the account number and the
                                      // bank full name, otherwise item.name stays.
                                      DeptorAccountDS accountDS = DeptorAccountBO.GetById(item.bank);
                                      if (accountDS.DeptorAccount.Count > 0)
                                      {
                                        name = "Счет " + accountDS.DeptorAccount[0].account;
                                        name = name + ", " + accountDS.DeptorAccount[0].bank_fullname;
                                      }
                                    }
                                  }

                                  // No appraiser value exists for these rows, so only the
                                  // manager's cost is filled.
                                  Объект_ИГ propertyObject = create_ige_object(name, valuta, item.item_exclude, cost, null, reason_for_exclusion, mortgageeContactName);
                                  p_add_to_category_sum(item_cat, propertyObject);
                                  if (string.IsNullOrEmpty(valuta))
                                    p_add_to_sum(person_property, propertyObject);
                                  item_cat.Список_объектов.Add(propertyObject);
                                });

        if (temp == null)
        {
          person_property.Список_объектов.Add(item_cat);
        }
      });

      // Дебиторская задолженность
      // список должников
      List<DeptorsDebtDS.DeptorsDebtRow> debts = DeptorDebtsBO.GetByManProcId(manProcRow.manproc_id).DeptorsDebt.Where(debt => !(debt.not_included)).ToList<DeptorsDebtDS.DeptorsDebtRow>();
      // Preset category 4 contains this text and precedes any appended category, so the lookup
      // below finds it and the debts are added to it.
      line = "Дебиторская задолженность";
      item_cat = new Категория_объектов_ИГ() { Наименование = category_num.ToString() + ". " + line, Итоговая_стоимость_в_категории = CreateEmptyCostInfo(), Список_объектов = new List<Объект_ИГ>() };
      temp = person_property.Список_объектов.FirstOrDefault(existingObject => existingObject.Наименование.Contains(line));
      if (temp != null)
      {
        item_cat = temp;
      }
      else
      {
        category_num++;
      }

      debts.ForEach(delegate(DeptorsDebtDS.DeptorsDebtRow debit_item)
      {
        string name = debit_item.DebitorName;
        // The debtor INN is joined with a plain comma here, unlike the <br/> used for mortgagees.
        if (!debit_item.IsinnNull()) { name = name + ", ИНН " + debit_item.inn; }
        string reason_for_exclusion = string.Empty;
        if (!debit_item.Isreason_for_exclusionNull()) { reason_for_exclusion = debit_item.reason_for_exclusion; }
        // The current amount owed comes from DeptorDebtsBO.GetCurrentSumm; a debt with a positive
        // price_sold is reported with a zero balance.
        double balance = DeptorDebtsBO.GetCurrentSumm(debit_item);
        if (debit_item.price_sold > 0)
          balance = 0;
        // Debts get no appraiser cost, so if excluded they count in the excluded column through
        // their manager's balance (see p_add_to_sum).
        Объект_ИГ propertyObject = create_ige_object(name, string.Empty, debit_item.item_exclude, balance, null, reason_for_exclusion);
        p_add_to_category_sum(item_cat, propertyObject);
        // Debts carry no currency, so each one also adds to the grand total.
        p_add_to_sum(person_property, propertyObject);
        item_cat.Список_объектов.Add(propertyObject);
      });

      if (temp == null)
      {
        person_property.Список_объектов.Add(item_cat);
      }

      return person_property;
    }
    //===========================================================================
    public static ИмуществоГражданина Collect(ManagerReportPreviewDataBuffer dataBuffer)
    {
      ManagerReportPreviewDataBuffer buffer = dataBuffer;

      IEnumerable<ItemGroupDS.ItemGroupRow> item_groups = buffer.GetPersonalItemGroups();
      // группа "ценные бумаги" всегда пустая, деться некуда, переименуем в целях дополнительной информации
      // взята топорно из фактического печатного отчета
      item_groups.First<ItemGroupDS.ItemGroupRow>(i => i.group_id == DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.OtherSecurities)).name = "Ценные бумаги и прочие финансовые инструменты";
      List<ItemGroupDS.ItemGroupRow> groupsTemplate = item_groups.ToList<ItemGroupDS.ItemGroupRow>();
      // Items come from the buffer and go through the same not-included receivables filter as in
      // the database overload.
      IList<PersonalPropertyItem> allItems = buffer.PersonalPropertyItems;

      // отсекаем дебиторку с отметкой "не включено в ИГ"
      List<PersonalPropertyItem> anotherItems = new List<PersonalPropertyItem>();
      foreach (PersonalPropertyItem item in allItems)
      {
        if ((item.GroupId != PersonalPropertyGroupsHelper.ACCOUNTS_RECEIVABLE_GROUP) || (!(JsonConvert.DeserializeObject<DebtorsDebtItem>(item.ItemInfo).NotIncluded)))
            anotherItems.Add(item);
      }

      ИмуществоГражданина person_property = new ИмуществоГражданина() { Список_объектов = CreateCategoryList(), Итоговая_стоимость = CreateEmptyCostInfo() };
      int category_num = 1;
      string line = string.Empty;
      Категория_объектов_ИГ temp = new Категория_объектов_ИГ();
      Категория_объектов_ИГ item_cat = new Категория_объектов_ИГ();

      // по привычному алгоритму 

      groupsTemplate.ForEach(delegate(ItemGroupDS.ItemGroupRow group)
      {
        // фильтр по группе
        List<PersonalPropertyItem> groupItems = anotherItems.Where(i => i.GroupId == group.group_id).ToList<PersonalPropertyItem>();

        line = group.name;
        // Uses the row's name and iscustom in place of Title and IsCustom; the routing to Иное
        // имущество is the same.
        if (group.group_id == DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.ImmovableProperty)
            || group.group_id == DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.MeansOfIndividualization)
            || group.iscustom
            )
        {//пользовательские или импортированные группы или группы других типов - грузим в "иное имущество"
          line = "Иное имущество";
        }
        item_cat = new Категория_объектов_ИГ() { Наименование = category_num.ToString() + ". " + line, Итоговая_стоимость_в_категории = CreateEmptyCostInfo(), Список_объектов = new List<Объект_ИГ>() };
        temp = person_property.Список_объектов.FirstOrDefault(existingObject => existingObject.Наименование.Contains(line));
        if (temp != null)
        {
          item_cat = temp;
        }
        else
        {
          category_num++;
        }

        // проход по группе
        groupItems.ForEach(delegate(PersonalPropertyItem item)
        {
          Объект_ИГ propertyObject = BuildSimpleItem(item);
          p_add_to_category_sum(item_cat, propertyObject);
          if (string.IsNullOrEmpty(propertyObject.Сведения_о_стоимости.Валюта))
            p_add_to_sum(person_property, propertyObject);
          item_cat.Список_объектов.Add(propertyObject);
        });

        if (temp == null)
        {
          person_property.Список_объектов.Add(item_cat);
        }
      });

      // The second pass walks every item group in the buffer's ItemGroupDS; each group filters the
      // buffer's item list by group_id.
      OBVEVO.Data.ItemGroupDS.ItemGroupDataTable item_groups_dt = buffer.ItemGroupDS.ItemGroup;
      ItemListDS.ItemListDataTable item_lst = buffer.ItemListDS.ItemList;
      item_groups_dt.ForEach(delegate(ItemGroupDS.ItemGroupRow group)
      {
          List<ItemListDS.ItemListRow> groupItems = item_lst.Where(i => i.group_id == group.group_id).ToList<ItemListDS.ItemListRow>();
          // The category name again comes from the system group kind, as in the database overload.
          line = GetCategoryName(group.group_id);
          item_cat = new Категория_объектов_ИГ() { Наименование = category_num.ToString() + ". " + line, Итоговая_стоимость_в_категории = CreateEmptyCostInfo(), Список_объектов = new List<Объект_ИГ>() };
          temp = person_property.Список_объектов.FirstOrDefault(existingObject => existingObject.Наименование.Contains(line));
          if (temp != null)
              item_cat = temp;
          else
              category_num++;
           // проход по группе
           groupItems.ForEach(delegate(ItemListDS.ItemListRow item)
           {
              string reason_for_exclusion = string.Empty;
              if (!item.Isreason_for_exclusionNull()) { reason_for_exclusion = item.reason_for_exclusion; }
              #region Получаем данные залогодержателя
              string mortgageeContactName = string.Empty;
              if (!item.Isclaim_idNull())
              {
                    // The mortgagee chain is resolved inside the buffer: claim by id, its registry
                    // row by registry_id, then the contact row. The name is built from that row by
                    // the GetContactName overload that takes a row.
                    CreditorRegistryDS.CreditorClaimRow claimRow = buffer.CreditroRegistryDsGetClaimById(item.claim_id);
                    OBVEVO.Data.CreditorRegistryDS.CreditorRegistryRow crRow = buffer.CreditorRegistryDS.CreditorRegistry.FindByregistry_id(claimRow.registry_id);
                    OBVEVO.Data.ContactDS.ContactRow contactRow = buffer.ContactDsGetById(crRow.contact_id);
                    mortgageeContactName = ContactBO.GetContactName(contactRow,true,true);
                    if (!contactRow.IsinnNull()) { mortgageeContactName = mortgageeContactName + "<br/>ИНН " + contactRow.inn; }

              }
              #endregion
              string valuta = string.Empty;
              string name = item.name;
              double cost = item.price_estimation;
              // денежные средства и счета
              if (item.group_id == OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.SystemItemGroups.CashAssets) || item.group_id == OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.SystemItemGroups.BankDepositeAccounts))
              {
                  // The same lowercase рубль comparison as in the database overload.
                  if (item.valuta != "рубль") { valuta = item.valuta; }
                  cost = item.item_sum;
                  if (!item.IsbankNull())
                  {
                      // Bank account details are read from the database even in this buffered
                      // overload.
                      OBVEVO.Data.DeptorAccountDS accountDS = OBVEVO.Data.BO.DeptorAccountBO.GetById(item.bank);
                      if (accountDS.DeptorAccount.Count > 0)
                      {
                          name = "Счет " + accountDS.DeptorAccount[0].account;
                          name = name + ", " + accountDS.DeptorAccount[0].bank_fullname;
                      }
                  }
              }

              Объект_ИГ propertyObject = create_ige_object(name, valuta, item.item_exclude, cost, null, reason_for_exclusion, mortgageeContactName);
              p_add_to_category_sum(item_cat, propertyObject);
              if (string.IsNullOrEmpty(valuta))
                  p_add_to_sum(person_property, propertyObject);
                item_cat.Список_объектов.Add(propertyObject);
           });

          if (temp == null)
          {
              person_property.Список_объектов.Add(item_cat);
          }
      });      

      // Дебиторская задолженность
      // список должников
      List<DeptorsDebtDS.DeptorsDebtRow> debts = buffer.DebtorsDebtDS.DeptorsDebt.Where(debt => !(debt.not_included)).ToList<DeptorsDebtDS.DeptorsDebtRow>();
      line = "Дебиторская задолженность";
      item_cat = new Категория_объектов_ИГ() { Наименование = category_num.ToString() + ". " + line, Итоговая_стоимость_в_категории = CreateEmptyCostInfo(), Список_объектов = new List<Объект_ИГ>() };
      temp = person_property.Список_объектов.FirstOrDefault(existingObject => existingObject.Наименование.Contains(line));
      if (temp != null)
      {
        item_cat = temp;
      }
      else
      {
        category_num++;
      }

      debts.ForEach(delegate(DeptorsDebtDS.DeptorsDebtRow debit_item)
      {
        string name = debit_item.DebitorName;
        if (!debit_item.IsinnNull()) { name = name + ", ИНН " + debit_item.inn; }
        string reason_for_exclusion = string.Empty;
        if (!debit_item.Isreason_for_exclusionNull()) { reason_for_exclusion = debit_item.reason_for_exclusion; }
        // The same balance rule as above: a positive price_sold reports the debt at zero.
        double balance = DeptorDebtsBO.GetCurrentSumm(debit_item);
        if (debit_item.price_sold > 0)
            balance = 0;
        Объект_ИГ propertyObject = create_ige_object(name, string.Empty, debit_item.item_exclude, balance, null, reason_for_exclusion);
        p_add_to_category_sum(item_cat, propertyObject);
        p_add_to_sum(person_property, propertyObject);
        item_cat.Список_объектов.Add(propertyObject);
      });

      if (temp == null)
      {
        person_property.Список_объектов.Add(item_cat);
      }

      return person_property;
    }
    //===========================================================================

    #region Helpers

    private static string ExtractValutaString(PersonalPropertyItem item)
    {
      // Returns the valuta entry of the item's ItemInfo JSON, or an empty string when the entry is
      // missing, equals RUBLE_LITERAL, or the JSON cannot be read. Errors are logged and
      // swallowed, so such an item counts as if it had no currency.
      string retval = string.Empty;
      try
      {
        IDictionary<string, object> valuesList = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);
        if (valuesList.ContainsKey("valuta"))
        {
          // A null value makes ToString throw here; the catch turns that into an empty currency.
          string strVal = valuesList["valuta"].ToString();
          if (strVal != RUBLE_LITERAL) retval = strVal;
        }
      }
      catch (Exception exc)
      {
        _log.ErrorFormat("Ошибка при получении валюты для денежных средств и счетов: {0}", exc);
      }
      return retval;
    }
		
    private static Объект_ИГ BuildSimpleItem(PersonalPropertyItem groupItem)
    {
      // The factory turns the JSON ItemInfo into a typed item for the group, and that type decides
      // which branches below apply.
      BasePropertyItem basePropItem = PropertyItemFactory.Create(groupItem.ItemInfo, groupItem.GroupId);
      // A null or empty reason is normalized to an empty string.
      string reason_for_exclusion = string.IsNullOrEmpty(groupItem.ReasonForExcluded) ? string.Empty : groupItem.ReasonForExcluded;
      string currency = ExtractValutaString(groupItem);
      // Types implementing IReportable supply the display text; any other type gets an empty name
      // unless the receivables branch replaces it.
      string item_string = basePropItem as IReportable != null ? ((IReportable)basePropItem).GetReportString() : string.Empty;
      #region Получаем данные залогодержателя
      string mortgageeContactName = BuildMortgageeString(basePropItem);
      #endregion
      // When the INN is blank the stored item Name is used as is; otherwise the debtor's name from
      // the JSON gets , ИНН and the number appended.
      if (groupItem.GroupId == PersonalPropertyGroupsHelper.ACCOUNTS_RECEIVABLE_GROUP) // для дебиторки - вставка ИНН
      {
        var debtorItem = basePropItem as DebtorsDebtItem;
        if (string.IsNullOrEmpty(debtorItem.INN))
          item_string = groupItem.Name;
        else
          item_string = debtorItem.Name + ", ИНН " + debtorItem.INN;
      }

      // Both prices start as null, which the summing helpers treat as nothing to add.
      double? price_manager = null, price_manager_cost = null;
      var sale_item = basePropItem as PersonalPropertySale;
      if (sale_item != null)
      {
        double price_manager_tmp;
        // Sale items keep prices as text. TryParse uses the current culture, and text that fails
        // to parse leaves the price null rather than zero.
        if (double.TryParse(sale_item.PriceByManager, out price_manager_tmp))
          price_manager = price_manager_tmp;

        double price_manager_cost_tmp;
        if (double.TryParse(sale_item.PriceByAppraiser, out price_manager_cost_tmp))
          price_manager_cost = price_manager_cost_tmp;
      }
      else
      {
        // Account items carry only a balance, which is reported as the manager's price with no
        // appraiser price.
        var account_item = basePropItem as AccountItem;
        if (account_item != null)
        {
          double price_manager_tmp;
          if (double.TryParse(account_item.Balance, out price_manager_tmp))
            price_manager = price_manager_tmp;
        }
        else
        {
          // Every other type takes the numeric prices stored on the item itself.
          price_manager = groupItem.PriceByManager;
          price_manager_cost = groupItem.PriceByAppraisal;
        }
      }

      return create_ige_object(item_string, currency, groupItem.IsExcluded, price_manager, price_manager_cost, reason_for_exclusion, mortgageeContactName);
    }

    private static string BuildMortgageeString(BasePropertyItem basePropItem)
    {
      // Only sale items can name a mortgagee. Any other type, or a sale without MortgageeItem,
      // yields an empty string, and the INN follows a <br/> tag as in the database path.
      var saleItem = basePropItem as PersonalPropertySale;
      if (saleItem == null)
        return string.Empty;
      if (saleItem.MortgageeItem == null)
        return string.Empty;
      string mortgageeContactName = saleItem.MortgageeItem.Name;
      if (!string.IsNullOrEmpty(saleItem.MortgageeItem.Inn))
        mortgageeContactName = mortgageeContactName + "<br/>ИНН " + saleItem.MortgageeItem.Inn;

      return mortgageeContactName;
    }

    private static Объект_ИГ create_ige_object(string name, string valuta_name, bool is_exclude, double? balance, double? cost_by_ku, string why_exclude = "", string mortgagee = "")
    {
      // Only one side of the cost info gets the values, the side chosen by is_exclude. The other
      // side is an empty СтоимостьОбъектаИГ whose costs stay null. Example: is_exclude true,
      // balance 100, cost_by_ku null gives Исключается.Стоимость_от_АУ = 100 and an empty
      // Включается.
      Объект_ИГ ige_object = new Объект_ИГ() { Наименование_объекта = name, Залогодержатель = mortgagee, Объект_исключен = is_exclude, Сведения_о_стоимости = new СведенияОСтоимостиИГ() { Валюта = valuta_name } };
      if (ige_object.Объект_исключен)
      {
        ige_object.Сведения_о_стоимости.Исключается = new СтоимостьОбъектаИГ() { Стоимость_от_АУ = balance, Стоимость_от_оценщика = cost_by_ku };
        ige_object.Сведения_о_стоимости.Включается = new СтоимостьОбъектаИГ();
      }
      else
      {
        ige_object.Сведения_о_стоимости.Исключается = new СтоимостьОбъектаИГ();
        ige_object.Сведения_о_стоимости.Включается = new СтоимостьОбъектаИГ() { Стоимость_от_АУ = balance, Стоимость_от_оценщика = cost_by_ku };
      }
      ige_object.Основание_исключения = why_exclude;
      return ige_object;
    }

    private static void p_add_to_sum(ИмуществоГражданина TargetContainer, Категория_объектов_ИГ Summand)
    {
      // Adds a whole category subtotal to the grand total: the included manager and appraiser
      // costs and the excluded appraiser cost.
      TargetContainer.Итоговая_стоимость.Включается.Стоимость_от_АУ = a_plus_b(TargetContainer.Итоговая_стоимость.Включается.Стоимость_от_АУ, Summand.Итоговая_стоимость_в_категории.Включается.Стоимость_от_АУ);
      TargetContainer.Итоговая_стоимость.Включается.Стоимость_от_оценщика = a_plus_b(TargetContainer.Итоговая_стоимость.Включается.Стоимость_от_оценщика, Summand.Итоговая_стоимость_в_категории.Включается.Стоимость_от_оценщика);
      TargetContainer.Итоговая_стоимость.Исключается.Стоимость_от_оценщика = a_plus_b(TargetContainer.Итоговая_стоимость.Исключается.Стоимость_от_оценщика, Summand.Итоговая_стоимость_в_категории.Исключается.Стоимость_от_оценщика);
    }

    private static void p_add_to_sum(ИмуществоГражданина TargetContainer, Объект_ИГ Summand)
    {
      // Included manager and appraiser costs are summed separately into the grand total.
      TargetContainer.Итоговая_стоимость.Включается.Стоимость_от_АУ = a_plus_b(TargetContainer.Итоговая_стоимость.Включается.Стоимость_от_АУ, Summand.Сведения_о_стоимости.Включается.Стоимость_от_АУ);
      TargetContainer.Итоговая_стоимость.Включается.Стоимость_от_оценщика = a_plus_b(TargetContainer.Итоговая_стоимость.Включается.Стоимость_от_оценщика, Summand.Сведения_о_стоимости.Включается.Стоимость_от_оценщика);
      // The excluded column gets one figure per object: the appraiser's cost when above zero,
      // otherwise the manager's. Example: an excluded object with manager 100 and appraiser null
      // adds 100; with appraiser 50 it adds 50. Итоговая_стоимость.Исключается.Стоимость_от_АУ is
      // never written here.
      if (Summand.Сведения_о_стоимости.Исключается.Стоимость_от_оценщика > 0)
      {
        TargetContainer.Итоговая_стоимость.Исключается.Стоимость_от_оценщика = a_plus_b(TargetContainer.Итоговая_стоимость.Исключается.Стоимость_от_оценщика, Summand.Сведения_о_стоимости.Исключается.Стоимость_от_оценщика);
      }
      else
      {
        TargetContainer.Итоговая_стоимость.Исключается.Стоимость_от_оценщика = a_plus_b(TargetContainer.Итоговая_стоимость.Исключается.Стоимость_от_оценщика, Summand.Сведения_о_стоимости.Исключается.Стоимость_от_АУ);
      }
    }

    private static void p_add_to_category_sum(Категория_объектов_ИГ category, Объект_ИГ Summand)
    {
      // Same rule as p_add_to_sum for objects, applied to one category's subtotal and for every
      // item, whatever its currency.
      category.Итоговая_стоимость_в_категории.Включается.Стоимость_от_АУ = a_plus_b(category.Итоговая_стоимость_в_категории.Включается.Стоимость_от_АУ, Summand.Сведения_о_стоимости.Включается.Стоимость_от_АУ);
      category.Итоговая_стоимость_в_категории.Включается.Стоимость_от_оценщика = a_plus_b(category.Итоговая_стоимость_в_категории.Включается.Стоимость_от_оценщика, Summand.Сведения_о_стоимости.Включается.Стоимость_от_оценщика);
      if (Summand.Сведения_о_стоимости.Исключается.Стоимость_от_оценщика > 0)
      {
        category.Итоговая_стоимость_в_категории.Исключается.Стоимость_от_оценщика = a_plus_b(category.Итоговая_стоимость_в_категории.Исключается.Стоимость_от_оценщика, Summand.Сведения_о_стоимости.Исключается.Стоимость_от_оценщика);
      }
      else
      {
        category.Итоговая_стоимость_в_категории.Исключается.Стоимость_от_оценщика = a_plus_b(category.Итоговая_стоимость_в_категории.Исключается.Стоимость_от_оценщика, Summand.Сведения_о_стоимости.Исключается.Стоимость_от_АУ);
      }
    }

    private static double? a_plus_b(double? a, double? b)
    {
      // Null-aware addition: a null b returns a unchanged, and a null a counts as 0. Examples:
      // (null, 5) gives 5, (3, null) gives 3, (null, null) gives null, so a total stays null until
      // some value is added.
      if (b == null) return a;
      if (a == null) a = 0;
      double? c = a + b;
      a = c;
      return c;
    }

    private static СведенияОСтоимостиИГ CreateEmptyCostInfo()
    {
      // Both sides start as empty cost objects, so the summing helpers can write into them without
      // null checks on the containers.
      return new СведенияОСтоимостиИГ() { Включается = new СтоимостьОбъектаИГ(), Исключается = new СтоимостьОбъектаИГ() };
    }

    private static List<Категория_объектов_ИГ> CreateCategoryList()
    {
      string coll_sufix_message = " всего, в том числе:";
      // The seven preset categories. The Contains lookups in Collect depend on these exact texts,
      // so editing one changes where groups and debts land.
      string[] coll_names = new string[] { "1. Недвижимое имущество", "2. Движимое имущество", "3. Денежные средства", "4. Дебиторская задолженность", "5. Акции и иное участие в коммерческих организациях", "6. Ценные бумаги и прочие финансовые инструменты", "7. Иное имущество" };
      List<Категория_объектов_ИГ> retval = new List<Категория_объектов_ИГ>();
      coll_names.ForEach(delegate(string item)
      {
        // Денежные средства gets the bare suffix всего and the rest get всего, в том числе:; the
        // captured suffix is set anew for each name.
        if (item == "3. Денежные средства") coll_sufix_message = " всего";
        else coll_sufix_message = " всего, в том числе:";
        Категория_объектов_ИГ cat = new Категория_объектов_ИГ() { Наименование = item + coll_sufix_message, Итоговая_стоимость_в_категории = CreateEmptyCostInfo(), Список_объектов = new List<Объект_ИГ>() };
        retval.Add(cat);
      });
      return retval;
    }

    private static string GetCategoryName(Guid group_id)
    {
      string category = string.Empty;
      // Maps a system item group to one of the preset category texts. Land plots, buildings,
      // constructions, unfinished construction and property complexes go to Недвижимое имущество,
      // OtherSecurities counts as movable property, and any kind not listed falls to Иное
      // имущество.
      var systemGroup = DBCommon.GetItemGroup(group_id);
      switch (systemGroup)
      {
        case DBCommon.SystemItemGroups.LandPlot: // Земельные участки
        case DBCommon.SystemItemGroups.Buildings: // Здания и помещения
        case DBCommon.SystemItemGroups.Constructions:
        case DBCommon.SystemItemGroups.IncomplConstr:
        case DBCommon.SystemItemGroups.PropertyComplex:
            category = "Недвижимое имущество"; break;
        case DBCommon.SystemItemGroups.Movable:
        case DBCommon.SystemItemGroups.OtherSecurities:
            category = "Движимое имущество"; break;
        case DBCommon.SystemItemGroups.CashAssets:
        case DBCommon.SystemItemGroups.BankDepositeAccounts:
            category = "Денежные средства"; break;// Денежные средства
        default: category = "Иное имущество"; break; // Иное имущество
      }
      return category;
    }
    #endregion
  }
}
