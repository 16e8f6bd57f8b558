using OBVEVO.CaseBook.DatamartExport.Xml;
using System;
using System.Collections.Generic;
using log4net;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using System.Web.Script.Serialization;
using System.Xml;
using System.Xml.Schema;
using Newtonsoft.Json;
using OBVEVO.CaseBook.Exceptions;
using GARTARO.Domain;
using OBVEVO.CaseBook.DatamartExport;
using OBVEVO.DataExchange.DatamartExport.Xml;
using OBVEVO.DataExchange.Xml;

namespace OBVEVO.CaseBook.Xml
{
    /// <summary>
    /// Класс для получения XML по типу сообщения "Текущая информация о конкурсной массе"
    /// </summary>
    internal class Km_XmlBuilder
    {
        private static readonly ILog LOG = LogManager.GetLogger(typeof(Km_XmlBuilder));

        /// <summary>
        /// Получение XML сообщения по типу "Текущая информация о конкурсной массе"
        /// </summary>
        /// <param name="ManagerProcedureId">ID процедуры банкротства (ProcedureManager)</param>
        /// <returns></returns>
        public byte[] GetXml(Guid ManagerProcedureId)
        {
            try
            {
                var operatingInfo = GetOperatingInfoXml(ManagerProcedureId);
                return XmlBuilder(operatingInfo).ToArray();
            }
            catch (Exception ex)
            {
                // Schema and validation-result errors pass through unchanged so callers can tell
                // them apart from data errors, which are wrapped.
                if (ex is XmlSchemaException)
                    throw;
                
                if (ex is XmlValidationResultException)
                    throw;

                throw new Exception(string.Format("Ошибка при формировании XML для конкурсной массы!"), ex);
            }
        }

        #region Оперативно-рабочая информация о конкурсной массе

        /// <summary>
        /// Получить объект для работы с сущностью Оперативно-рабочая информация о конкурсной массе
        /// </summary>
        public Оперативно_рабочая_информация_о_конкурсной_массе GetOperatingInfoXml(Guid ManagerProcedureId)
        {
            ManagerProcedureDS mprDS = ManagerProcedureBO.GetByManProcId(ManagerProcedureId);
            // Indexing row 0 throws if the procedure id is unknown; GetXml turns that into its
            // generic error.
            ManagerProcedureDS.ManagerProcedureRow mprRow = mprDS.ManagerProcedure[0];

            string ProcName = mprRow.p_name;
            Guid DeptorId = mprRow.deptor_id;

            var operatingInfoXml = new Оперативно_рабочая_информация_о_конкурсной_массе()
            {
                Схема = "5",
                Информация_на_дату = XMLModelDateHelper.GetDateString(DateTime.Now),
                Конкурсная_масса = GetItemGroupList(ManagerProcedureId).ToArray()
            };

            return operatingInfoXml;
        }

