/*
 * Migrates the stored JSON of personal property items in ItemList from a "mortgagee" list plus
 * separate top-level "mortgageeId", "agreement" and "mortgagee_report" values into one "mortgagee"
 * object holding name, INN, agreement, report, claim id and a flat address. Update first reads
 * every row flagged is_personal that has non-empty json into memory. It then walks that list,
 * rebuilds each record's dictionary and writes it back with an UPDATE keyed by item_id. Every read
 * and write runs on the caller's connection and transaction, so commit or rollback is left to the
 * caller. A read failure aborts the whole migration, while a failure on one record is logged and
 * the loop moves on.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using log4net;
using Newtonsoft.Json;
using Npgsql;

namespace OBVEVO.DBUpdate.ItemList
{
    /// <summary>
    /// Миграция по обновлению данных о залогодержателе в объекте имущества гражданина с 3.21.0.3 на 3.22.0.0
    /// </summary>
    public class PersonalPropertyUpdateMortgagee32103To32200
    {
        #region Свойства

        private const string MortgageeIdKey = "mortgageeId";
        private const string MortgageeKey = "mortgagee";
        private const string AgreementKey = "agreement";
        private const string MortgageeReportKey = "mortgagee_report";

        private static ILog logger = LogManager.GetLogger(typeof(PersonalPropertyUpdateMortgagee32103To32200));

        #endregion // Свойства

        #region Методы

        /// <summary>
        /// Запуск миграции
        /// </summary>
        /// <param name="conn">Соединение с БД</param>
        /// <param name="updateTrans">Транзакция</param>
        public void Update(IDbConnection conn, IDbTransaction updateTrans)
        {
            logger.Info("Начало обновления данных о залогодержателях объектов имущества гражданина");

            // The rows are fully read into a list, and the reader is disposed, before any UPDATE
            // is issued on the same connection.
            IEnumerable<PersonalPropertyInfo> ppInfo = GetPersonalPropertyItems(conn, updateTrans);
            UpdatePersonalPropertyItems(ppInfo, conn, updateTrans);

            logger.Info("Завершили обновление данных о залогодержателях объектов имущества гражданина");
        }

        /// <summary>
        /// Получение записей имущества граждан
        /// </summary>
        /// <param name="conn">Соединение с БД</param>
        /// <param name="updateTrans">Транзакция</param>
        /// <returns>Записи объектов имущества гражданина</returns>
        private IEnumerable<PersonalPropertyInfo> GetPersonalPropertyItems(IDbConnection conn, IDbTransaction updateTrans)
        {
            IList<PersonalPropertyInfo> result = new List<PersonalPropertyInfo>();
            StringBuilder sb = new StringBuilder();
            // Only rows flagged as personal are selected; the rest of ItemList is not touched.
            sb.Append("SELECT item_id, json FROM ItemList ");
            sb.Append("WHERE is_personal = TRUE");

            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    // Binding the command to the caller's transaction makes the read see the same
                    // data that the later updates change.
                    cmd.Transaction = updateTrans;
                    cmd.CommandText = sb.ToString();

                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            PersonalPropertyInfo info = new PersonalPropertyInfo();

                            // Column 0 is read as a Guid, so item_id must hold uuid values or the
                            // read fails and the migration aborts.
                            info.Id = dr.GetGuid(0);
                            if (!dr.IsDBNull(1))
                            {
                                info.ItemInfo = dr.GetString(1);
                            }

                            // Rows whose json is NULL or empty are not collected, so they are
                            // never rewritten.
                            if (!string.IsNullOrEmpty(info.ItemInfo))
                            {
                                result.Add(info);
                            }
                        }
                    }
                }

                logger.InfoFormat("...Получено записей об объектах имущества гражданина: {0}", result.Count());

                return result;
            }
            catch (Exception ex)
            {
                // Wrapping and rethrowing makes a read failure stop the whole migration, unlike
                // the per-record errors below.
                throw new Exception("Произошла ошибка при получении записей имущества гражданина", ex);
            }
        }

        /// <summary>
        /// Обновление записей имущества граждан
        /// </summary>
        /// <param name="items">Записи для обновления</param>
        /// <param name="conn">Соединение с БД</param>
        /// <param name="updateTrans">Транзакция</param>
        private void UpdatePersonalPropertyItems(IEnumerable<PersonalPropertyInfo> items, IDbConnection conn, IDbTransaction updateTrans)
        {
            foreach (PersonalPropertyInfo info in items)
            {
                // Holds the record id so that the error log below can name the record that failed.
                string message = string.Empty;

                try
                {
                    if (string.IsNullOrEmpty(info.ItemInfo))
                    {
                        continue;
                    }

                    if (info.Id != Guid.Empty) message += "Идентификатор объекта " + info.Id.ToString();

                    // Json.NET builds nested JSON arrays and objects as JToken values inside this
                    // dictionary, which is why later steps round-trip them through JSON text to
                    // get typed objects.
                    var itemData = JsonConvert.DeserializeObject<Dictionary<string, object>>(info.ItemInfo);

                    // A missing key and a null value both come back as null, and the two top-level
                    // strings below then fall back to empty.
                    var mortgageeIdObj = GetValue(itemData, "mortgageeId");
                    var mortgageeObj = GetValue(itemData, "mortgagee");
                    var newReportObj = GetValue(itemData, "mortgagee_report");
                    string newReport = string.Empty;
                    if (newReportObj != null)
                    {
                        newReport = newReportObj.ToString();
                    }
                    var newAgreementObj = GetValue(itemData, "agreement");
                    string newAgreement = string.Empty;
                    if (newAgreementObj != null)
                    {
                        newAgreement = newAgreementObj.ToString();
                    }

                    if (mortgageeObj != null)
                    {
                        // The value is treated as a list; a JSON array arrives as JArray, whose
                        // JToken items pass as IEnumerable<object>.
                        var mortgageeList = mortgageeObj as IEnumerable<object>;
                        // An empty list still gets rewritten: "mortgagee" becomes a holder that keeps
                        // only the top-level agreement and report, and the three old keys are dropped.
                        if (mortgageeList.Count() == 0)
                        {
                            itemData.Remove("mortgagee");
                            itemData.Add("mortgagee", new TieMortageeData { Agreement = newAgreement, Report = newReport });
                            itemData.Remove("mortgageeId");
                            itemData.Remove("agreement");
                            itemData.Remove("mortgagee_report");
                        }
                        else
                        {
                            // Only the first entry is converted, because the new "mortgagee" value
                            // is a single object and not a list.
                            var newToOldData = mortgageeList.First();
                            var strData = JsonConvert.SerializeObject(newToOldData);
                            // Serializing the JToken and reading it back into the typed old class
                            // turns the dynamic entry into typed fields; fields absent from the
                            // entry keep that class's constructor defaults.
                            var oldData = JsonConvert.DeserializeObject<OldTieToMoratgageeItem>(strData);

                            // Top-level values win over the entry's own values when they are
                            // non-empty: a top-level agreement "" with entry agreement "A-1" gives
                            // "A-1", while a top-level "B-2" gives "B-2".
                            TieMortageeData data = new TieMortageeData
                            {
                                Name = oldData.Name,
                                Inn = oldData.Inn,
                                Report = string.IsNullOrEmpty(newReport) ? oldData.Report : newReport,
                                Agreement = string.IsNullOrEmpty(newAgreement) ? oldData.Agreement : newAgreement,
                                ClaimId = string.Empty
                            };
                            // When a top-level report is present, the entry's "address" value is
                            // read directly into AddressData, so its keys must already match
                            // AddressData's Cyrillic JSON names; otherwise the old structured
                            // address is flattened below.
                            if (!string.IsNullOrEmpty(newReport))
                            {
                                var oldDataDictionary = JsonConvert.DeserializeObject<Dictionary<string, object>>(strData);
                                object addressData;
                                // A missing "address" key leaves the holder's empty default
                                // address in place.
                                if (oldDataDictionary.TryGetValue("address", out addressData))
                                {
                                    var addressStr = JsonConvert.SerializeObject(addressData);
                                    data.Address = JsonConvert.DeserializeObject<AddressData>(addressStr);
                                }
                            }
                            else if (oldData.Address != null)
                            {
                                // Without an old address the holder keeps its empty default.
                                data.Address = new AddressData
                                {
                                    Region = oldData.Address.Region != null ? oldData.Address.Region.Text : string.Empty,
                                    Area = oldData.Address.Area != null ? oldData.Address.Area.Text : string.Empty,
                                    City = oldData.Address.City != null ? oldData.Address.City.Text : string.Empty,
                                    Street = oldData.Address.Street != null ? oldData.Address.Street.Text : string.Empty,
                                    House = oldData.Address.HouseNumber,
                                    Corp = oldData.Address.KorpusNumber,
                                    Flat = oldData.Address.FlatNumber,
                                    FullAddress = oldData.Address.FullText,
                                    PostIndex = string.Empty,
                                    IsBind = false
                                };

                                // The country is put in front of the region: country "A" with
                                // region "B" gives "A, B", and with an empty region it gives just
                                // "A".
                                if (oldData.Address.Country != null && oldData.Address.Country.Text != string.Empty)
                                {
                                    string regionTemp = data.Address.Region;
                                    data.Address.Region = oldData.Address.Country.Text + (string.IsNullOrEmpty(regionTemp) ? "" : ", " + regionTemp);
                                }
                            }

                            // Dictionary.Add throws on an existing key, so the old entry is
                            // removed first. The three top-level keys are then dropped because
                            // their values now live inside the holder.
                            itemData.Remove("mortgagee");
                            itemData.Add("mortgagee", data);
                            itemData.Remove("mortgageeId");
                            itemData.Remove("agreement");
                            itemData.Remove("mortgagee_report");
                        }

                        // The whole dictionary is serialized again, so keys unrelated to the
                        // mortgagee are kept in the new JSON.
                        info.ItemInfo = JsonConvert.SerializeObject(itemData);
                        // Only records that had a "mortgagee" value reach this write; all others
                        // keep their stored JSON unchanged.
                        UpdatePersonalProperty(info, conn, updateTrans);
                    }
                    else
                    {
                        continue;
                    }
                }
                catch (Exception ex)
                {
                    // Exceptions from parsing, mapping and from the UPDATE itself all land here;
                    // they are logged with the record id and the loop goes on to the next record.
                    logger.ErrorFormat("Ошибка при обновлении данных о залогодержателе объекта имущества гражданина: {0}, \r\nСообщение: {1}", ex, message);
                }
            }
        }

        /// <summary>
        /// Получение значения из словаря
        /// </summary>
        /// <param name="itemData">Словарь со значениями</param>
        /// <param name="key">Ключ для поиска в словаре</param>
        /// <returns>Значение, если найдено по ключу, иначе null</returns>
        private object GetValue(IDictionary<string, object> itemData, string key)
        {
            // Returns the value stored under the key, or null when the key is absent, so callers
            // cannot tell a missing key from a null value.
            if (itemData.ContainsKey(key))
            {
                object itemKeyValue;
                if (itemData.TryGetValue(key, out itemKeyValue))
                {
                    return itemKeyValue != null ? itemKeyValue : null;
                }
            }

            return null;
        }

        /// <summary>
        /// Добавление параметра в команду
        /// </summary>
        /// <param name="cmd">Команда</param>
        /// <param name="name">Имя параметра</param>
        /// <param name="value">Значение</param>
        private void AddParam(IDbCommand cmd, string name, object value)
        {
            // Parameters are built through IDbCommand, so this helper does not depend on a
            // particular database provider.
            IDbDataParameter param = cmd.CreateParameter();
            param.ParameterName = name;
            param.Value = value;

            cmd.Parameters.Add(param);
        }

        /// <summary>
        /// Обновление записи об объекте имущества гражданина
        /// </summary>
        /// <param name="info">Данные об имуществе</param>
        /// <param name="conn">Соединение с БД</param>
        /// <param name="updateTrans">Транзакция</param>
        private void UpdatePersonalProperty(PersonalPropertyInfo info, IDbConnection conn, IDbTransaction updateTrans)
        {
            // The JSON and the id are passed as parameters instead of being placed in the SQL
            // text, so quotes inside the JSON need no escaping.
            StringBuilder sb = new StringBuilder();
            sb.Append("UPDATE ItemList ");
            sb.Append("SET json = @json ");
            sb.Append("WHERE item_id = @item_id");

            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();

                    // An empty payload is written as SQL NULL instead of an empty string.
                    if (!string.IsNullOrEmpty(info.ItemInfo))
                    {
                        AddParam(cmd, "@json", info.ItemInfo);
                    }
                    else
                    {
                        AddParam(cmd, "@json", DBNull.Value);
                    }

                    // The Guid read in GetPersonalPropertyItems selects the same row that is
                    // written here.
                    AddParam(cmd, "@item_id", info.Id);

                    // Bound to the caller's transaction so that this write commits or rolls back
                    // together with the rest of the migration.
                    cmd.Transaction = updateTrans;
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                // Rethrown with context; UpdatePersonalPropertyItems catches it, logs it and
                // continues with the next record.
                throw new Exception("Произошла ошибка при обновлении данных об объекте имущества гражданина", ex);
            }
        }

        #endregion // Методы

        #region Вспомогательные классы

        /// <summary>
        /// Класс с информацией о записи объекта имущества гражданина
        /// </summary>
        private class PersonalPropertyInfo
        {
            /// <summary>
            /// Идентификатор записи
            /// </summary>
            public Guid Id { get; set; }

            /// <summary>
            /// Информация
            /// </summary>
            public string ItemInfo { get; set; }
        }

        /// <summary>
        /// Старый класс с информацией об организации - залогодержателе
        /// </summary>
        private class OldTieToMoratgageeItem
        {
            /// <summary>
            /// String fields default to empty so that an entry missing "name", "inn", "agreement"
            /// or "mortgagee_report" maps to empty text rather than null. Address is not
            /// initialized, which lets the null check on the old address detect an entry that has
            /// no address.
            /// </summary>
            public OldTieToMoratgageeItem()
            {
                Name = string.Empty;
                Inn = string.Empty;
                Agreement = string.Empty;
                Report = string.Empty;
                TypeContact = string.Empty;
            }
            /// <summary>
            /// Идентификатор организации-залогодержателя
            /// </summary>
            [JsonProperty("id")]
            public Guid Id { get; set; }

            /// <summary>
            /// Название организации-залогодержателя
            /// </summary>
            [JsonProperty("name")]
            public string Name { get; set; }

            /// <summary>
            /// Вид организации-залогодержателя
            /// </summary>
            [JsonProperty("type")]
            public string Type { get; set; }

            /// <summary>
            /// Иден. налогоплательщика
            /// </summary>
            [JsonProperty("inn")]
            public string Inn { get; set; }

            /// <summary>
            /// Номер договора залога
            /// </summary>
            [JsonProperty("agreement")]
            public string Agreement { get; set; }

            /// <summary>
            /// Номер отчета 
            /// </summary>
            [JsonProperty("mortgagee_report")]
            public string Report { get; set; }

            /// <summary>
            /// Вид контакта
            /// </summary>
            [JsonProperty("type_contact")]
            public string TypeContact { get; set; }

            /// <summary>
            /// Текст контакта
            /// </summary>
            [JsonProperty("text")]
            public string Text { get; set; }

            /// <summary>
            /// Адрес организации
            /// </summary>
            [JsonProperty("address")]
            public AddressItemRow Address { get; set; }
        }

        /// <summary>
        /// Старый адрес
        /// </summary>
        private class AddressItemRow
        {
            /// <summary>
            /// Страна
            /// </summary>
            [JsonProperty("Country")]
            public LinkData Country { get; set; }

            /// <summary>
            /// Регион
            /// </summary>
            [JsonProperty("Region")]
            public LinkData Region { get; set; }

            /// <summary>
            /// Район
            /// </summary>
            [JsonProperty("Area")]
            public LinkData Area { get; set; }

            /// <summary>
            /// Город
            /// </summary>
            [JsonProperty("City")]
            public LinkData City { get; set; }

            /// <summary>
            /// Населенный пункт
            /// </summary>
            [JsonProperty("Town")]
            public LinkData Town { get; set; }

            /// <summary>
            /// Улица
            /// </summary>
            [JsonProperty("Street")]
            public LinkData Street { get; set; }

            /// <summary>
            /// Номер дома
            /// </summary>
            [JsonProperty("HouseNumber")]
            public string HouseNumber { get; set; }

            /// <summary>
            /// Номер корпуса
            /// </summary>
            [JsonProperty("KorpusNumber")]
            public string KorpusNumber { get; set; }

            /// <summary>
            /// Номер квартиры
            /// </summary>
            [JsonProperty("FlatNumber")]
            public string FlatNumber { get; set; }

            /// <summary>
            /// Полный адрес в строковом формате
            /// </summary>
            [JsonProperty("text")]
            public string FullText { get; set; }
        }

        /// <summary>
        /// Данные залогодержателя
        /// </summary>
        private class TieMortageeData
        {
            /// <summary>
            /// The default AddressData means a holder built without an address, as in the
            /// empty-list case, still serializes a full address object with empty fields.
            /// </summary>
            public TieMortageeData()
            {
                Name = string.Empty;
                Inn = string.Empty;
                Agreement = string.Empty;
                Report = string.Empty;
                ClaimId = string.Empty;
                Address = new AddressData();
            }

            /// <summary>
            /// Публичное название залогодержателя
            /// </summary>
            [JsonProperty("name")]
            public string Name { get; set; }

            /// <summary>
            /// ИНН, Код торг.владельца, БИК
            /// </summary>
            [JsonProperty("inn")]
            public string Inn { get; set; }

            /// <summary>
            /// Договор о залоге - номер
            /// </summary>
            [JsonProperty("agreement")]
            public string Agreement { get; set; }

            /// <summary>
            /// Номер отчета о залоге
            /// </summary>
            [JsonProperty("report")]
            public string Report { get; set; }

            /// <summary>
            /// Идентификатор подключенного заявления (для выбора в списке заявлений в режиме просмотра)
            /// </summary>
            [JsonProperty("claimId")]
            public string ClaimId { get; set; }

            /// <summary>
            /// Адрес атрибутированый (залогодержатель без ЦП)
            /// </summary>
            [JsonProperty("address")]
            public AddressData Address { get; set; }
        }

        /// <summary>
        /// Адрес залогодержателя
        /// </summary>
        private class AddressData
        {
            /// <summary>
            /// Every field starts empty and IsBind starts false, so an address read from JSON that
            /// lacks some keys still serializes every key, with empty text for the missing ones.
            /// </summary>
            public AddressData()
            {
                Region = string.Empty;
                Area = string.Empty;
                City = string.Empty;
                Street = string.Empty;
                House = string.Empty;
                Corp = string.Empty;
                PostIndex = string.Empty;
                Flat = string.Empty;
                FullAddress = string.Empty;
                IsBind = false;
            }

            /// <summary>
            /// Регион
            /// </summary>
            [JsonProperty("Регион")]
            public string Region { get; set; }

            /// <summary>
            /// Район
            /// </summary>
            [JsonProperty("Район")]
            public string Area { get; set; }

            /// <summary>
            /// Город
            /// </summary>
            [JsonProperty("Город")]
            public string City { get; set; }

            /// <summary>
            /// Улица
            /// </summary>
            [JsonProperty("Улица")]
            public string Street { get; set; }

            /// <summary>
            /// Дом
            /// </summary>
            [JsonProperty("Дом")]
            public string House { get; set; }

            /// <summary>
            /// Корпус
            /// </summary>
            [JsonProperty("Корпус")]
            public string Corp { get; set; }

            /// <summary>
            /// Почтовый индекс
            /// </summary>
            [JsonProperty("Индекс")]
            public string PostIndex { get; set; }

            /// <summary>
            /// Квартира, офис
            /// </summary>
            [JsonProperty("Квартира")]
            public string Flat { get; set; }

            /// <summary>
            /// Полный адрес залога
            /// </summary>
            [JsonProperty("полныйАдрес")]
            public string FullAddress { get; set; }

            /// <summary>
            /// Признак подключения к адресу
            /// </summary>
            [JsonProperty("bind")]
            public bool IsBind { get; set; }
        }

        /// <summary>
        /// Данные по ссылке
        /// </summary>
        private class LinkData
        {
            /// <summary>
            /// Идентификатор
            /// </summary>
            [JsonProperty("id")]
            public string Id { get; set; }

            /// <summary>
            /// Текст
            /// </summary>
            [JsonProperty("text")]
            public string Text { get; set; }
        }

        #endregion // Вспомогательные классы
    }
}
