/*
 * Reads and writes the bidding JSON kept in the json_biddings column of a manager-procedure row,
 * and builds JSON descriptions of the procedure's unsold property for the client. Each constructor
 * loads a ManagerProcedureDS, and every member that goes through _managerProcedureRow reads row 0
 * of that dataset, so those members need a loaded, non-empty table. Json and CurrentJson read and
 * write that row in memory, and DeleteLot and UpdateToDB persist it. GetKMObject gathers item-list
 * rows, debtor debts and, for some procedure types, personal items, and turns each into a
 * dictionary through GetObject. The HTTP helpers at the end post a string body built from an
 * arbitrary options object read by reflection.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Net;
using System.Reflection;
using System.Text;
using GARTARO.Data.CS;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain;
using OBVEVO.Domain.ItemInfo;
namespace GARTARO.Data.CS.Auction
{
    public class AuctionAdapter : BaseAdapter
    {
        private readonly ManagerProcedureDS manproc;

        /// <summary>
        /// Always row 0 of the loaded table; indexing an empty table throws, so any caller of Json,
        /// CurrentJson, AuctionID or GetProcedureData needs a constructor that loaded an existing
        /// procedure.
        /// </summary>
        private ManagerProcedureDS.ManagerProcedureRow _managerProcedureRow
        {
            get
            {
                return manproc.ManagerProcedure[0];
            }
        }
        protected log4net.ILog _log = log4net.LogManager.GetLogger(typeof(AuctionAdapter));
        /// <summary>
        /// Shared by all JSON work in the class; its DeserializeObject yields Dictionary&lt;string,
        /// object&gt; for JSON objects and object[] for arrays, which the casts below rely on.
        /// </summary>
        private readonly System.Web.Script.Serialization.JavaScriptSerializer _ser = new System.Web.Script.Serialization.JavaScriptSerializer();
        /// <summary>
        /// Распарсленный Json
        /// </summary>
        private Dictionary<string, object> json_object;

        /// <summary>
        /// Assigned only in the two-argument constructor; AuctionID reads the row's manproc_id
        /// instead.
        /// </summary>
        private Guid AuctionId;
        /// <summary>
        /// Текущий биддинг
        /// </summary>
        private string _currentJson = "";


        public string NameAuction;
        /// <summary>
        /// ctor
        /// </summary>
        /// <param name="managerProcedureId"></param>
        public AuctionAdapter(Guid managerProcedureId)
        {
            // Loads the procedure's dataset and leaves CurrentJson empty.
            manproc = ManagerProcedureBO.GetByManProcId(managerProcedureId);
        }
        /// <summary>
        /// ctor
        /// </summary>
        /// <param name="managerProcedureId"></param>
        /// <param name="nameAuction">Название аукциона</param>
        public AuctionAdapter(Guid managerProcedureId, string nameAuction)
        {
            AuctionId = managerProcedureId;
            manproc = ManagerProcedureBO.GetByManProcId(managerProcedureId);
            // Writes the stored value back through the Json setter; when the column is null it is
            // left as is and the Json getter yields "".
            if (!_managerProcedureRow.Isjson_biddingsNull())
                Json = _managerProcedureRow.json_biddings;
            var lst = _ser.DeserializeObject(Json);
            // With an empty name the search is skipped and CurrentJson stays "".
            if (nameAuction != "" && lst != null)
            {
                // The stored JSON must be an array of objects; every element is checked, so when
                // several share the requested name the last one ends up in CurrentJson.
                foreach (Dictionary<string, object> el in (IEnumerable<object>)lst)
                {
                    // An element without a Наименование key makes the dictionary indexer throw
                    // KeyNotFoundException.
                    if (el["Наименование"].Equals(nameAuction))
                    {
                        CurrentJson = _ser.Serialize(el);
                    }
                }
            }
        }
        /// <summary>
        /// Обновление в базе данных
        /// </summary>
        public void UpdateToDB()
        {
            // Copies the current Json into row 0 and saves the whole dataset, so any in-memory
            // change to the row goes to the database at this point.
            manproc.ManagerProcedure[0].json_biddings = Json;
            ManagerProcedureBO.Update(manproc);
        }
        /// <summary>
        /// Новый объект в базу данных
        /// </summary>
        public void CreateToDB()
        {

        }
        /// <summary>
        /// Удалить из базы данных
        /// </summary>
        public void DeleteToDB()
        {

        }

        /// <summary>
        /// Конструктов
        /// </summary>
        public AuctionAdapter()
        {
            // A newly created dataset holds no rows, so PreperJson runs only if rows are present
            // at this point.
            manproc = new ManagerProcedureDS();
            if (manproc.ManagerProcedure.Count > 0)
                PreperJson(manproc.ManagerProcedure[0].json_biddings);
        }
        /// <summary>
        /// Замена лота в списке биддингов с сохранением в базе данных
        /// </summary>
        /// <param name="jsonBidding"></param>
        /// <param name="jsonLot"></param>
        public void DeleteLot(object jsonBidding, object jsonLot)
        {
            // Rebuilds the bidding list in its original order, swapping in jsonLot wherever the
            // names match; for example [A, B, C] with a lot named B becomes [A, B', C], and
            // nothing is removed.
            var lstUpd = new List<object>();
            // jsonLot must be a deserialized JSON object and jsonBidding a deserialized array of
            // objects, or these casts throw.
            var jsonChanges = (Dictionary<string, object>)jsonLot;
            foreach (Dictionary<string, object> el in (IEnumerable<object>)jsonBidding)
            {
                var dictionary = el;
                if (dictionary["Наименование"].Equals(jsonChanges["Наименование"]))
                {
                    dictionary = jsonChanges;
                }
                lstUpd.Add(dictionary);
            }
            Json = _ser.Serialize(lstUpd);
            // The rebuilt list is saved at once, not held until a later UpdateToDB.
            UpdateToDB();
        }
        /// <summary>
        /// Список объектов КМ
        /// </summary>
        /// <returns></returns>
        public string GetKMObject(Guid manProcId)
        {
            ItemListDS dsList = ItemListBO.GetList(manProcId);
            IList<Dictionary<string, object>> objects = new List<Dictionary<string, object>>();
            for (int i = 0; i < dsList.ItemList.Count; i++)
            {
                ItemListDS.ItemListRow item = dsList.ItemList[i];
                string address = "";
                // Only these real-estate group names get an address, taken from the item's json
                // parsed as RealEstateInfo; other items keep an empty address.
                if (item.g_name.Equals("Земельный участок") || item.g_name.Equals("Здания") ||
                    item.g_name.Equals("Сооружения") || item.g_name.Equals("Изолированное помещение") || item.g_name.Equals("Сооружения"))
                {
                    if (!item.IsjsonNull())
                    {
                        var sInfo = _ser.Deserialize<RealEstateInfo>(item.json);

                        if (sInfo != null)
                            address = sInfo.Address;
                    }
                }
                // Items in the VAT and cash groups and items already sold are left out of the
                // result.
                if (!item.g_name.Equals("НДС (Налог на добавленную стоимость)") && !item.g_name.Equals("Денежные средства") && !item.item_sold)
                {
                    // The item name serves as both the short name and the display text.
                    objects.Add(GetObject(item.item_id.ToString(), item.name, item.g_name, item.price_estimation, item.name, address));
                }
            }
            // An exception while loading debtor debts is logged and then rethrown, so the caller
            // gets no partial list.
            try
            {
                var debitorDebt = DeptorDebtsBO.GetDeptors(manProcId, false);
                for (int i = 0; i < debitorDebt.DeptorsDebt.Count; i++)
                {
                    var debt = debitorDebt.DeptorsDebt[i];
                    var readyObject = new Dictionary<string, object>();
                    if (!debt.item_sold)
                    {
                        // A null DebtValue is sent as 0, and the debtor's name is used for both
                        // the short name and the text.
                        readyObject = GetObject(debt.ID.ToString(), debt.DebitorName, "Дебиторская задолженность", debt.IsDebtValueNull() ? 0 : debt.DebtValue, debt.DebitorName, debt.DebitorAddress);
                        objects.Add(readyObject);
                    }
                }
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Ошибка при получении данных о дебиторской задолженности: {0}", ex);
                throw;
            }
            var curManagerProcedure = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure[0];
            // Personal items are appended only for debt-restructuring and property-realization
            // procedures, after the item-list and debt objects.
            if (DBCommon.CheckProcedureType(curManagerProcedure.procedure_id, DBCommon.ManagerProcedureType.DebtRestructuring) ||
                DBCommon.CheckProcedureType(curManagerProcedure.procedure_id, DBCommon.ManagerProcedureType.PropertyRealization))
            {
                var listItemPersons = ItemListBO.GetItemListForIG(manProcId).ItemList;
                foreach (ItemListDS.ItemListRow curItem in listItemPersons)
                {
                    Dictionary<string, object> jsonObject = (Dictionary<string, object>)_ser.DeserializeObject(curItem.json);
                    // Items in the cash personal group are skipped; the others are converted and
                    // appended to objects in place.
                    if (curItem.group_id != DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.Cash))
                    {
                        GetListPersonalItem(jsonObject, objects, curItem.group_id, curItem.item_id);
                    }
                }
            }
            _ser.Serialize(objects);
            // The result is a JSON array of the dictionaries built by GetObject.
            return _ser.Serialize(objects);
        }
        /// <summary>
        /// Получить список объектов КМ
        /// </summary>
        /// <param name="jsonObject"></param>
        /// <param name="listObjectKM"></param>
        /// <param name="group_id"></param>
        /// <param name="itemId"></param>
        /// <returns></returns>
        public IList<Dictionary<string, object>> GetListPersonalItem(Dictionary<string, object> jsonObject, IList<Dictionary<string, object>> listObjectKM, Guid group_id, Guid itemId)
        {
            // Every descriptive field starts as "", so the groups that don't fill a field pass an
            // empty string on to GetObject.
            var json_item = new Dictionary<string, object>();
            double total_cost = 0;
            string brand = "";
            string buy_date = "";
            string reg_number = "";
            string color = "";
            string engine_number = "";
            string body_number = "";
            string chassis_number = "";
            string pts_number = "";
            string power_string = "";
            string vin = "";
            string date = "";
            string number = "";
            string foundation = "";
            string type_right = "";
            string kadarstr_number = "";
            string area = "";
            json_item = jsonObject;
            // An item flagged object_is_sale is not added, and the list comes back unchanged.
            if (json_item.ContainsKey("object_is_sale") && Convert.ToBoolean(json_item["object_is_sale"]))
            {
                return listObjectKM;
            }
            var txtDescription = "";

            // Items in the valuable-property group take their price from total_cost_appraiser, and
            // all other items from cost_appraiser.
            if (group_id == DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.ValuableProperty))
            {

                // The value is cast to string, so the JSON must hold a string or null here; a JSON
                // number would throw InvalidCastException.
                if (!String.IsNullOrEmpty(((string)json_item["total_cost_appraiser"])))
                {
                    total_cost = Convert.ToDouble(json_item["total_cost_appraiser"].ToString().Replace(".", ","));
                }
            }
            else if (!String.IsNullOrEmpty(((string)json_item["cost_appraiser"])))
            {
                total_cost = Convert.ToDouble(json_item["cost_appraiser"].ToString().Replace(".", ","));
            }
            // The group id is compared in upper-case text form against fixed ids; unmatched groups
            // fall to the default, which uses the stored group name.
            switch (group_id.ToString().ToUpper())
            {
                case "00000017-0000-0000-0000-000000000000":
                    // This case takes its description from GetMovableItemGroupName with the
                    // numeric type and reads the model, number and power fields; each is cast to
                    // string.
                    txtDescription = DBCommon.GetMovableItemGroupName(Convert.ToInt32(json_item["type"].ToString()));
                    brand = (string)json_item["model"];
                    buy_date = (string)json_item["year"];
                    reg_number = (string)json_item["gos_number"];
                    color = (string)json_item["color"];
                    engine_number = (string)json_item["engine_number"];
                    body_number = (string)json_item["body_number"];
                    chassis_number = (string)json_item["chassis_number"];
                    pts_number = (string)json_item["pts"];
                    power_string = (string)json_item["power_engine"];
                    vin = (string)json_item["identification_number"];
                    break;
                case "00000016-0000-0000-0000-000000000000":
                    // This case takes its description from GetImmovableItemGroupName and reads the
                    // purchase and area fields; kadastr_number fills both the registration number
                    // and the cadastral number.
                    txtDescription = DBCommon.GetImmovableItemGroupName(Convert.ToInt32(json_item["type"].ToString()));
                    date = (string)json_item["purchase_date"];
                    number = (string)json_item["kadastr_number"];
                    foundation = (string)json_item["purchase_name"];
                    type_right = (string)json_item["vid"];
                    kadarstr_number = (string)json_item["kadastr_number"];
                    area = (string)json_item["area"];
                    break;
                case "0000001B-0000-0000-0000-000000000000":
                    txtDescription = DBCommon.GetValuablePropertyItemGroupName(Convert.ToInt32(json_item["type"].ToString()));
                    break;
                case "0000001D-0000-0000-0000-000000000000":
                case "0000001A-0000-0000-0000-000000000000":
                case "0000001C-0000-0000-0000-000000000000":
                case "00000019-0000-0000-0000-000000000000":
                    txtDescription = DBCommon.GetPersonalItemGroupName(group_id);
                    break;
                default:
                    // Groups not listed use their ItemGroup name; when none is found the
                    // description stays "".
                    var group = ItemGroupBO.GetById(group_id);
                    if (group.ItemGroup.Count > 0)
                    {
                        txtDescription = group.ItemGroup[0].name;
                    }
                    break;
            }
            // The JSON must have an address object with a text key, or this cast and the lookup
            // below throw.
            var address = ((Dictionary<string, object>)json_item["address"]);
            // GetObject uses the vehicle or real-estate fields only when txtDescription matches
            // one of the group names in its switch.
            listObjectKM.Add(GetObject(itemId.ToString(), (string)json_item["name"], txtDescription, total_cost, (string)json_item["report_string"],
                (string)address["text"], brand, buy_date, reg_number, color, engine_number, body_number, chassis_number, pts_number, power_string, vin, date, number,
                foundation, type_right, kadarstr_number, area));
            return listObjectKM;
        }
        /// <summary>
        /// Получить одиночный объект
        /// </summary>
        /// <param name="id"></param>
        /// <param name="name"></param>
        /// <param name="groupName"></param>
        /// <param name="priceEstimation"></param>
        /// <param name="text"></param>
        /// <param name="address"></param>
        /// <param name="model"></param>
        /// <param name="yearOfManufacture"></param>
        /// <param name="regNumber"></param>
        /// <param name="color"></param>
        /// <param name="numberEngine"></param>
        /// <param name="numberBody"></param>
        /// <param name="numberChassis"></param>
        /// <param name="PTSnumber"></param>
        /// <param name="powerLs"></param>
        /// <param name="vin"></param>
        /// <param name="data"></param>
        /// <param name="number"></param>
        /// <param name="foundation"></param>
        /// <param name="type_right"></param>
        /// <param name="kadastr_number"></param>
        /// <param name="area"></param>
        /// <returns></returns>
        public Dictionary<string, object> GetObject(string id, string name, string groupName, double priceEstimation, string text, string address, string model = "", string yearOfManufacture = "",
            string regNumber = "", string color = "", string numberEngine = "", string numberBody = "", string numberChassis = "", string PTSnumber = "", string powerLs = "", string vin = "",
            string data = "", string number = "", string foundation = "", string type_right = "",
            string kadastr_number = "", string area = "")
        {
            // The result is {id, text, kmobject}; kmobject repeats the id and text and holds the
            // name, group, estimated price and an info object with the address.
            var jsonObject = new Dictionary<string, object>();
            jsonObject["id"] = id;
            jsonObject["text"] = text;
            jsonObject["kmobject"] = new Dictionary<string, object>();
            var jsKmObject = (Dictionary<string, object>)jsonObject["kmobject"];
            jsKmObject["id"] = id;
            jsKmObject["СокращённоеНазвание"] = name;
            jsKmObject["Группа"] = groupName;
            jsKmObject["text"] = text;
            jsKmObject["ОценочнаяСтоимость"] = priceEstimation;
            jsKmObject["Информация_об_объекте"] = new Dictionary<string, object>();
            var info = (Dictionary<string, object>)jsKmObject["Информация_об_объекте"];
            info["Адрес"] = address;
            // Only the listed group names get extra sections; any other group, such as Дебиторская
            // задолженность, ends with only the base fields and the address.
            switch (groupName)
            {
                case "Здания":
                case "Земельный участок":
                case "Квартиры":
                case "Жилое помещение":
                case "Жилые дома":
                case "Гаражи":
                case "Иное недвижимое имущество":
                    // For real-estate groups the group name fills both Вид and Назначение, and the
                    // right-registration data goes into a nested Гос_регистрация_права object.
                    info["Вид"] = groupName;
                    info["Кадастровый_номер"] = kadastr_number;
                    info["Назначение"] = groupName;
                    info["Площадь"] = area;
                    jsKmObject["Гос_регистрация_права"] = new Dictionary<string, object>();
                    var regPrava = (Dictionary<string, object>)jsKmObject["Гос_регистрация_права"];
                    regPrava["Дата"] = data;
                    regPrava["Номер"] = number;
                    regPrava["Основание"] = foundation;
                    regPrava["Вид_права"] = type_right;
                    break;
                case "Машины и оборудование":
                case "Автомобили легковые":
                case "Автомобили грузовые":
                case "Мототранспортные средства":
                case "Сельскохозяйственная техника":
                case "Водный транспорт":
                case "Воздушный транспорт":
                case "Иные транспортные средства":
                    // The registration date, certificate number and kW power are not collected and
                    // are always written as "".
                    jsKmObject["Дата_постановка_на_учёт"] = "";
                    jsKmObject["Модель"] = model;
                    jsKmObject["Год_выпуска"] = yearOfManufacture;
                    jsKmObject["Регистрационный_номер"] = regNumber;
                    jsKmObject["Цвет"] = color;
                    // The colour is written under both Цвет and Гамма.
                    jsKmObject["Гамма"] = color;
                    jsKmObject["Номер"] = new Dictionary<string, object>();
                    var jsonNumber = (Dictionary<string, object>)jsKmObject["Номер"];
                    jsonNumber["двигателя"] = numberEngine;
                    jsonNumber["кузова"] = numberBody;
                    jsonNumber["шасси"] = numberChassis;
                    jsKmObject["ПТС_номер"] = PTSnumber;
                    jsKmObject["Свидетельство_номер"] = "";
                    jsKmObject["Мощность"] = new Dictionary<string, object>();
                    var powerObject = (Dictionary<string, object>)jsKmObject["Мощность"];
                    powerObject["лс"] = powerLs;
                    powerObject["квт"] = "";
                    jsKmObject["VIN"] = vin;
                    break;
            }
            return jsonObject;
        }
        #region Entire object
        /// <summary>
        /// Информация об объекте
        /// </summary>
        /// <param name="manProcId"></param>
        /// <returns></returns>
        public string GetProcedureData(Guid manProcId)
        {
            // manProcId is not read here; all ids come from the row loaded by the constructor, and
            // the result is serialized with Newtonsoft rather than the shared serializer.
            var procedureInfo = new Dictionary<string, object>
                                        {
                                            { "Должник", DeptorBO.GetDebtorInfo(_managerProcedureRow.deptor_id) },
                                            { "Управляющий", ManagerBO.GetManagerInfo(_managerProcedureRow.manager_id) },
                                            { "Процедура", ManagerProcedureBO.GetManagerProcedureInfo(_managerProcedureRow.manproc_id) },
                                            { "Текущая_дата", Util.GetDate(DateTime.Today) }
                                        };
            return JsonConvert.SerializeObject(procedureInfo);
        }
        #endregion

        /// <summary>
        /// ID аукциона
        /// </summary>
        public Guid AuctionID
        {
            get
            {
                // Comes from the loaded row, so after the two-argument constructor it matches the
                // id that was passed in.
                return _managerProcedureRow.manproc_id;
            }
        }
        /// <summary>
        /// Json биддинг 
        /// </summary>
        public string Json
        {
            get
            {
                // A null column is reported as "", so readers never get null.
                if (_managerProcedureRow.Isjson_biddingsNull())
                    return "";
                return _managerProcedureRow.json_biddings;
            }
            set
            {
                // Changes only the in-memory row; UpdateToDB or DeleteLot must run for the change
                // to reach the database.
                _managerProcedureRow.json_biddings = value;
            }
        }
        /// <summary>
        /// Json биддинг для отображния на клиенте
        /// </summary>
        public string CurrentJson
        {
            get
            {
                // "" is returned whenever the stored column is null, even if a value was assigned
                // to CurrentJson.
                if (_managerProcedureRow.Isjson_biddingsNull())
                    return "";
                return _currentJson;

            }
            set { _currentJson = value; }
        }
        /// <summary>
        /// Получить таблицу
        /// </summary>
        /// <returns></returns>
        public override DataTable GetTable()
        {
            // Hands the BaseAdapter machinery the same table the properties work on, so edits made
            // through either are shared.
            return manproc.ManagerProcedure;
        }
        /// <summary>
        /// Распаковываем
        /// </summary>
        /// <param name="sColumn"></param>
        private void PreperJson(string sColumn)
        {
            // The column must hold a top-level JSON object; an array or any other value makes this
            // cast throw.
            json_object = (Dictionary<string, object>)_ser.DeserializeObject(sColumn);
        }

        #region Альтернативный
        #region Обработчик ответов сервера

        /// <summary>
        /// A 200 response is returned in full; any other status returns at most the first 0x64
        /// (100) lines of the body.
        /// </summary>
        private static string ProcessResponse(HttpStatusCode responseStatus, StreamReader response)
        {
            if (HttpStatusCode.OK == responseStatus)
            {
                return response.ReadToEnd();
            }

            var content = new StringBuilder();

            for (var i = 0; i < 0x64; ++i)
            {
                var line = response.ReadLine();
                if (line == null) break;
                content.AppendLine(line);
            }

            return content.ToString();
        }
        #endregion

        #region госрасценки
        /// <summary>
        /// Прокси
        /// </summary>
        /// <param name="settings"></param>
        /// <returns></returns>
        private WebProxy GetWebProxy(OBVEVO.Common.Settings settings)
        {
            // Host and port come from the shared settings.
            return new WebProxy(settings.AProxyServer, settings.AProxyPort);
        }
        /// <summary>
        /// Получить данные с сайта
        /// </summary>
        /// <param name="url"></param>
        /// <param name="responseStatus"></param>
        /// <returns></returns>
        private string HttpRequest(string url, out HttpStatusCode responseStatus)
        {
            // The proxy is set only when the settings enable it; otherwise the request uses the
            // default proxy behaviour of WebRequest.
            var request = (HttpWebRequest)WebRequest.Create(url);
            var s = OBVEVO.Common.Settings.Instance;
            if (OBVEVO.Common.Settings.Instance.AUseProxy)
                request.Proxy = GetWebProxy(s);
            try
            {
                using (var response = (HttpWebResponse)request.GetResponse())
                {
                    using (var resStream = response.GetResponseStream())
                    {
                        using (var sr = new StreamReader(resStream, Encoding.UTF8))
                        {
                            responseStatus = response.StatusCode;
                            return ProcessResponse(responseStatus, sr);
                        }
                    }
                }
            }
            catch (WebException ex)
            {
                // HttpWebRequest raises WebException for error statuses; if that exception carries
                // a non-200 response, its status is passed back with a fixed error text.
                var excResponse = (HttpWebResponse)ex.Response;

                if (excResponse != null && excResponse.StatusCode != HttpStatusCode.OK)
                {
                    responseStatus = excResponse.StatusCode;

                    _log.Error(ex.Response, ex);
                    return "Ошибка доступа к удаленному серверу";
                }
            }

            // A WebException without a response, such as a failed connection, is reported as
            // BadRequest with the same text; exceptions of other types reach the caller.
            responseStatus = HttpStatusCode.BadRequest;
            return "Ошибка доступа к удаленному серверу";
        }

        /// <summary>
        /// Получить данные с сайта
        /// </summary>
        /// <param name="webRequest"></param>
        /// <param name="result"></param>
        /// <returns></returns>
        private static string HttpPost(HttpWebRequest webRequest, out HttpStatusCode result)
        {
            // Exceptions from GetResponse, including WebException for error statuses, are not
            // caught here and reach the caller.
            using (var response = (HttpWebResponse)webRequest.GetResponse())
            {
                using (var resStream = response.GetResponseStream())
                {
                    using (var sr = new StreamReader(resStream, Encoding.UTF8))
                    {
                        result = response.StatusCode;
                        return ProcessResponse(result, sr);
                    }
                }
            }
        }
        /// <summary>
        /// POST в HTTP
        /// </summary>
        /// <param name="url"></param>
        /// <param name="json"></param>
        /// <param name="result"></param>
        /// <returns></returns>
        private string HttpPost(string url, string json, out HttpStatusCode result)
        {
            var request = (HttpWebRequest)WebRequest.Create(url);
            request.Method = "POST";
            // ContentLength is the byte count of the UTF-8 encoded body written below.
            request.ContentLength = Encoding.UTF8.GetByteCount(json);
            // The body is sent exactly as given under the form content type, so the caller must
            // pass data that is already encoded.
            request.ContentType = "application/x-www-form-urlencoded";

            using (var stream = request.GetRequestStream())
            {
                var bytes = Encoding.UTF8.GetBytes(json);
                stream.Write(bytes, 0, bytes.Length);
                stream.Flush();
                stream.Close();
            }

            return HttpPost(request, out result);
        }
        /// <summary>
        /// Ajax
        /// </summary>
        /// <param name="options"></param>
        public void Ajax(object options)
        {
            // options can be any object, including an anonymous one, with url, type and data
            // properties; a relative url is prefixed with the fixed host.
            var url = (string)GetPropValue(options, "url");
            if (!url.StartsWith("http")) url = "http://bidding-host.example" + url;

            var method = (string)GetPropValue(options, "type");

            var status = HttpStatusCode.InternalServerError;

            // Only string data leads to a POST; any other value sends nothing, and the response
            // text and status are not used.
            var data = GetPropValue(options, "data") as string;
            if (data != null)
                HttpPost(url, data, out status);
        }

        #endregion
        private static object GetPropValue(object src, string propName)
        {
            // The property is read by name at run time, so a missing property throws instead of
            // failing at compile time.
            return src.GetType().InvokeMember(propName, BindingFlags.GetProperty, null, src, new object[0]);
        }
        #endregion

    }
}