        public List<Категория> GetItemGroupList(Guid ManagerProcedureId)
        {
            var result = new List<Категория>();

            //собираем категории на основе категорий из BD
            ItemGroupDS ds = ItemGroupBO.GetList(ManagerProcedureId);
            foreach (ItemGroupDS.ItemGroupRow GroupId in ds.ItemGroup)
            {
                // Groups flagged showall are skipped entirely and contribute no category.
                if (GroupId.showall)
                {
                }
                else
                {
                    var objectList = new List<Объект>();
                    ItemListDS ItemListDS = ItemListBO.GetByGroup(ManagerProcedureId, GroupId.group_id);

                    //заполняем объекты для категорий
                    foreach (ItemListDS.ItemListRow dr in ItemListDS.ItemList
                        .Where(p => p.item_exclude == false)
                    )
                    {
                        var obj = new Объект
                        {
                            ID_Объекта = dr.item_id,
                            Подгруппа = !dr.IstagNull() ? GetObjectSubgroupName(dr.tag) : null,
                            Номер = dr.item_number,
                            Инвентарный_номер = !dr.Isinventory_numberNull() ? dr.inventory_number : null,
                            Наименование = !dr.IsnameNull() ? dr.name : null,
                            Год_выпуска = !dr.Ismade_yearNull() ? dr.made_year.ToString() : null,
                            Количество = new Количество()
                            {
                                Единиц = !dr.IsquantityNull()
                                            ? Math.Round(dr.quantity, 2)
                                            : Convert.ToDouble(null),
                                Мера = !dr.IsvalutaNull()
                                            ? dr.valuta
                                            : null
                            },
                            Стоимость = new Стоимость()
                            {
                                Первоначальная = !dr.Isprice_balanceNull()
                                                    ? Math.Round(dr.price_balance, 2)
                                                    : Convert.ToDouble(null),
                                Остаточная = !dr.Isprice_permanentNull()
                                                    ? Math.Round(dr.price_permanent, 2)
                                                    : Convert.ToDouble(null),
                                Оценочная = !dr.Isprice_estimationNull()
                                                    ? Math.Round(dr.price_estimation, 2)
                                                    : Convert.ToDouble(null)
                            },
                            Списание = new Списание()
                            {
                                Списано = dr.is_write_off,
                                Дата_списания = !dr.Iswrite_off_dateNull()
                                                    ? dr.write_off_date.ToString("dd.MM.yyyy")
                                                    : null,
                                Основание = !dr.Iswrite_off_reasonNull()
                                                    ? dr.write_off_reason
                                                    : null

                            },
                            В_наличии = dr.is_available,
                            На_балансе = dr.at_balance,
                            Залог = new Залог()
                            {
                                Объект_залога = dr.item_deposit
                            },
                            Продажа = new Продажа()
                            {
                                Продан = dr.item_sold,
                                Цена = !dr.Isprice_soldNull()
                                                ? Math.Round(dr.price_sold, 2)
                                                : Convert.ToDouble(null),
                                Номер_договора = !dr.Issold_contract_numberNull()
                                                    ? dr.sold_contract_number
                                                    : null,
                                Дата_договора = !dr.Isdate_soldNull()                // Дата продажи
                                                    ? dr.date_sold.ToString("dd.MM.yyyy")
                                                    : null
                            }
                        };

                        // For cash and VAT groups the single item_sum replaces all three
                        // valuations, overwriting whatever price_balance, price_permanent and
                        // price_estimation set above; the group is matched by its exact display
                        // name, so renaming a group in the database changes this behaviour.
                        if (GroupId.name == "Денежные средства" || GroupId.name == "НДС (Налог на добавленную стоимость)")
                        {
                            var itemsum = !dr.Isitem_sumNull()
                                                    ? Math.Round(dr.item_sum, 2)
                                                    : Convert.ToDouble(null);

                            obj.Стоимость.Первоначальная = itemsum;
                            obj.Стоимость.Остаточная = itemsum;
                            obj.Стоимость.Оценочная = itemsum;
                        }
                        
                        //если объект является залогом, проставляем кредитора
                        if (dr.item_deposit == true)
                        {
                            var cRD = new CreditorRegistryDS();

                            //получаем кредитора
                            if (!dr.Isclaim_idNull())
                            {
                                // The creditor lookup fills cRD; an item pledged without a claim,
                                // or whose claim is not found, keeps a pledge with no creditor.
                                CreditorClaimBO.GetById(dr.claim_id, cRD, null);
                                if (cRD.CreditorClaim.Count > 0)
                                {
                                    var cred = cRD.CreditorClaim[0];
                                    obj.Залог.Кредитор = !cred.Is_nameNull() ? cred._name : null;
                                    obj.Залог.ID_Кредитора = cred._contact_id;
                                }
                            }
                        }

                        //если категория "Денежные средства", проставляем банк
                        if (GroupId.name == "Денежные средства")
                        {
                            ContactDS.ContactRow contactRow = null;
                            DeptorAccountDS.DeptorAccountRow DeptorAccount = null;

                            if (!dr.IsbankNull())
                            {
                                //Получаем счет
                                DeptorAccount = DeptorAccountBO.GetById(dr.bank, null).DeptorAccount.FirstOrDefault();

                                //получаем данные контакта 
                                if (DeptorAccount != null)
                                {
                                    ContactDS contactDS = ContactBO.GetById(DeptorAccount.account_contact_id, null);
                                    contactRow = contactDS.Contact.Count > 0 ? contactDS.Contact[0] : null;
                                }
                            }

                            obj.Дополнительная_информация_денежные_средства = new Информация_о_денежных_средствах()
                            {
                                Тип = GetObjectSubgroupName(dr.type6),
                                Банк = DeptorAccount != null ? DeptorAccount.bank_fullname : "",
                                Банк_ИНН = contactRow != null ? contactRow.inn : "",
                                Банк_БИК = contactRow != null ? contactRow.bank_bik : "",
                                Счет = DeptorAccount != null ? DeptorAccount.account : "",
                            };
                        }

                        //для всех категорий, кроме "Транспортные средства", берем данные из JSON
                        if (!dr.IsjsonNull() && GroupId.name != "Транспортные средства")
                        {
                            JavaScriptSerializer serializer = new JavaScriptSerializer();
                            var additionalInfo = serializer.Deserialize<Дополнительная_информация_недвижимость>(dr.json);
                            obj.Дополнительная_информация_недвижимость = additionalInfo;
                        }

                        //если категория "Транспортные средства", разбираем комментарий
                        if (!dr.IscommentNull() && GroupId.name == "Транспортные средства")
                        {
                            obj.Дополнительная_информация_транспорт =
                                ParseTransportationComment(dr.comment);
                            //доп-информация тоже заполняем
                            obj.Доп_информация = dr.comment;
                        }

                        //Записываем поле Дополнительная информация как у всех
                        if (!dr.IscommentNull() && GroupId.name != "Транспортные средства")
                        {
                            obj.Доп_информация = dr.comment;
                        }

                        objectList.Add(obj);
                    }
                    
                    //если в категории одни исключенные - исключаем такую категорию
                    if (objectList.Count > 0)
                    {
                        var cm = new Категория
                        {
                            Группа = GroupId.name,
                            Объекты = objectList.ToArray()
                        };
                        result.Add(cm);
                    }
                }
            }

            //добавляем категорию Дебиторской задолженности если она есть
            var debtCatgory = GetDebtorsCatgory(ManagerProcedureId);
            if (debtCatgory != null)
                result.Add(debtCatgory);

            //добавляем категорию Имущество должника, находящееся у третьих лиц если она есть
            var propertyCatgory = GetDebtorPropertyCatgory(ManagerProcedureId);
            if (propertyCatgory != null)
                result.Add(propertyCatgory);

            return result;
        }

