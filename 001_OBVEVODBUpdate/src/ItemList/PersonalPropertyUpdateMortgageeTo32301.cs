using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using Newtonsoft.Json;
using log4net;

namespace OBVEVO.DBUpdate.ItemList
{
    /// <summary>
    /// Обновление записей имущества (недвижимости и транспорта) гражданина с 3.23.0.0 до 3.23.0.1
    /// </summary>
    public class PersonalPropertyUpdateMortgageeTo32301
    {
        /// <summary>
        /// Активное подключение к БД
        /// </summary>
        private readonly IDbConnection _connection;
        /// <summary>
        /// Транзакция для обновления
        /// </summary>
        private readonly IDbTransaction _updateTrans;
        /// <summary>
        /// Поле с данными о залогодержателе      
        /// </summary>
        private const string MORTGAGEE_KEY = "mortgagee";
        /// <summary>
        /// Поле договором займа
        /// </summary>
        private const string CONTRACT_KEY = "agreement";
        /// <summary>
        /// Поле с отчетом
        /// </summary>
        private const string REPORT_KEY = "mortgagee_report"; 

        /// <summary>
        /// Логгер
        /// </summary>
        private static ILog log = LogManager.GetLogger(typeof(PersonalPropertyUpdateMortgageeTo32301));

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="conn">Подключение к БД</param>
        /// <param name="updateTrans">Транзакция</param>
        public PersonalPropertyUpdateMortgageeTo32301(IDbConnection conn, IDbTransaction updateTrans)
        {
            // Neither the connection nor the transaction is owned by this class. Both are used as
            // given and are never opened, closed or committed here.
            _connection = conn;
            _updateTrans = updateTrans;
        }

        /// <summary>
        /// Обновление записей имущества гражданина
        /// </summary>
        /// <exception cref="Exception"></exception>
        public void Update()
        {
            log.Info("Начало обновления данных о залогодержателях объектов имущества гражданина 3.23.0.0 -- 3.23.0.1");
            try
            {
                // Получаем записи имущества гражданина
                var items = GetPersonalProperty();
                // The records are processed one at a time. The first failure stops the loop and is
                // rethrown wrapped, which leaves rolling back to the owner of the transaction.
                foreach (var item in items)
                {
                    // Обновляем запись имущества, если нужно
                    var isUpdate = ConvertMortgagee(item);
                    // Only records that were actually changed are written back.
                    if (isUpdate)
                        // Обновляем информацию в БД
                        UpdatePersonalProperty(item);
                }
            }
            catch (Exception ex)
            {
                // The original exception is kept as the inner exception so the per-record ID in
                // its message is not lost.
                throw new Exception("Ошибка при обновлении залогодержателей в объектах имущества гражданина до версии 3.23.0.1", ex);
            }
            log.Info("Завершили обновление данных о залогодержателях объектов имущества гражданина 3.23.0.0 -- 3.23.0.1");
        }

        #region Мтоды для получения информации об имуществе гражданина из базы

        /// <summary>
        /// Получить записи имущества гражданина из базы
        /// </summary>
        /// <returns>Коллекция записей имущества гражданина</returns>
        /// <exception cref="Exception">Ошибка при получении записей</exception>
        private IEnumerable<ItemListData> GetPersonalProperty()
        {
            IList<ItemListData> result = new List<ItemListData>();
            var queryStr = new StringBuilder();
            // Only personal property rows are read. The whole result is buffered in memory before
            // any update runs, so the reader is closed before the UPDATE commands execute on the
            // same connection.
            queryStr.Append("SELECT item_id, json FROM ItemList ");
            queryStr.Append("WHERE is_personal = TRUE");
            try
            {
                using (var cmd = _connection.CreateCommand())
                {
                    // The command is enlisted in the upgrade transaction so it sees the same data
                    // the updates will change.
                    cmd.Transaction = _updateTrans;
                    cmd.CommandText = queryStr.ToString();
                    using (var dr = cmd.ExecuteReader())
                        while (dr.Read())
                        {
                            var newItem = new ItemListData();
                            // item_id must be a non-null uuid column. Any other value makes
                            // GetGuid throw, and the whole pass fails.
                            newItem.Id = dr.GetGuid(0);
                            if (!dr.IsDBNull(1)) newItem.ItemInfo = dr.GetString(1);

                            // Rows with null or empty JSON are dropped here, so ConvertMortgagee
                            // never receives them from this path.
                            if (!string.IsNullOrEmpty(newItem.ItemInfo))
                                result.Add(newItem);
                        }
                }
                return result;
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при получении записей имущества гражданина", ex);
            }
        }

