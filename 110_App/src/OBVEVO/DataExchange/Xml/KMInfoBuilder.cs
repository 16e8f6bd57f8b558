/*
 * Builds an XML report of a procedure's estate (schema "5") and returns it as validated bytes.
 * CreateXml calls CollectData, which relies on GetItems. GetItems turns every non-deleted asset
 * category and its non-deleted objects into Категория entries, enriches cash, pledged, vehicle and
 * other objects from extra lookups or text, and then appends a receivables category
 * (GetDebtorDebts) and a third-party property category (GetDebtorProperty) when they are not
 * empty. BuildXml serializes the result into memory and validates it. Schema errors found during
 * validation are logged and wrapped, so they reach the caller wrapped twice, while validation
 * exceptions pass through unchanged.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Web.Script.Serialization;
using System.Xml;
using System.Xml.Serialization;
using App.CreditorDemands;
using CreditorRegistry;
using DataAccess;
using DataSync;
using log4net;
using OBVEVO.DataExchange.DatamartExport.Xml;
using XmlException = System.Xml.Schema.XmlSchemaException;

namespace OBVEVO.DataExchange.Xml
{
    /// <summary>
    /// The class has no access modifier, so it is internal to its assembly.
    /// </summary>
    class KMInfoBuilder
    {
        #region Сбор данных.

        public byte[] CreateXml(Guid manprocId)
        {
            try                                    
            {
                Оперативно_рабочая_информация_о_конкурсной_массе data = CollectData( manprocId);                                  
                MemoryStream savedStream = BuildXml(data);
                return savedStream.ToArray();
            }
            catch (Exception ex)
            {
                // Only exceptions that are still XmlSchemaException or ValidationException here
                // are rethrown as they are; Validate has already turned its schema errors into a
                // plain Exception, so those get wrapped again below.
                if (ex is XmlException) throw;                
                if (ex is ValidationException) throw; 

                throw new Exception(String.Format("Ошибка при формировании XML для конкурсной массы!"), ex);
            }
        }
        /// <summary>
        /// Собирает данные из нативных объектов C# в XML объекты
        /// </summary>
        public Оперативно_рабочая_информация_о_конкурсной_массе CollectData(Guid manprocId)
        {
            
            // Row 0 is read without a count check, so the procedure must have at least one common
            // row, or indexing throws and CreateXml wraps the error.
            var manprocRow = ProcedureService.LoadByIdentifier(manprocId).esbManProcCommon[0];

            // The report date comes from the local clock at build time.
            var data = new Оперативно_рабочая_информация_о_конкурсной_массе
                           {
                              Схема = "5",
                              Информация_на_дату = XMLModelDateHelper.GetDateString(DateTime.Now),
                              Конкурсная_масса = GetItems(manprocId).ToArray()
                           };

            return data;
        }

        public List<Категория> GetItems(Guid manprocId)
        {
            List<Категория> categories = new List<Категория>();

            var currentClaimCategories = BalanceRepository.LoadById(manprocId, null);

            foreach (ItemGroup.AssetCategoryRow esbCategory in currentClaimCategories.esbEstateCategory)
            {
                if (!esbCategory.Iscategorydeleted)
                {
                    List<Объект> objects = new List<Объект>();

                    // Выборка объектов категории
                    var currentClaimObjects = RecordRepository2.LoadMatching(manprocId, esbCategory.Idecgory);
                    foreach (DebtAccount.ItemListRow esbObject in currentClaimObjects.esbInstructionObject)
                    {
                        if (!esbObject.Isobjectdeleted)
                        {
                            // Подгруппа goes through GetTagString, so an unknown tag yields an
                            // empty string rather than an error.
                            Объект obj = new Объект
                            {
                                ID_Объекта = esbObject.Idinstructionobject,
                                Подгруппа = !esbObject.IsBelongsNull() ? GetTagString(esbObject.Belongs) : null,
                                Номер = esbObject.Listordering,
                                Инвентарный_номер = esbObject.IsInventnumberNull() ? null : esbObject.Inventnumber,
                                Наименование = esbObject.IsNameinstrObjNull() ? null : esbObject.Nameinstrobj,
                                Год_выпуска = esbObject.IsYearissueNull() ? null : esbObject.Yearissue.ToString(),
                                Количество = new Количество
                                {
                                    Единиц = esbObject.IsCountNull() ? Convert.ToDouble(null) : Math.Round(esbObject.Count, 2),
                                    Мера = esbObject.IsNameMesureNull() ? null : esbObject.NameMesure
                                },
                                Стоимость = new Стоимость
                                {
                                    Первоначальная = esbObject.IsInitialPriceNull() ? Convert.ToDouble(null) : Math.Round(esbObject.InitialPrice, 2),
                                    Остаточная = esbObject.IsResidualPriceNull() ? Convert.ToDouble(null) : Math.Round(esbObject.ResidualPrice, 2),
                                    Оценочная = esbObject.IsEvaluationPriceNull() ? Convert.ToDouble(null) : Math.Round(esbObject.EvaluationPrice, 2),
                                },
                                Списание = new Списание
                                {
                                    Списано = esbObject.AccountObjectWriteOffed,
                                    Дата_списания = esbObject.IsDateWriteOffNull() ? null : esbObject.DateWriteOff.ToString("dd.MM.yyyy"),
                                    Основание = esbObject.IsWriteOffNull() ? null : esbObject.WriteOff
                                },
                                В_наличии = esbObject.InStorage,
                                На_балансе = esbObject.OnBalance,
                                Залог = new Залог
                                {
                                    Объект_залога = esbObject.Isitpledge
                                },
                                Продажа = new Продажа
                                {
                                    Продан = esbObject.AccountObjectSold,
                                    Цена = esbObject.IsPriceSoldNull() ? Convert.ToDouble(null) : Math.Round(esbObject.PriceSold, 2),
                                    Номер_договора = esbObject.IsNumbercontractNull() ? null : esbObject.Numbercontract,
                                    Дата_договора = esbObject.IsDatecontractNull() ? null : esbObject.Datecontract.ToString("dd.MM.yyyy"),
                                }
                            };

                            // For the cash and VAT categories, all three prices are overwritten
                            // with the rounded WastedMoney value, or 0 when it is null.
                            if (esbCategory.Namecategory == "Денежные средства" || esbCategory.Namecategory == "НДС (Налог на добавленную стоимость)")
                            {
                                double fullsum = (esbObject.IsWastedMoneyNull() ? Convert.ToDouble(null) : Math.Round(esbObject.WastedMoney, 2));
                                obj.Стоимость.Первоначальная = fullsum;
                                obj.Стоимость.Остаточная = fullsum;
                                obj.Стоимость.Оценочная = fullsum;
                            }

                            // Creditor details are added to the pledge only when a pledged object
                            // has an agreement link and the link loads at least one claim row;
                            // otherwise Залог carries just the pledge flag.
                            if (esbObject.Isitpledge)
                            {
                                var agreements = new CreditorRegistryDataSet();

                                if (!esbObject.IsLinktoagreementNull())
                                {
                                    AmountQueries.FillLogged(esbObject.Linktoagreement,
                                        agreements, null, null);

                                    if (agreements.esbClaims.Count > 0)
                                    {
                                        // Only the first loaded agreement row is used.
                                        CreditorRegistryDataSet.CreditorRegistryRow assetAgreementRow =
                                            agreements.esbClaims[0];

                                        obj.Залог.Кредитор = assetAgreementRow.IsFlagNull()
                                            ? null
                                            : assetAgreementRow.CreditorCode;
                                        obj.Залог.ID_Кредитора = assetAgreementRow.ContactId;
                                    }
                                }
                            }

                            // For cash objects, the bank name and account come from the money-flow
                            // entry, and the INN and BIK come from the counterparty of that entry;
                            // any missing piece becomes an empty string.
                            if (esbCategory.Namecategory == "Денежные средства")
                            {
                                BankContactCollection.ContactRow flow = null;
                                // Both lookups stay null when there is no money-flow id, or when
                                // the entry or its counterparty is not found.
                                AccountSet.AccountEntry mfitem = null;
                                
                                if (!esbObject.IsIDMoneyFlowNull())
                                {
                                    // FirstOrDefault may return null here, so the counterparty is
                                    // loaded only when an entry was found.
                                    mfitem = EntryRepository.LoadWithTransaction(esbObject.IDMoneyFlow, null).esbMoneyFlow.FirstOrDefault();
                                    if (mfitem != null)
                                    {
                                    
                                        BankContactCollection package =
                                            AddressRepository.LoadByKey(mfitem.IDinstrctrp, null, null);
                                        flow = package.esbInstructCounterparty.Rows.Count > 0 ? package.esbInstructCounterparty[0] : null;
                                    }
                                    
                                }

                                obj.Дополнительная_информация_денежные_средства = new Информация_о_денежных_средствах
                                    {
                                        Тип = GetTypeOfMoneyItem(esbObject.AccountIDTypeMoneyFlow),
                                        Банк = mfitem != null ? mfitem.AccountOpeningBank : "",
                                        Банк_ИНН = flow != null ? flow.inn : "",
                                        Банк_БИК = flow != null ? flow.bikCredit : "",
                                        Счет = mfitem != null ? mfitem.Accountmoneyflow : ""
                                    };
                            }

                            // Additionaldata is parsed as JSON into the real-estate block for
                            // every category except vehicles; malformed JSON throws, and CreateXml
                            // wraps the error.
                            if (!esbObject.IsAdditionaldataNull() && esbCategory.Namecategory != "Транспортные средства")
                            {
                                var result = new JavaScriptSerializer().Deserialize<Дополнительная_информация_недвижимость>(esbObject.Additionaldata);
                                obj.Дополнительная_информация_недвижимость = result;
                            }

                            // For vehicles, the specification text is parsed into structured
                            // fields and also kept as raw text in Доп_информация.
                            if (!esbObject.IsSpecificationsNull() && esbCategory.Namecategory == "Транспортные средства")
                            {
                                obj.Дополнительная_информация_транспорт = GetTansportSpecifications(esbObject.Specifications);
                                obj.Доп_информация = esbObject.Specifications;
                            }

                            // Other categories keep only the raw specification text, with no
                            // parsing.
                            if (!esbObject.IsSpecificationsNull() && esbCategory.Namecategory != "Транспортные средства")
                            {
                                obj.Доп_информация = esbObject.Specifications;
                            }

                            objects.Add(obj);
                        }
                    }

                    // Categories whose objects were all deleted or absent are not written at all.
                    if(objects.Count > 0)
                    {
                        Категория cat = new Категория
                        {
                            Группа = esbCategory.Namecategory,
                            Объекты = objects.ToArray()
                        };

                        categories.Add(cat);
                    }

                }
            }

            // Receivables and third-party property are appended after all asset categories, in
            // that order, and each one only when it is non-null.
            Категория debts = GetDebtorDebts(manprocId);
            if (debts != null)
                categories.Add(debts);

            Категория property = GetDebtorProperty(manprocId);
            if (property != null)
                categories.Add(property);

            return categories; 
        }

        //Type of the money item ,awailable values are: 
        //0 – cash money
        //1 – money in account
        //2 – other money
        public string GetTypeOfMoneyItem(int type)
        {
            // Any type other than 0, 1 or 2 gives an empty string.
            switch (type)
            {
                case 0:
                    return "Денежные средства в кассе";
                case 1:
                    return "Денежные средства на расчетных счетах";
                case 2:
                    return "Прочие денежные средства";
                default:
                    return "";
            }
        }

        /// <summary>
        /// Index 0 is an empty name, so tag 0 produces no subgroup text.
        /// </summary>
        private readonly String[] ASSETS_NAMES = { "", "Имущество являющееся предметом залога", "Социально значимые объекты", "Жилые дома", "Иные", "Движимое имущество" };
        
        /// <summary>
        /// Tags from 1 to 5 map to names, for example 3 gives "Жилые дома"; 0, negative or larger
        /// tags return an empty string.
        /// </summary>
        private string GetTagString(Int16 tag)
        {
            String res_tag = "";
            if (tag >= 0 && tag < ASSETS_NAMES.Length)
            {
                res_tag = ASSETS_NAMES[tag];
            }
            return res_tag;
        }


        /// <summary>
        /// Splits the text on CRLF only, splits each line on ':' and trims spaces, so "Цвет :
        /// белый" becomes key "Цвет" and value "белый". A line with no colon or with more than one
        /// colon is dropped. A repeated key makes Dictionary.Add throw. Text that uses only "\n"
        /// stays a single line.
        /// </summary>
        public Информация_о_транспортном_средстве GetTansportSpecifications(string specsString)
        {
            string[] seps = { "\r\n" };
            string[] specs = specsString.Split(seps, StringSplitOptions.None);
            Dictionary<string, string> specDict = new Dictionary<string, string>();
            foreach (string spec in specs)
            {
                string[] pair = spec.Split(new char[] { ':' });
                char[] charsToTrim = { ' ' };
                for (int i = 0; i < pair.Length; i++)
                {
                    pair[i] = pair[i].Trim(charsToTrim);
                }

                if (pair.Length == 2)
                {
                    specDict.Add(pair[0], pair[1]);
                }
            }

            // Returns null when no line parsed, and each expected key that is absent becomes an
            // empty string.
            if (specDict.Count > 0)
            {
                return new Информация_о_транспортном_средстве
                {
                    Дата_учета = specDict.ContainsKey("Дата учета") ? specDict["Дата учета"] : "",
                    Цвет = specDict.ContainsKey("Цвет") ? specDict["Цвет"] : "",
                    Гамма = specDict.ContainsKey("Гамма") ? specDict["Гамма"] : "",
                    Номер_двигателя = specDict.ContainsKey("Номер двигателя") ? specDict["Номер двигателя"] : "",
                    Номер_кузова = specDict.ContainsKey("Номер кузова") ? specDict["Номер кузова"] : "",
                    Номер_шасси = specDict.ContainsKey("Номер шасси") ? specDict["Номер шасси"] : "",
                    Номер_ПТС = specDict.ContainsKey("Номер ПТС") ? specDict["Номер ПТС"] : "",
                    Номер_свидетельства = specDict.ContainsKey("Номер свидетельства") ? specDict["Номер свидетельства"] : "",
                    Мощность = specDict.ContainsKey("Мощность (л.с./кВт)") ? specDict["Мощность (л.с./кВт)"] : "",
                    VIN = specDict.ContainsKey("VIN") ? specDict["VIN"] : ""
                };
            }
            return null;
        }

        /// <summary>
        /// Only rows whose IsPrinted is false are included. Sale data is read from JSON in the
        /// Category column, and a sold debt has its current sum forced to 0. Returns null when no
        /// rows qualify, so the caller omits the category.
        /// </summary>
        public Категория GetDebtorDebts(Guid manprocId)
        {
            List<Задолженность> debts = new List<Задолженность>();

            var debtorsDebts = OrderDataAccess.FetchByIdFiltered(manprocId, "");
            foreach (var esbDebt in debtorsDebts.esbDebtorDebts)
            {
                if (!esbDebt.IsPrinted)
                {
                    Задолженность debt = new Задолженность
                    {
                        Идентификатор_Задолженности = esbDebt.RecordId,
                        Номер = esbDebt.Sequence,
                        Дебитор = new Дебитор
                        {
                            Наименование = esbDebt.IsCodeNull() ? null : esbDebt.Code,
                            Адрес = esbDebt.IsNameNull() ? null : esbDebt.Name,
                            ИНН = esbDebt.IsNotesNull() ? null : esbDebt.Notes,
                            ОГРН = esbDebt.IsAddressNull() ? null : esbDebt.Address
                        },
                        Сумма_задолженности = esbDebt.IsBalanceNull() ? 0 : esbDebt.Balance,
                        Сумма_задолженности_текущая = GetDebtorDebtCurrentSum(esbDebt),
                        Дата_возникновения = esbDebt.IsCreatedDateNull() ? null : esbDebt.CreatedDate.ToString(),
                        Основание = new Основание
                        {
                            Вид_документа = esbDebt.IsPhoneNull() ? null : esbDebt.Phone,
                            Номер_документа = esbDebt.IsEmailNull() ? null : esbDebt.Email,
                            Дата_документа = esbDebt.IsDeadlineNull() ? null : esbDebt.Deadline.ToString()
                        },
                        Оценочная_стоимость = esbDebt.IsPrincipalNull() ? 0 : esbDebt.Principal,
                        Предъявлено = esbDebt.IsSent,
                        Доп_информация = esbDebt.IsCityNull() ? null : esbDebt.City,
                        Погашено_дебитором = esbDebt.IsCeilingNull() ? 0 : esbDebt.Ceiling,
                        Взыскано_по_исполнительному_листу = esbDebt.IsInterestNull() ? 0 : esbDebt.Interest,
                        Списано = esbDebt.IsLimitNull() ? 0 : esbDebt.Limit,
                    };

                    // The JSON is parsed only when Category is present; otherwise saleInfo stays
                    // null, and the checks below read no members of it.
                    var saleInfo = esbDebt.IsCategoryNull() ? null : Newtonsoft.Json.JsonConvert.DeserializeObject<global::GARTARO.Domain.DebtorDebt.DebtSaleData>(esbDebt.Category);

                    debt.Продажа = new Продажа_задолженности
                    {
                        Задолженность_продана = !esbDebt.IsCategoryNull() ? saleInfo.IsSold : false,
                        Цена = !esbDebt.IsCategoryNull() ? Convert.ToDouble(saleInfo.SoldSum) : 0,
                        Номер_договора = !esbDebt.IsCategoryNull() ? saleInfo.SoldDocNum : null,
                        Дата_договора = !esbDebt.IsCategoryNull() ? saleInfo.SoldDate : null
                    };

                    // This runs after the current sum was computed, so a sale overrides that
                    // computed value.
                    if(debt.Продажа.Задолженность_продана == true)
                    {
                        debt.Сумма_задолженности_текущая = 0;
                    }

                    debts.Add(debt);
                }
            }
            
            if (debts.Count == 0)
                return null;
            
            Категория cat = new Категория
            {
                Группа = "Дебиторская задолженность",
                Дебиторская_задолженность = debts.ToArray()
            };

            return cat;
        }
        
        /// <summary>
        /// The current sum is the balance minus the amount repaid by the debtor, the amount
        /// recovered through enforcement and the amount written off, with null parts counting as 0.
        /// For example, 1000 − 200 − 300 − 100 = 400. A null or zero balance returns 0 at once, and
        /// the result can be negative when the deductions exceed the balance.
        /// </summary>
        public double GetDebtorDebtCurrentSum(DebtorsDataSet.DebtorsRow debt)
        {
            Double res = 0;

            Double fullsum = debt.IsBalanceNull() ? Convert.ToDouble(null) : Convert.ToDouble(debt.Balance);
            if (fullsum == 0)
                return res;

            Double repaymentToDebtor = debt.IsCeilingNull() ? Convert.ToDouble(null) : Convert.ToDouble(debt.Ceiling);
            Double recoveredFromEnforcement = debt.IsInterestNull() ? Convert.ToDouble(null) : Convert.ToDouble(debt.Interest);
            Double writtenOff = debt.IsLimitNull() ? Convert.ToDouble(null) : Convert.ToDouble(debt.Limit);

            res = fullsum - repaymentToDebtor - recoveredFromEnforcement - writtenOff;

            return res;
        }

        /// <summary>
        /// Every loaded property row is included without any deletion filter, with null numbers as
        /// 0 and null text as null; returns null when there are no rows.
        /// </summary>
        public Категория GetDebtorProperty(Guid manprocId)
        {
            List<Имущество> props = new List<Имущество>();

            var debtorsProps = SheetGateway.LoadSheet(manprocId, "");
            foreach (var esbProp in debtorsProps.esbDebtorProperty)
            {
                Имущество prop = new Имущество
                {
                    Номер = esbProp.IsListnumberNull() ? 0 : esbProp.Listnumber,
                    Наименование = esbProp.IsPropertynameNull() ? null : esbProp.Propertyname,
                    Стоимость = new Стоимость()
                    {
                        Первоначальная = esbProp.IsPriceatacquisitionNull() ? 0 : esbProp.Priceatacquisition,
                        Остаточная = esbProp.IsResidualvalueNull() ? 0 : esbProp.Residualvalue,
                        Оценочная = esbProp.IsEvaluationpriceNull() ? 0 : esbProp.Evaluationprice,
                    },
                    Третье_лицо = esbProp.IsThirdpartyNull() ? null : esbProp.Thirdparty,
                    Доп_информация = esbProp.IsCommentaryNull() ? null : esbProp.Commentary
                };

                props.Add(prop);
            }
            
            if (props.Count == 0)
                return null;

            Категория cat = new Категория
            {
                Группа = "Имущество должника, находящееся у третьих лиц",
                Имущество_у_третьих_лиц = props.ToArray()
            };

            return cat;
        }

        #endregion

        #region Сегмент 2. Построение и валидация XML

        /// <summary>
        /// Uses the same writer settings as the claims report: indented, "\n" line breaks, with a
        /// declaration, UTF-8 without a BOM. The writer is disposed to flush its output, and the
        /// stream is rewound both before validation and before returning.
        /// </summary>
        public static MemoryStream BuildXml(Оперативно_рабочая_информация_о_конкурсной_массе data)
        {
            XmlWriterSettings settings = new XmlWriterSettings
            {
                Indent = true,
                NewLineChars = "\n",
                OmitXmlDeclaration = false,
                Encoding = new System.Text.UTF8Encoding(false)
            };

            XmlSerializer serializer = new XmlSerializer(data.GetType());
            MemoryStream savedStream = new MemoryStream();
            using (XmlWriter stream = XmlWriter.Create(savedStream, settings))
            {
                serializer.Serialize(stream, data);
            }

            savedStream.Position = 0;
            
            Validate(savedStream, data);
            savedStream.Position = 0;
            return savedStream;
        }

        /// <summary>
        /// Validation runs in the Running phase; an XmlSchemaException is logged and rethrown as a
        /// plain Exception with the original as its inner exception.
        /// </summary>
        private static void Validate(Stream xmlStream, Оперативно_рабочая_информация_о_конкурсной_массе xmlData)
        {
            OperatingInfoXmlValidator validator = new OperatingInfoXmlValidator();
            try
            {
                validator.Validate(xmlStream, Phase.Running);
            }
            catch (XmlException ex)
            {
                _log.Error("Некорректная XSD схема", ex);
                throw new Exception("Некорректная XSD схема", ex);
            }
        }

        /// <summary>
        /// Static logger used only by Validate to record schema errors before rethrowing.
        /// </summary>
        private static readonly ILog _log = LogManager.GetLogger(typeof(CurrentClaimsInfoBuilder));
        #endregion

    }
}