        public string GetObjectSubgroupName(int subgroupTagId)
        {
            switch (subgroupTagId)
            {
                case 0:
                    return "Денежные средства в кассе";
                case 1:
                    return "Денежные средства на расчетных счетах";
                case 2:
                    return "Прочие денежные средства";
                default:
                    // Unknown tags give an empty subgroup name rather than null.
                    return "";
            }
        }

        /// <summary>
        /// Index 0 is empty, so GetPropertyTypeName(0) returns the same as an out-of-range id.
        /// </summary>
        private readonly string[] PropertyTypeDictionary = { "", "Имущество являющееся предметом залога", "Социально значимые объекты", "Жилые дома", "Иные", "Движимое имущество" };

        /// <summary>
        /// Получение типа имущества
        /// </summary>
        /// <param name="typeId"></param>
        /// <returns></returns>
        private string GetPropertyTypeName(short typeId)
        {
            string result = "";

            // Out-of-range ids, including negatives, fall back to an empty string instead of
            // throwing.
            if (typeId >= 0 && typeId < PropertyTypeDictionary.Length)
            {
                result = PropertyTypeDictionary[typeId];
            }
            return result;
        }

        /// <summary>
        /// Распаковка строки комментария транспортного средства
        /// </summary>
        /// <param name="comment">строка комментария</param>
        /// <returns></returns>
        public Информация_о_транспортном_средстве ParseTransportationComment(string comment)
        {
            var dict = new Dictionary<string, string>();
            // Разбиваем комментарий на строки
            var parts = comment.Split(new[] { "\r\n" }, StringSplitOptions.None);

            // Каждая строка имеет вид "Ключ: Значение"
            foreach (string part in parts)
            {
                // Lines with more or fewer than one colon are skipped, so a value that itself
                // contains a colon, such as a time, is dropped silently.
                var p = part.Split(':');
                var charsToTrim = new[] { ' ' };
                
                for (int i = 0; i < p.Length; i++)
                {
                    p[i] = p[i].Trim(charsToTrim);
                }

                if (p.Length == 2)
                    dict[p[0]] = p[1];
            }

            // Keys missing from the comment become empty strings, not null, so their elements are
            // still written.
            if (dict.Count > 0)
            {
                return new Информация_о_транспортном_средстве()
                {
                    Дата_учета = dict.ContainsKey("Дата учета") ? dict["Дата учета"] : "",
                    Цвет = dict.ContainsKey("Цвет") ? dict["Цвет"] : "",
                    Гамма = dict.ContainsKey("Гамма") ? dict["Гамма"] : "",
                    Номер_двигателя = dict.ContainsKey("Номер двигателя") ? dict["Номер двигателя"] : "",
                    Номер_кузова = dict.ContainsKey("Номер кузова") ? dict["Номер кузова"] : "",
                    Номер_шасси = dict.ContainsKey("Номер шасси") ? dict["Номер шасси"] : "",
                    Номер_ПТС = dict.ContainsKey("Номер ПТС") ? dict["Номер ПТС"] : "",
                    Номер_свидетельства = dict.ContainsKey("Номер свидетельства") ? dict["Номер свидетельства"] : "",
                    Мощность = dict.ContainsKey("Мощность (л.с./кВт)") ? dict["Мощность (л.с./кВт)"] : "",
                    VIN = dict.ContainsKey("VIN") ? dict["VIN"] : ""
                };
            }
            else
            {
                // Null is returned when no "Key: Value" line was recognised, leaving the transport
                // element absent.
                return null;
            }
        }