        #endregion

        #region Методы для изменения информации об имуществе гражданина

        /// <summary>
        /// Конвертация залогодержателя для 3.23.0.1
        /// </summary>
        /// <param name="item">Данные об объекте имущества</param>
        /// <returns>Истина, если необходимо обнавление информации об объекте</returns>
        /// <exception cref="Exception">Ошибка при изменении</exception>
        private bool ConvertMortgagee(ItemListData item)
        {
            // Проверяем необходимость обновления данных о залогодержателе
            if (string.IsNullOrEmpty(item.ItemInfo)) return false;

            // The regex matches the quoted key followed by a colon, optional whitespace and an
            // opening bracket. Records whose text lacks that exact sequence are skipped before any
            // JSON parsing is attempted.
            string pattern = @"""mortgagee"":(\s)*\[";
            RegexOptions options = RegexOptions.Multiline;
            MatchCollection matches = Regex.Matches(item.ItemInfo, pattern, options);

            // Если поле с данными о залогодержателе неопределено или имеет пустые значения 
            // то обновление не требуется
            if (matches.Count == 0 || string.IsNullOrEmpty(matches[0].Value)) return false;

            // десериализуем данные об имуществе
            var itemInfoDict = new Dictionary<string, object>();
            IEnumerable<object> mortgagees = null;
            try
            {
                // Json.NET turns nested objects and arrays into JObject and JArray values here.
                // The cast below relies on JArray being enumerable as objects. A mortgagee value
                // that is not an array fails the cast, and the whole record is reported as a
                // deserialization error.
                itemInfoDict = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);
                if (itemInfoDict.ContainsKey(MORTGAGEE_KEY))
                    mortgagees = (IEnumerable<object>)itemInfoDict[MORTGAGEE_KEY];
            }
            catch (Exception ex)
            {
                var msg = string.Format("Ошибка при десериализации данных объекта имущества гражданина, ID: {0}", item.Id);
                throw new Exception(msg, ex);
            }

            // An empty array needs no conversion, so the record is left untouched and is not
            // written back.
            if (mortgagees == null || !mortgagees.Any())
            {
                // Обновление не требуется
                return false;
            }

            // Получаем данные из поля отчета
            var updateData = GetFieldValue(itemInfoDict, REPORT_KEY);

            var reportValue = string.Empty;
            if (updateData != null)
                reportValue = updateData.ToString();

            // Получаем данные из поля договора займа
            updateData = GetFieldValue(itemInfoDict, CONTRACT_KEY);
            var contractValue = string.Empty;
            if (updateData != null)
                contractValue = updateData.ToString();

            // Десериализуем данные о залогодержателе до версии 3.23.0.1
            var jsonMortgagee = string.Empty;
            MortgageeFormat32201 oldMortgagee = null;
            try
            {
                // первый элемент
                jsonMortgagee = JsonConvert.SerializeObject(mortgagees.First());
                oldMortgagee = JsonConvert.DeserializeObject<MortgageeFormat32201>(jsonMortgagee);
            }
            catch (Exception ex)
            {
                var msg = string.Format("Ошибка при десериализации старых данных о залогодержателе объекта имущества гражданина, ID: {0}", item.Id);
                throw new Exception(msg, ex);
            }

            MortgageeFormat324 newMortgagee = null;
            // Конвертируем старые данные о залогодержателе к формату 3.23.0.1
            try
            {
                // This call goes to the private overload that takes four arguments, not back into
                // this method.
                newMortgagee = ConvertMortgagee(oldMortgagee, jsonMortgagee, reportValue, contractValue);
                // Обновление не требуется
                if (newMortgagee == null) return false;
            }
            catch (Exception ex)
            {
                var msg = string.Format("Ошибка при приведении старых данных о залогодержателе к формату 3.22.0.0, ID: {0}", item.Id);
                throw new Exception(msg, ex);
            }

            // обновляем данные
            try
            {
                // The whole mortgagee array is replaced by a single object, so after this step the
                // key holds an object rather than an array. Re-serializing the dictionary writes
                // every other field back, passed through Json.NET.
                itemInfoDict[MORTGAGEE_KEY] = newMortgagee;
                item.ItemInfo = JsonConvert.SerializeObject(itemInfoDict);
                return true;
            }
            catch (Exception ex)
            {
                var msg = string.Format("Ошибка при сериализации данных о залогодержателе объекта имущества гражданина, ID: {0}", item.Id);
                throw new Exception(msg, ex);
            }
        }

        /// <summary>
        /// Приведение старых данных о залогодержателе к новому формату
        /// </summary>
        /// <param name="oldMortgagee">Старые данные о залогодержателе</param>
        /// <param name="jsonMortgagee">Старые данные о залогодержателе в JSON</param>
        /// <param name="reportValue">Значение поля отчета</param>
        /// <param name="contractValue">Значение поля договора займа</param>
        /// <returns>Данные о залогодержателе в новом формате</returns>
        private MortgageeFormat324 ConvertMortgagee(MortgageeFormat32201 oldMortgagee, string jsonMortgagee, string reportValue, string contractValue)
        {
            var newMortgagee = new MortgageeFormat324();
            newMortgagee.Name = oldMortgagee.Name;
            newMortgagee.Inn = oldMortgagee.Inn;
            // An empty top-level value falls back to the old mortgagee's field. For example, a
            // report "" with an old report "R1" gives "R1".
            newMortgagee.Report = string.IsNullOrEmpty(reportValue) ? oldMortgagee.Report : reportValue;
            newMortgagee.Agreement = string.IsNullOrEmpty(contractValue) ? oldMortgagee.Agreement : contractValue;
            // The claim id is always written as empty because the old format has nothing to carry
            // over.
            newMortgagee.ClaimId = string.Empty;

            // A non-empty top-level report is taken to mean the address is already in the new
            // layout, so it is copied as is. Otherwise the address is rebuilt from the old element
            // objects when the old address is present.
            if (!string.IsNullOrEmpty(reportValue))
            {
                // Адрес берем из исходных данных без изменений
                var mortgageeDict = JsonConvert.DeserializeObject<Dictionary<string, object>>(jsonMortgagee);
                object addressValue;
                // With no address key, the empty address created by the MortgageeFormat324
                // constructor stays in place.
                if (mortgageeDict.TryGetValue("address", out addressValue))
                {
                    var jsonAddress = JsonConvert.SerializeObject(addressValue);
                    // Keys that do not match the Russian property names stay at their empty
                    // defaults. A non-boolean bind value is stored as false by the IsBind setter.
                    newMortgagee.Address = JsonConvert.DeserializeObject<MortgageeAddress324>(jsonAddress);
                }
            }
            else if (oldMortgagee.Address != null)
            {
                // Собираем адрес из элементов старого формата
                var oldAddress = oldMortgagee.Address;
                newMortgagee.Address = new MortgageeAddress324
                {
                    Region = oldAddress.Region != null ? oldAddress.Region.Text : string.Empty,
                    Area = oldAddress.Area != null ? oldAddress.Area.Text : string.Empty,
                    City = oldAddress.City != null ? oldAddress.City.Text : string.Empty,
                    Street = oldAddress.Street != null ? oldAddress.Street.Text : string.Empty,
                    House = oldAddress.HouseNumber,
                    Corp = oldAddress.KorpusNumber,
                    Flat = oldAddress.FlatNumber,
                    FullAddress = oldAddress.FullText,
                    PostIndex = string.Empty,
                    IsBind = false
                };

                // Страна добавляется перед регионом
                if (oldAddress.Country != null && oldAddress.Country.Text != string.Empty)
                {
                    var region = newMortgagee.Address.Region;
                    // Example: country "A" with region "B" gives "A, B", and country "A" with an
                    // empty region gives "A".
                    newMortgagee.Address.Region = oldAddress.Country.Text + (string.IsNullOrEmpty(region) ? "" : ", " + region);
                }
            }
            return newMortgagee;
        }

        /// <summary>
        /// Обновление имущества гражданина в БД
        /// </summary>
        /// <param name="item">Данные об объекте имущества</param>
        /// <exception cref="Exception">Ошибка при обновлении в БД</exception>
        private void UpdatePersonalProperty(ItemListData item)
        {
            // The query is parameterized, so the JSON text never becomes part of the SQL string.
            string queryStr = @"UPDATE ItemList 
                                SET json = @json 
                                WHERE item_id = @item_id";
            try
            {
                using (var cmd = _connection.CreateCommand())
                {
                    cmd.CommandText = queryStr.ToString();
                    // An empty payload is written as SQL NULL rather than as an empty string. This
                    // matches the reader, which skips rows with null or empty JSON.
                    if (!string.IsNullOrEmpty(item.ItemInfo))
                        this.AddParameter(cmd, "@json", item.ItemInfo);
                    else
                        this.AddParameter(cmd, "@json", DBNull.Value);

                    this.AddParameter(cmd, "@item_id", item.Id);
                    // The command must join the supplied transaction so that every update commits
                    // or rolls back together with the upgrade.
                    cmd.Transaction = this._updateTrans;
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при обновлении данных об объекте имущества гражданина", ex);
            }
        }

        #endregion

        #region Вспомогательные методы

        /// <summary>
        /// Добавление параметра к команде
        /// </summary>
        /// <param name="cmd">Команда взаимодействия</param>
        /// <param name="name">Название параметра</param>
        /// <param name="value">Значение параметра</param>
        private void AddParameter(IDbCommand cmd, string name, object value)
        {
            var param = cmd.CreateParameter();
            param.ParameterName = name;
            param.Value = value;
            cmd.Parameters.Add(param);
        }

        /// <summary>
        /// Получить данные по идентификатору поля из полей объекта
        /// </summary>
        /// <param name="data">Поля объекта</param>
        /// <param name="key">Ключ поля</param>
        /// <returns>Значение поля или null, если поле отсутствует</returns>
        private object GetFieldValue(IDictionary<string, object> data, string key)
        {
            if (data.ContainsKey(key))
            {
                object value;
                if (data.TryGetValue(key, out value))
                {
                    // A key that is present with a null value returns null, the same as a missing
                    // key.
                    return value != null ? value : null;
                }
            }
            return null;
        }

        #endregion

        #region Классы данных

        /// <summary>
        /// Запись имущества гражданина
        /// </summary>
        private class ItemListData
        {
            /// <summary>
            /// Идентификатор записи
            /// </summary>
            public Guid Id { get; set; }

            /// <summary>
            /// Данные об объекте в JSON
            /// </summary>
            public string ItemInfo { get; set; }
        }

        /// <summary>
        /// Данные о залогодержателе до версии 3.23.0.1
        /// </summary>
        private class MortgageeFormat32201
        {
            [JsonProperty("id")]
            public Guid Id { get; set; }

            [JsonProperty("name")]
            public string Name { get; set; }

            [JsonProperty("type")]
            public string Type { get; set; }

            [JsonProperty("inn")]
            public string Inn { get; set; }

            [JsonProperty("agreement")]
            public string Agreement { get; set; }

            [JsonProperty("mortgagee_report")]
            public string Report { get; set; }

            [JsonProperty("type_contact")]
            public string TypeContact { get; set; }

            [JsonProperty("text")]
            public string Text { get; set; }

            [JsonProperty("address")]
            public AddressFormat32201 Address { get; set; }

            /// <summary>
            /// Non-null string defaults keep the converter from copying nulls when the JSON omits
            /// these fields.
            /// </summary>
            public MortgageeFormat32201()
            {
                Name = string.Empty;
                Inn = string.Empty;
                Agreement = string.Empty;
                Report = string.Empty;
                TypeContact = string.Empty;
            }
        }

        /// <summary>
        /// Данные о залогодержателе в новом формате
        /// </summary>
        private class MortgageeFormat324
        {
            [JsonProperty("name")]
            public string Name { get; set; }

            [JsonProperty("inn")]
            public string Inn { get; set; }

            [JsonProperty("agreement")]
            public string Agreement { get; set; }

            [JsonProperty("report")]
            public string Report { get; set; }

            [JsonProperty("claimId")]
            public string ClaimId { get; set; }

            [JsonProperty("address")]
            public MortgageeAddress324 Address { get; set; }

            /// <summary>
            /// The address is created here so it is never null, even when the source has no address
            /// key.
            /// </summary>
            public MortgageeFormat324()
            {
                Name = string.Empty;
                Inn = string.Empty;
                Agreement = string.Empty;
                Report = string.Empty;
                ClaimId = string.Empty;
                Address = new MortgageeAddress324();
            }
        }

        /// <summary>
        /// Адрес залогодержателя в новом формате
        /// </summary>
        private class MortgageeAddress324
        {
            /// <summary>
            /// The value is stored as object so JSON input of any type can be accepted. The setter
            /// keeps only real booleans.
            /// </summary>
            private object _isBind = false;

            [JsonProperty("Регион")]
            public string Region { get; set; }

            [JsonProperty("Район")]
            public string Area { get; set; }

            [JsonProperty("Город")]
            public string City { get; set; }

            [JsonProperty("Улица")]
            public string Street { get; set; }

            [JsonProperty("Дом")]
            public string House { get; set; }

            [JsonProperty("Корпус")]
            public string Corp { get; set; }

            [JsonProperty("Индекс")]
            public string PostIndex { get; set; }

            [JsonProperty("Квартира")]
            public string Flat { get; set; }

            [JsonProperty("полныйАдрес")]
            public string FullAddress { get; set; }

            /// <summary>
            /// Признак привязки адреса; не логическое значение считается ложью
            /// </summary>
            [JsonProperty("bind")]
            public object IsBind
            {
                get { return _isBind; }
                set
                {
                    // A string such as "true" is not a bool, so it becomes false.
                    if (value is bool)
                        _isBind = (bool)value;
                    else
                        _isBind = false;
                }
            }

            /// <summary>
            /// Every string starts empty so the new layout always serializes empty strings rather
            /// than nulls for missing parts.
            /// </summary>
            public MortgageeAddress324()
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
        }

        /// <summary>
        /// Элемент адреса до версии 3.23.0.1
        /// </summary>
        private class AddressElement32201
        {
            [JsonProperty("id")]
            public string Id { get; set; }

            [JsonProperty("text")]
            public string Text { get; set; }
        }

        /// <summary>
        /// Адрес залогодержателя до версии 3.23.0.1
        /// </summary>
        private class AddressFormat32201
        {
            [JsonProperty("Country")]
            public AddressElement32201 Country { get; set; }

            [JsonProperty("Region")]
            public AddressElement32201 Region { get; set; }

            [JsonProperty("Area")]
            public AddressElement32201 Area { get; set; }

            [JsonProperty("City")]
            public AddressElement32201 City { get; set; }

            [JsonProperty("Town")]
            public AddressElement32201 Town { get; set; }

            [JsonProperty("Street")]
            public AddressElement32201 Street { get; set; }

            [JsonProperty("HouseNumber")]
            public string HouseNumber { get; set; }

            [JsonProperty("KorpusNumber")]
            public string KorpusNumber { get; set; }

            [JsonProperty("FlatNumber")]
            public string FlatNumber { get; set; }

            /// <summary>
            /// The old full address text is stored under "text", not under an address-specific key.
            /// </summary>
            [JsonProperty("text")]
            public string FullText { get; set; }
        }

        #endregion
    }
}
