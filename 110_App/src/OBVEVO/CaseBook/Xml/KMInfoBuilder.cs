/*
 * Builds and validates the XML document that lists a procedure's asset pool: asset categories with
 * their objects, debts owed to the debtor, and the debtor's property held by third parties.
 * CreateXml calls CollectData, whose GetItems walks the non-deleted categories and items from
 * AssetsDataLogic. It adds data to items by category name (cash, VAT, transport, other) and by
 * pledge status, then appends the receivables and third-party categories when they have entries.
 * BuildXml serializes the result and checks it against the OI_KM scheme before the bytes are
 * returned.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using log4net;
using Newtonsoft.Json;
using OBVEVO.CaseBook.DatamartExport.Xml;
using OBVEVO.CaseBook.Misc;
using System.Xml.Serialization;
using System.Xml.Schema;
using OBVEVO.CaseBook.DataMart;
using OBVEVO.CaseBook.Xml;
using OBVEVO.CaseBook.DataMart.MessageContracts;
using OBVEVO.CaseBook.Data;
using OBVEVO.CaseBook.ProcedureCashier;
using GARTARO.Domain.DebtorDebt;

namespace OBVEVO.CaseBook.Xml {
  class KMInfoBuilder {
    private static readonly ILog _log = LogManager.GetLogger(typeof(CurrentClaimsInfoBuilder));

    /// <summary>
    /// GetTagString indexes this array with an item's Tag. Index 0 holds an empty string, so tag 0
    /// exports an empty Подгруппа.
    /// </summary>
    readonly string[] ASSETS_NAMES = new[] { "",
                                      "Имущество являющееся предметом залога",
                                      "Социально значимые объекты",
                                      "Жилые дома",
                                      "Иные",
                                      "Движимое имущество" };

    /// <summary>
    /// Schema errors and CaseBookException are rethrown as they are, and any other failure is
    /// wrapped in a plain Exception. Schema failures found during validation arrive here already
    /// wrapped by Validate, so they take the wrapping branch and end up nested twice.
    /// </summary>
    public Byte[] CreateXml(Guid manprocId) {
      try {
        return BuildXml(CollectData(manprocId)).ToArray();
      }
      catch (Exception ex) {
        if (ex is XmlSchemaException)
          throw;
        if (ex is CaseBookException)
          throw;
        throw new Exception(String.Format("Ошибка при формировании XML для конкурсной массы!"), ex);
      }
    }

    /// <summary>
    /// Takes the first procedure row without checking the count, so an unknown id throws on Rows[0]
    /// and CreateXml wraps that error. Схема is fixed at "5", and the date stamp uses the current
    /// local time.
    /// </summary>
    public Оперативно_рабочая_информация_о_конкурсной_массе CollectData(Guid manprocId) {
      var manProcRow = EftaDomain.Procedures.GetProcInstanceById(manprocId).Rows[0];

      var result = new Оперативно_рабочая_информация_о_конкурсной_массе() {
        Схема = "5",
        Информация_на_дату = XMLModelDateHelper.GetDateString(DateTime.Now),
        Конкурсная_масса = GetItems(manprocId).ToArray()
      };

      return result;
    }

    /// <summary>
    /// Builds one Категория for each non-deleted category that has at least one non-deleted object,
    /// so a category whose objects are all deleted is left out. Objects are loaded per category by
    /// its TypeName. The receivables and third-party property categories are appended last, each
    /// only when its method returns one.
    /// </summary>
    public List<Категория> GetItems(Guid manprocId) {
      var items = new List<Категория>();
      var massCats = AssetsDataLogic.GetAssetsCategoryForManProc(manprocId);
      #region Категории
      foreach (var massCat in massCats.Rows) {
        if (!massCat.IsDeleted) {


          var catXml = new Категория() {
            Группа = massCat.TypeName
          };
          var massCatItems = new List<Объект>();

          #region Объекты
          foreach (var massItemRow in AssetsDataLogic.GetAssetsForManProc(manprocId, massCat.TypeName).Rows) {
            if (!massItemRow.IsDeleted) {

              var massItem = new Объект() {
                ID_Объекта = massItemRow.Id,
                Подгруппа = massItemRow.IsTagNull() ? null : GetTagString(massItemRow.Tag),
                Номер = massItemRow.RegNum,
                Инвентарный_номер = massItemRow.IsInvNumNull() ? null : massItemRow.InvNum,
                Наименование = massItemRow.IsNameNull() ? null : massItemRow.Name,
                Год_выпуска = massItemRow.IsYearNull() ? null : massItemRow.Year.ToString(),
                Количество = new Количество() {
                  Единиц = massItemRow.IsQtyNull() ? Convert.ToDouble(null) : Math.Round(massItemRow.Qty, 2),
                  Мера = massItemRow.IsMeasureNull() ? null : massItemRow.Measure
                },
                // КМ 3.0!!! для: Денежные средства следует использовать дополнительный элемент
                Стоимость = new OBVEVO.CaseBook.DatamartExport.Xml.Стоимость() {
                  Первоначальная = massItemRow.IsInitPriceNull() ? Convert.ToDouble(null) : Math.Round(massItemRow.InitPrice, 2),
                  Остаточная = massItemRow.IsBalancePriceNull() ? Convert.ToDouble(null) : Math.Round(massItemRow.BalancePrice, 2),
                  Оценочная = massItemRow.IsEstPriceNull() ? Convert.ToDouble(null) : Math.Round(massItemRow.EstPrice, 2)
                },
                Списание = new Списание() {
                  Списано = massItemRow.IsCleared,
                  Дата_списания = massItemRow.IsClearDateNull() ? (string)null : massItemRow.ClearDate.ToString("dd.MM.yyyy"),
                  Основание = massItemRow.IsClearingReasonNull() ? null : massItemRow.ClearingReason
                },
                В_наличии = massItemRow.InStock,
                На_балансе = massItemRow.OnBalance,
                Залог = new Залог() {
                  Объект_залога = massItemRow.IsPledged
                },
                Продажа = new Продажа() {
                  Продан = massItemRow.IsSold,
                  Цена = massItemRow.IsSoldPriceNull() ? Convert.ToDouble(null) : Math.Round(massItemRow.SoldPrice, 2),
                  Номер_договора = massItemRow.IsSoldDocNumNull() ? null : massItemRow.SoldDocNum,
                  Дата_договора = massItemRow.IsSoldDocDateNull() ? (string)null : massItemRow.SoldDocDate.ToString("dd.MM.yyyy")
                }
              };


              // For the cash and VAT categories all three prices are replaced by CashSum. For
              // example, a CashSum of 1500.456 sets the initial, residual and estimated values to
              // 1500.46.
              if (massCat.TypeName == "Денежные средства" ||
                  massCat.TypeName == "НДС (Налог на добавленную стоимость)") {
                double cashSum = massItemRow.IsCashSumNull() ? Convert.ToDouble(null) : Math.Round(massItemRow.CashSum, 2);
                massItem.Стоимость.Первоначальная = cashSum;
                massItem.Стоимость.Остаточная = cashSum;
                massItem.Стоимость.Оценочная = cashSum;
              }


              /// сведения о кредиторе залогового имущества
              /// 
              if (massItemRow.IsPledged) {
                // Only the first claim row of the pledge registry entry supplies the pledge
                // creditor's name and id. If there is no PledgeRegistryId or no claim row, Залог
                // keeps only the pledged flag.
                var pledgeClaims = new CreRegistryDataSet.CredRegDataSet();
                if (!massItemRow.IsPledgeRegistryIdNull()) {
                  CreditorClaims.Fill(massItemRow.PledgeRegistryId, pledgeClaims, null);
                  if (pledgeClaims.HistoryClaims.Rows.Count > 0) {
                    var pledgeCred = pledgeClaims.HistoryClaims[0];
                    massItem.Залог.Кредитор = pledgeCred.IsLegalNameNull() ? null : pledgeCred.LegalName;
                    massItem.Залог.ID_Кредитора = pledgeCred.CreditorId;
                  }
                }
              }


              // Cash items get bank details from the linked account and from the bank's contact
              // record. Each missing part becomes an empty string, so a cash item with no account
              // still gets the element, with its fields empty.
              if (massCat.TypeName == "Денежные средства") {
                DataTemplateSet.DataTemplates.CreContactRow bank = null;
                var account = massItemRow.IsAccountIdNull() ? null :
                  CashierAccounts.GetAccountById(massItemRow.AccountId, null).Accounts.FirstOrDefault();
                if (account != null) {
                  var bankContacts = SomeData.data.TableCre_Contact_Get(account.BankId);
                  bank = bankContacts.Rows.Count > 0 ? bankContacts[0] : null;
                }

                massItem.Дополнительная_информация_денежные_средства = new Информация_о_денежных_средствах() {
                  Тип = GetTypeOfMoneyItem(massItemRow.MoneyType),

                  Банк = account != null ? account.BankName : "",
                  Банк_ИНН = bank != null ? bank.Inn : "",
                  Банк_БИК = bank != null ? bank.BankBik : "",
                  Счет = account != null ? account.AccNum : ""
                };
              }


              // For every category except transport, XMLDesc is parsed as JSON with
              // JavaScriptSerializer into the real-estate block. A value that does not parse
              // throws, and the whole export fails.
              if (!massItemRow.IsXMLDescNull() &&
                  massCat.TypeName != "Транспортные средства") {
                var js = new System.Web.Script.Serialization.JavaScriptSerializer();
                var addRealEstateInfo =
                  js.Deserialize<OBVEVO.CaseBook.DatamartExport.Xml.Дополнительная_информация_недвижимость>(massItemRow.XMLDesc);
                massItem.Дополнительная_информация_недвижимость = addRealEstateInfo;
              }

              // Transport items parse Desc into structured fields and also keep the raw text;
              // items of other categories keep only the raw text.
              if (!massItemRow.IsDescNull() && massCat.TypeName == "Транспортные средства") {
                massItem.Дополнительная_информация_транспорт = GetTansportSpecifications(massItemRow.Desc);
                massItem.Доп_информация = massItemRow.Desc;
              }

              if (!massItemRow.IsDescNull() && massCat.TypeName != "Транспортные средства") {
                massItem.Доп_информация = massItemRow.Desc;
              }

              massCatItems.Add(massItem);

            }
          }
          #endregion
          if (massCatItems.Count > 0) {
            catXml.Объекты = massCatItems.ToArray();
            items.Add(catXml);
          }
        }
      }
      #endregion
      // These two categories are added after all asset categories, so when present they come last
      // in the output.
      var debtDebtsCat = GetDebtorDebts(manprocId);
      if (debtDebtsCat != null)
        items.Add(debtDebtsCat);

      var debtPropCat = GetDebtorProperty(manprocId);
      if (debtPropCat != null)
        items.Add(debtPropCat);

      return items;
    }

    /// <summary>
    /// Maps MoneyType 0, 1 and 2 to the three kinds of cash; any other value gives an empty string.
    /// </summary>
    public string GetTypeOfMoneyItem(int type6) {
      switch (type6) {
        case 0:
          return "Денежные средства в кассе";
        case 1:
          return "Денежные средства на расчетных счетах";
        case 2:
          return "Прочие денежные средства";
      }
      return "";
    }

    /// <summary>
    /// A tag outside the array, including a negative one, gives an empty string instead of
    /// throwing.
    /// </summary>
    private string GetTagString(short tag) {
      string tagString = "";
      if (tag >= 0 && tag < ASSETS_NAMES.Length) {
        tagString = ASSETS_NAMES[tag];
      }
      return tagString;
    }

    /// <summary>
    /// Reads "name: value" lines separated by CRLF and trims spaces from both parts. A line is kept
    /// only if it splits into exactly two parts, so "Цвет: белый" gives Цвет = "белый". A line
    /// without a colon, or one whose value holds another colon (a time, say), is dropped. A
    /// repeated name makes Dictionary.Add throw. Names not listed are ignored, listed names missing
    /// from the text become empty strings, and text with no valid line returns null.
    /// </summary>
    public Информация_о_транспортном_средстве GetTansportSpecifications(string specsString) {
      string[] separators = { "\r\n" };
      var paramValues = specsString.Split(separators, StringSplitOptions.None);

      var specs = new Dictionary<string, string>();

      foreach (var paramValue in paramValues) {
        string[] paramValueArr = paramValue.Split(new[] { ':' }, StringSplitOptions.None);
        for (int i = 0; i < paramValueArr.Length; i++) {
          paramValueArr[i] = paramValueArr[i].Trim(new[] { ' ' });
        }
        if (paramValueArr.Length == 2) {
          specs.Add(paramValueArr[0], paramValueArr[1]);
        }
      }

      if (specs.Count > 0) {
        return new Информация_о_транспортном_средстве() {
          Дата_учета = specs.ContainsKey("Дата учета") ? specs["Дата учета"] : "",
          Цвет = specs.ContainsKey("Цвет") ? specs["Цвет"] : "",
          Гамма = specs.ContainsKey("Гамма") ? specs["Гамма"] : "",
          Номер_двигателя = specs.ContainsKey("Номер двигателя") ? specs["Номер двигателя"] : "",
          Номер_кузова = specs.ContainsKey("Номер кузова") ? specs["Номер кузова"] : "",
          Номер_шасси = specs.ContainsKey("Номер шасси") ? specs["Номер шасси"] : "",
          Номер_ПТС = specs.ContainsKey("Номер ПТС") ? specs["Номер ПТС"] : "",
          Номер_свидетельства = specs.ContainsKey("Номер свидетельства") ? specs["Номер свидетельства"] : "",
          Мощность = specs.ContainsKey("Мощность (л.с./кВт)") ? specs["Мощность (л.с./кВт)"] : "",
          VIN = specs.ContainsKey("VIN") ? specs["VIN"] : "",
        };
      }
      return null;
    }

    /// <summary>
    /// Exports every receivable of the procedure except those marked excluded; a null exclusion
    /// flag counts as included. Missing numbers become 0 and missing text becomes null. SaleData is
    /// parsed as JSON only when it is present, and each sale field checks IsSaleDataNull again
    /// before it reads the parsed object. Returns null when no receivable remains, so GetItems
    /// leaves the category out.
    /// </summary>
    public Категория GetDebtorDebts(Guid manprocId) {
      var debts = new List<Задолженность>();

      var debtDebtsTA = new CreditorRegistry.CredRegDataSetTableAdapters.QueriesTableAdapter();
      var debtorDebts = debtDebtsTA.GetDebtorDebts(manprocId, "");
      foreach (var debt in debtorDebts) {
        if (!debt.IsИсключенNull() && debt.Исключен)
          continue;

        var saleData = debt.IsSaleDataNull() ? null : JsonConvert.DeserializeObject<DebtSaleData>(debt.SaleData);
        var debtorDebt = new Задолженность() {
          Идентификатор_Задолженности = debt.Id,
          Номер = debt.Number,
          Дебитор = new Дебитор() {
            Наименование = debt.IsDebtorNull() ? null : debt.Debtor,
            Адрес = debt.IsDebtorAddressNull() ? null : debt.DebtorAddress,
            ИНН = debt.IsDebtorInnNull() ? null : debt.DebtorInn,
            ОГРН = debt.IsDebtorOgrnNull() ? null : debt.DebtorOgrn
          },
          Сумма_задолженности = debt.IsSumNull() ? 0 : debt.Sum,
          Сумма_задолженности_текущая = GetDebtorDebtCurrentSum(debt),
          Дата_возникновения = debt.IsDatebeginNull() ? null : debt.Datebegin.ToString(),
          Основание = new Основание() {
            Вид_документа = debt.IsDocTypeNull() ? null : debt.DocType,
            Номер_документа = debt.IsDocNumberNull() ? null : debt.DocNumber,
            Дата_документа = debt.IsDocDateNull() ? null : debt.DocDate.ToString()
          },
          Оценочная_стоимость = debt.IsEstimatedValueNull() ? 0 : debt.EstimatedValue,
          Предъявлено = debt.IsDeclaredNull() ? 0 : debt.Declared,
          Доп_информация = debt.IsAdditionalInfoNull() ? null : debt.AdditionalInfo,
          Погашено_дебитором = debt.IsПогашеноДебиторомNull() ? 0 : debt.ПогашеноДебитором,
          Взыскано_по_исполнительному_листу = debt.IsВзысканоПоИсполнительномуЛистуNull() ? 0 : debt.ВзысканоПоИсполнительномуЛисту,
          Списано = debt.IsСписаноNull() ? 0 : debt.Списано,
          Продажа = new Продажа_задолженности() {
            Задолженность_продана = debt.IsSaleDataNull() ? false : saleData.IsSold,
            Цена = debt.IsSaleDataNull() ? 0 : Convert.ToDouble(saleData.SoldSum),
            Номер_договора = debt.IsSaleDataNull() ? null : saleData.SoldDocNum,
            Дата_договора = debt.IsSaleDataNull() ? null : saleData.SoldDate
          }
        };
        // A sold receivable always reports a current amount of 0, overriding the computed value.
        if (debtorDebt.Продажа.Задолженность_продана)
          debtorDebt.Сумма_задолженности_текущая = 0;
        debts.Add(debtorDebt);
      }
      if (debts.Count == 0)
        return null;

      return new Категория() {
        Группа = "Дебиторская задолженность",
        Дебиторская_задолженность = debts.ToArray()
      };
    }

    /// <summary>
    /// Subtracts the repaid, collected and written-off amounts from the claimed sum, treating each
    /// null as 0. For example, 1000 claimed, 200 repaid, 100 collected and 50 written off gives
    /// 650. A zero or null claimed sum returns 0 at once. Otherwise the result is not clamped, so
    /// deductions larger than the claim give a negative value.
    /// </summary>
    public double GetDebtorDebtCurrentSum(CreditorRegistry.CredRegDataSet.ДебиторскаяЗадолженностьПоЗаявителямRow debt) {
      double debtCurrentSum = 0;
      double claimedSum = debt.IsSumNull() ? 0 : debt.Sum;
      if (claimedSum == 0)
        return debtCurrentSum;

      double credited = debt.IsПогашеноДебиторомNull() ? 0 : debt.ПогашеноДебитором;
      double collected = debt.IsВзысканоПоИсполнительномуЛистуNull() ? 0 : debt.ВзысканоПоИсполнительномуЛисту;
      double writtenOff = debt.IsСписаноNull() ? 0 : debt.Списано;

      debtCurrentSum = claimedSum - credited - collected - writtenOff;

      return debtCurrentSum;
    }

    /// <summary>
    /// Maps each assigned third-party property row to an Имущество. A null number or price becomes
    /// 0 and null text stays null. Returns null when there are no rows, so GetItems leaves the
    /// category out.
    /// </summary>
    public Категория GetDebtorProperty(Guid manprocId) {
      var properties = new List<Имущество>();

      var debtDebtsTA = new CreditorRegistry.CredRegDataSetTableAdapters.QueriesTableAdapter();
      var debtorDebts = debtDebtsTA.GetAssignedProperty(manprocId, "");
      foreach (var property in debtorDebts) {
        var debtorProperty = new Имущество() {
          Номер = property.IsRegNumNull() ? 0 : property.RegNum,
          Наименование = property.IsNameNull() ? null : property.Name,
          Стоимость = new OBVEVO.CaseBook.DatamartExport.Xml.Стоимость() {
            Первоначальная = property.IsInitPriceNull() ? 0 : property.InitPrice,
            Остаточная = property.IsBalancePriceNull() ? 0 : property.BalancePrice,
            Оценочная = property.IsEstPriceNull() ? 0 : property.EstPrice
          },
          Третье_лицо = property.IsThirdPartyNull() ? null : property.ThirdParty,
          Доп_информация = property.IsDescNull() ? null : property.Desc
        };
        properties.Add(debtorProperty);
      }
      if (properties.Count == 0)
        return null;

      return new Категория() {
        Группа = "Имущество должника, находящееся у третьих лиц",
        Имущество_у_третьих_лиц = properties.ToArray()
      };
    }


    /// <summary>
    /// Uses the same writer settings as the claims builder: indented, "\n" line breaks, an XML
    /// declaration and UTF-8 without a byte-order mark. Disposing the writer flushes it before the
    /// stream is rewound for validation, and the second rewind leaves the stream at the start for
    /// callers.
    /// </summary>
    public static MemoryStream BuildXml(Оперативно_рабочая_информация_о_конкурсной_массе data) {
      var settings = new XmlWriterSettings() {
        Indent = true,
        NewLineChars = "\n",
        OmitXmlDeclaration = false,
        Encoding = new UTF8Encoding(false)
      };
      XmlSerializer xmlSerializer = new XmlSerializer(data.GetType());

      MemoryStream fout = new MemoryStream();
      using (var writer = XmlWriter.Create(fout, settings))
        xmlSerializer.Serialize(writer, data);

      fout.Position = 0;
      Validate(fout, data);
      fout.Position = 0;

      return fout;
    }

    /// <summary>
    /// Unlike the claims builder, an XmlSchemaException from the validator is logged and rethrown
    /// as a plain Exception that holds the original. Any other exception passes through unchanged.
    /// </summary>
    private static void Validate(Stream xmlStream, Оперативно_рабочая_информация_о_конкурсной_массе xmlData) {
      var validator = new OperatingInfoXmlValidator();
      try {
        validator.Validate(xmlStream, XmlValidationScheme.OI_KM);
      } catch (XmlSchemaException schemaException) {
        _log.Error("Некорректная XSD схема", schemaException);
        throw new Exception("Некорректная XSD схема", schemaException);
      }
    }
  }
}