        #endregion Конкурсная_масса и ее категории (Оперативно-рабочая информация о конкурсной массе)

        #region Дебиторская_задолженность

        /// <summary>
        /// Получить объект для работы с сущностью Дебиторская_задолженность
        /// </summary>
        /// <returns></returns>
        public Категория GetDebtorsCatgory(Guid ManagerProcedureId)
        {
            var objectList = new List<Задолженность>();

            //собираем категории на основе категорий из BD
            DeptorsDebtDS ds = DeptorDebtsBO.GetFiltered(ManagerProcedureId, "");

            foreach (DeptorsDebtDS.DeptorsDebtRow dr in ds.DeptorsDebt)
            {
                // Excluded receivables are skipped; if all are excluded the category is omitted.
                if (dr.item_exclude)
                    continue;

                var obj = new Задолженность()
                {
                    Идентификатор_Задолженности = dr.ID,
                    Номер = dr.DebtNumber,
                    Дебитор = new Дебитор
                    {
                        Наименование = !dr.IsDebitorNameNull() ? dr.DebitorName : null,
                        Адрес = !dr.IsDebitorAddressNull() ? dr.DebitorAddress : null,
                        ИНН = !dr.IsinnNull() ? dr.inn : null,
                        ОГРН = !dr.Isdebitor_ogrnNull() ? dr.debitor_ogrn : null
                    },
                    Сумма_задолженности = !dr.IsSummNull() ? dr.Summ : 0,
                    Сумма_задолженности_текущая = GetDebtSummCurrent(dr),
                    Дата_возникновения = !dr.IsDebtDateNull() ? dr.DebtDate.ToString("dd.MM.yyyy") : null,
                    Основание = new Основание()
                    {
                        Вид_документа = !dr.Isdebt_document_reasonNull() ? dr.debt_document_reason : null,
                        Номер_документа = !dr.Isdebt_number_reasonNull() ? dr.debt_number_reason : null,
                        Дата_документа = !dr.Isdebt_date_reasonNull() ? dr.debt_date_reason.ToString("dd.MM.yyyy") : null
                    },
                    Оценочная_стоимость = !dr.IsDebtValueNull() ? dr.DebtValue : 0,
                    Предъявлено = dr.has_request,
                    Доп_информация = !dr.IscommentNull() ? dr.comment : null,
                    Погашено_дебитором = !dr.Issum_repaid_debtorNull() ? dr.sum_repaid_debtor : 0,
                    Взыскано_по_исполнительному_листу = !dr.IsExactSummNull() ? dr.ExactSumm : 0,
                    Списано = !dr.Issum_debitedNull() ? dr.sum_debited : 0,
                };

                // debt_sale holds JSON read with Newtonsoft; ds1 is null when the column is null,
                // and every use below re-checks Isdebt_saleNull before dereferencing it, so the
                // two checks must stay paired.
                global::GARTARO.Domain.DebtorDebt.DebtSaleData ds1 = !dr.Isdebt_saleNull() ? Newtonsoft.Json.JsonConvert.DeserializeObject<global::GARTARO.Domain.DebtorDebt.DebtSaleData>(dr.debt_sale) : null;
                obj.Продажа = new Продажа_задолженности()
                {
                    Задолженность_продана = !dr.Isdebt_saleNull() ? ds1.IsSold : false,
                    Цена = !dr.Isdebt_saleNull() ? Convert.ToDouble(ds1.SoldSum) : 0,
                    Номер_договора = !dr.Isdebt_saleNull() ? ds1.SoldDocNum : null,
                    Дата_договора = !dr.Isdebt_saleNull() ? ds1.SoldDate : null,
                };

                if (obj.Продажа.Задолженность_продана)
                {
                    // A sold receivable reports zero current debt regardless of the repaid,
                    // exacted and debited sums computed by GetDebtSummCurrent, so the order
                    // matters: this override must run after the object initializer.
                    obj.Сумма_задолженности_текущая = 0;
                }

                objectList.Add(obj);
            }

            //если в категории одни исключенные - исключаем такую категорию
            if (objectList.Count == 0)
                return null;

            var result = new Категория()
            {
                Группа = "Дебиторская задолженность",
                Дебиторская_задолженность = objectList.ToArray()
            };

            return result;
        }

        public double GetDebtSummCurrent(DeptorsDebtDS.DeptorsDebtRow dr)
        {
            double summCurrent = 0;                     //сумма задолженности текущая
            double summ = !dr.IsSummNull() ? dr.Summ : 0;                              //сумма задолженности

            // A null or zero face sum short-circuits to zero, so deductions recorded against it
            // are ignored.
            if (summ == 0)
                return summCurrent;

            double repaid = !dr.Issum_repaid_debtorNull() ? dr.sum_repaid_debtor : 0;   //погашено дебитором
            double exacted = !dr.IsExactSummNull() ? dr.ExactSumm : 0;                  //взыскано по исп. листу
            double debited = !dr.Issum_debitedNull() ? dr.sum_debited : 0;              //списано

            // The current debt is the face sum less repaid, exacted and debited amounts, e.g. 1000
            // - 200 - 300 - 100 = 400; it can come out negative if the deductions exceed the sum,
            // and nothing clamps it.
            summCurrent = summ - repaid - exacted - debited;

            return summCurrent;
        }

        #endregion

        #region Имущество_должника_у_третьих_лиц

        public Категория GetDebtorPropertyCatgory(Guid ManagerProcedureId)
        {
            var objectList = new List<Имущество>();
            //собираем категории на основе категорий из BD
            DeptorsPropertyDS ds = DeptorsPropertyBO.GetFiltered(ManagerProcedureId, "");
            // Property held by third parties has no exclusion flag check; every returned row is
            // written.
            foreach (DeptorsPropertyDS.DeptorsPropertyRow dr in ds.DeptorsProperty)
            {
                var obj = new Имущество
                {
                    Номер = !dr.IsPropNumberNull() ? dr.PropNumber : 0,
                    Наименование = !dr.IsPropNameNull() ? dr.PropName : null,
                    Стоимость = new Стоимость()
                    {
                        Первоначальная = !dr.IsPropPriceBalanceNull() ? dr.PropPriceBalance : 0,
                        Остаточная = !dr.IsPropPricePermanentNull() ? dr.PropPricePermanent : 0,
                        Оценочная = !dr.IsPropPriceEstimationNull() ? dr.PropPriceEstimation : 0
                    },
                    Третье_лицо = !dr.IsPropOwnerNull() ? dr.PropOwner : null,
                    Доп_информация = !dr.IsPropNoteNull() ? dr.PropNote : null
                };
                objectList.Add(obj);
            }

            //если в категории одни исключенные - исключаем такую категорию
            if (objectList.Count == 0)
                return null;

            var result = new Категория
            {
                Группа = "Имущество должника, находящееся у третьих лиц",
                Имущество_у_третьих_лиц = objectList.ToArray()
            };

            return result;
        }

        #endregion

        #region BUILDING XML

        public static MemoryStream XmlBuilder(Оперативно_рабочая_информация_о_конкурсной_массе operatingInfo)
        {
            var xmlWriterSettings = new XmlWriterSettings()
            {
                Indent = true,
                NewLineChars = "\n",
                OmitXmlDeclaration = false,
                Encoding = new UTF8Encoding(false)
            };
            var ser = new System.Xml.Serialization.XmlSerializer(operatingInfo.GetType());
            MemoryStream stream = new MemoryStream();
            // Disposing the writer flushes it into the stream; reading the stream before that
            // would miss the tail of the document.
            using (var xmlWriter = XmlWriter.Create(stream, xmlWriterSettings))
            {
                ser.Serialize(xmlWriter, operatingInfo);
            }
            // The stream is rewound before validation reads it and again afterwards so the caller
            // gets it from the start.
            stream.Position = 0;

            Validate(stream, operatingInfo);
            stream.Position = 0;

            return stream;
        }

        private static void Validate(Stream xml, Оперативно_рабочая_информация_о_конкурсной_массе operatingInfo)
        {
            var validator = new OperatingInfoXmlValidator();
            try
            {
                validator.Validate(xml, DatamartXmlTypes.KM);
            }
            catch (XmlSchemaException ex)
            {
                LOG.Error("Некорректная XSD схема", ex);
                // XmlSchemaException from the validator is rewrapped here as a plain Exception, so
                // GetXml's rethrow filter for XmlSchemaException never sees it and wraps it a
                // second time with the generic estate message.
                throw new Exception($"Некорректная XSD схема", ex);
            }
        }

        #endregion  // Конкурсная_масса (Оперативно-рабочая информация о конкурсной массе)
    }
}
