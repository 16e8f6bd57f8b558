/*
 * Models and an adapter for a managerial procedure's bidding data. AssemblyModel,
 * PersonalItemModel and the two agenda classes are plain value holders with no logic beyond
 * AgendItemModel's number rules. AuctionAdapter loads a ManagerProcedureDS by procedure id and
 * reads and writes its json_biddings column through Json. It can single out one bidding by name
 * into CurrentJson. It also assembles JSON arrays of sellable objects from item lists, debtor
 * debts and personal property, each element shaped by GetObject. Private helpers send HTTP GET and
 * form POST requests and turn responses into text.
 */
namespace OBVEVO.Model.Base {
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Diagnostics;
    using System.Diagnostics.CodeAnalysis;
    using System.IO;
    using System.Net;
    using System.Reflection;
    using System.Text;
    using System.Web.Script.Serialization;

    using log4net;

    using Newtonsoft.Json;

    using OBVEVO.Common;
    using OBVEVO.Data;

    using Logger=log4net.ILog;

    /// <summary>
    /// Each property reads and writes its own backing field with no checks or conversion, so dates
    /// and numbers kept as strings are never parsed or validated here.
    /// </summary>
    public class AssemblyModel
    {
        /// <summary>
        /// DebuggerBrowsableState.Never hides each backing field from debugger windows, so every
        /// value shows only once, under its property.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _assemblyId;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _type;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _manprocId;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _assemblyDate;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _json;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int _done;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int _incomplete;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _msgInFedresursDate;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _msgInFedresursNumber;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _assemblyAddress;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _assemblyNote;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _assemblyDocBegin;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _assemblyDocEnd;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _assemblyRegBegin;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _assemblyRegEnd;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _inspectionAddress;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _author;

        public string AssemblyId { get { return _assemblyId; } set { _assemblyId = value; } }

        public string Type { get { return _type; } set { _type = value; } }

        public string ManprocId { get { return _manprocId; } set { _manprocId = value; } }

        public string AssemblyDate { get { return _assemblyDate; } set { _assemblyDate = value; } }
        
        /// <summary>
        /// Raw JSON text; nothing in this class parses it.
        /// </summary>
        public string Json { get { return _json; } set { _json = value;} }
        /// <summary>
        /// Done and Incomplete are plain ints that default to 0; nothing here limits their range.
        /// </summary>
        public int Done { get { return _done; } set { _done = value; } }

        public int Incomplete { get { return _incomplete; } set { _incomplete = value; } }

        public string MsgInFedresursDate { get { return _msgInFedresursDate; } set { _msgInFedresursDate = value; } }

        public string MsgInFedresursNumber { get { return _msgInFedresursNumber; } set { _msgInFedresursNumber = value; } }

        public string AssemblyAddress { get { return _assemblyAddress; } set { _assemblyAddress = value; } }

        public string AssemblyNote { get { return _assemblyNote; } set { _assemblyNote = value; } }

        public string AssemblyDocBegin { get { return _assemblyDocBegin; } set { _assemblyDocBegin = value; } }

        public string AssemblyDocEnd { get { return _assemblyDocEnd; } set { _assemblyDocEnd = value; } }

        public string AssemblyRegBegin { get { return _assemblyRegBegin; } set { _assemblyRegBegin = value; } }

        public string AssemblyRegEnd { get { return _assemblyRegEnd; } set { _assemblyRegEnd = value; } }

        public string InspectionAddress { get { return _inspectionAddress; } set { _inspectionAddress = value; } }

        public string Author { get { return _author; } set { _author = value; } }
    }
   
    public class AssemblySerializer {              
          
    }
    
    /// <summary>
    /// A derived adapter exposes the DataTable it works on through GetTable; AuctionAdapter returns
    /// its ManagerProcedure table.
    /// </summary>
    public abstract class BaseAdapter {

        
        public abstract DataTable GetTable();
    }

   

    /// <summary>
    /// Holds one JSON string as text; no parsing happens in this class.
    /// </summary>
    public class PersonalItemModel
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _PersonalItemsJson;

        public string PersonalItemsJson { get { return _PersonalItemsJson; } set { _PersonalItemsJson = value; } }
    }
}


namespace OBVEVO.Model.Auction
{
    using System;
	using System.Collections.Generic;
	using System.Data;
	using System.Diagnostics;
	using System.Diagnostics.CodeAnalysis;
    using System.Collections;
	using System.IO;
	using System.Net;
	using System.Reflection;
	using System.Reflection.Emit;
	using System.Runtime.Remoting.Messaging;
	using System.Text;
    using System.Web.Script.Serialization;
    using Newtonsoft.Json;

	using log4net;

	using OBVEVO.Common;
	using OBVEVO.Data;
	using OBVEVO.Data.BO;
	using Logger=log4net.ILog;
    using Base;

    /// <summary>
    /// Nearly every member reads through _managerProcedureRow, which indexes row 0, so the adapter
    /// needs a loaded data set with at least one row before those members are used.
    /// </summary>
    public class AuctionAdapter : BaseAdapter
    {
        /// <summary>
        /// Used when loading debtor debts fails and when a GET request gets an error response.
        /// </summary>
        protected ILog _log = LogManager.GetLogger(typeof(AuctionAdapter));

        private readonly ManagerProcedureDS __DS = null;
        /// <summary>
        /// One serializer serves all parsing and output in the adapter; DeserializeObject yields
        /// Dictionary&lt;string, object&gt; for JSON objects and object[] for arrays, which is why
        /// the casts below expect those shapes.
        /// </summary>
        private readonly JavaScriptSerializer _jssObject = new JavaScriptSerializer();
        /// <summary>
        /// Evaluated on each access rather than cached; it throws when the data set has no rows.
        /// </summary>
        private ManagerProcedureDS.ManagerProcedureRow _managerProcedureRow => __DS.ManagerProcedure[0];
        private Guid __ManProcId;
        /// <summary>
        /// Serialized text of the bidding chosen by name in the two-argument constructor; null when
        /// no bidding matched or no name was given.
        /// </summary>
        private string __CurrentJson;

        /// <summary>
        /// Only loads the data set; Json and CurrentJson are read from row 0 when accessed.
        /// </summary>
        public AuctionAdapter(Guid managerProcedureId) {
            __DS = ManagerProcedureBO.GetByManProcId(managerProcedureId);
        }

        /// <summary>
        /// Loads the procedure, parses its biddings as a JSON array and keeps the serialized form
        /// of the bidding whose "Наименование" equals nameAuction; when several match, the last one
        /// wins.
        /// </summary>
        public AuctionAdapter(Guid managerProcedureId, string nameAuction) {
            __ManProcId = managerProcedureId;
            __DS = ManagerProcedureBO.GetByManProcId(managerProcedureId); 
            // Json's setter writes into this same row column, so this only copies a non-null value
            // onto itself.
            if (!_managerProcedureRow.Isjson_biddingsNull())
                Json = _managerProcedureRow.json_biddings;
            var listAuction = _jssObject.DeserializeObject(Json);
            // An empty name skips the search, leaving CurrentJson's field null.
            if (nameAuction != "" && listAuction != null) {
                // Each array element is cast to a dictionary, so a non-object element throws
                // InvalidCastException.
                foreach(Dictionary<string, object> auction in (IEnumerable<object>) listAuction) {
                    // A bidding without the "Наименование" key throws KeyNotFoundException; Equals
                    // is object equality, so only a string value equal to nameAuction matches.
                    if (auction["Наименование"].Equals(nameAuction)){
                        CurrentJson = _jssObject.Serialize(auction);
                    }
                }
            }
        }

        public String NameAuction;
        

        /// <summary>
        /// Copies Json into row 0 and passes the whole data set to ManagerProcedureBO.Update with
        /// null as the second argument; changes made through Json stay in memory until this runs.
        /// </summary>
        public void UpdateToDB() {
            __DS.ManagerProcedure[0].json_biddings = Json;
            ManagerProcedureBO.Update(__DS, null);
        }

        public void CreateToDB() {
		}
        
        public void DeleteToDB() {

		}

        /// <summary>
        /// The new data set is empty, so SetJson is skipped, and members that read
        /// _managerProcedureRow throw until a row exists.
        /// </summary>
        public AuctionAdapter() {
			__DS = new ManagerProcedureDS();
            if (__DS.ManagerProcedure.Count > 0)
                SetJson(__DS.ManagerProcedure[0].json_biddings);
        }

        /// <summary>
        /// Each entry of jsonBidding is copied into a new list, and an entry whose "Наименование"
        /// equals the lot's is replaced by the lot; order and count are kept. Example: entries A,
        /// B, C with a lot named like B give A, lot, C. The result is written to Json and saved at
        /// once.
        /// </summary>
        public void DeleteLot(object jsonBidding, object jsonLot) {
            var jsonNew = new List<object>();
            Dictionary<string, object> lot = (Dictionary<string, object>)jsonLot;
            foreach (Dictionary<string, object> entry in (IEnumerable<object>)jsonBidding) {
                var item = entry;
                if (item["Наименование"].Equals(lot["Наименование"])) {
                    item = lot;   
                }
                jsonNew.Add(item);
            }
            Json = _jssObject.Serialize(jsonNew);
            UpdateToDB();
        }
       
       

        /// <summary>
        /// Builds a JSON array from three sources in order: item list entries, unsold debtor debts,
        /// and, for debt restructuring or property realization procedures, personal property items.
        /// Every element is built by GetObject.
        /// </summary>
        public string GetKMObject(Guid manProcId) {
            ItemListDS lstKM = ItemListBO.GetList(manProcId);
            IList<Dictionary<string, object>> lstObjectKM = new List<Dictionary<string, object>>();
            for (int i = 0; i < lstKM.ItemList.Count; i++) {
                var item = lstKM.ItemList[i];
                var obj = new Dictionary<string, object>();
                var address = "";
                // Only these group names take an address, parsed from the item's json as
                // RealEstateInfo; all others keep an empty address.
                if (item.g_name.Equals("Земельный участок")
                    | item.g_name.Equals("Здания")
                    | item.g_name.Equals("Сооружения")
                    | item.g_name.Equals("Изолированное помещение")
                    | item.g_name.Equals("Сооружения")) {
                    if (!item.IsjsonNull()) {
                        RealEstateInfo realEstateInfo = _jssObject.Deserialize<RealEstateInfo>(item.json);
                        if (realEstateInfo != null) {
                            address = realEstateInfo.Address;
                        }
                    }
                }
                // VAT and cash groups and sold items are left out; the item name serves as both
                // short name and text.
                if (!item.g_name.Equals("НДС (Налог на добавленную стоимость)") && !item.g_name.Equals("Денежные средства") && !item.item_sold) {
                    lstObjectKM.Add(GetObject(item.item_id.ToString(), item.name, item.g_name, item.price_estimation, item.name, address));
                }
            }
            
            // Добавление дебиторки должников как ОКМ
            try {
                DeptorsDebtDS lstDebitor = DeptorDebtsBO.GetDeptors(manProcId);
                for (int i = 0; i < lstDebitor.DeptorsDebt.Count; i++) {
                    var item = lstDebitor.DeptorsDebt[i];
                    var obj = new Dictionary<string, object>();
                    if (!item.item_sold) {
                        // A null DebtValue becomes 0, the group is always the fixed debt group
                        // name, and the debtor name serves as both short name and text.
                        obj = GetObject(
                            item.ID.ToString(), item.DebitorName, "Дебиторская задолженность",
                            item.IsDebtValueNull() ? 0 : (double)item.DebtValue, item.DebitorName, item.DebitorAddress);
                        lstObjectKM.Add(obj);
                    }
                }
            } catch (Exception ex) {
                _log.ErrorFormat("Ошибка при получении данных о дебиторской задолженности: {0}", ex);
                throw ex;
            }
            // Reads the procedure afresh by manProcId rather than from the adapter's own data set;
            // its row 0 decides which procedure types add personal property.
            var mp = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure[0];
            if (DBCommon.CheckProcedureType(mp.procedure_id, DBCommon.ManagerProcedureType.DebtRestructuring) || DBCommon.CheckProcedureType(mp.procedure_id, DBCommon.ManagerProcedureType.PropertyRealization)) {
                var lstPersonalProperty = ItemListBO.GetItemListForIG(manProcId);
                foreach (var personalItem in  lstPersonalProperty.ItemList) {
                    // Each item's json is parsed before the cash check, so even skipped cash items
                    // need parseable JSON.
                    Dictionary<string, object> json = (Dictionary<string, object>)_jssObject.DeserializeObject(personalItem.json);
                    if (personalItem.group_id == DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.Cash)) {
                        continue;
                    }
                    // Appends into lstObjectKM in place; its return value is not needed here.
                    GetListPersonalItem(json, lstObjectKM, personalItem.group_id);
                }
            }

            var result = _jssObject.Serialize(lstObjectKM);
            // The same list is serialized into JSON array text for the caller.
            return _jssObject.Serialize(lstObjectKM);
        }

        /// <summary>
        /// Turns one personal property JSON object into a GetObject element and appends it to
        /// listObjectKM, which is also returned. The group id decides which price key is read,
        /// which name lookup runs and which extra fields are filled.
        /// </summary>
        public IList<Dictionary<string, object>> GetListPersonalItem(Dictionary<string, object> jsonObject, IList<Dictionary<string, object>> listObjectKM,Guid group_id ) {
            Dictionary<String, object> json = new Dictionary<string, object>();
            double priceEstimation = 0;
            string model = "";
            string yearOfManufacture = "";
            string regNumber = "";
            string color = "";
            string numberEngine = "";
            string numberBody = "";
            string numberChassis = "";
            string PTSnumber = "";
            string powerLs = "";
            string vin = "";
            string data = "";
            string number = "";
            string foundation = "";
            string type_right = "";
            string kadastr_number = "";
            string area = "";
            json = jsonObject;

            // Objects marked for sale are skipped; Convert.ToBoolean accepts a bool or the strings
            // "true"/"false", and the list comes back unchanged.
            if ((json.ContainsKey("object_is_sale")) && Convert.ToBoolean(json["object_is_sale"])) return listObjectKM;
            var groupName = "";
            if (group_id== (DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.MovableProperty))) {
                if (!string.IsNullOrEmpty((string)json["total_cost_appraiser"])) {
                    priceEstimation = Convert.ToDouble(json["total_cost_appraiser"].ToString().Replace(".", ","));
                }
            }
            else {
                if (!string.IsNullOrEmpty((string)json["cost_appraiser"])) {
                    priceEstimation = Convert.ToDouble(json["cost_appraiser"].ToString().Replace(".", ","));
                }
            }

            // Matches on the upper-case text form of the group id. The first case reads vehicle
            // fields, the second reads purchase and cadastral fields, and "type" is parsed as an
            // int to look up the group name.
            switch (group_id.ToString().ToUpper()) {
                case "00000017-0000-0000-0000-000000000000":                    
                        groupName = DBCommon.GetMovableItemGroupName(Convert.ToInt32(json["type"].ToString()));
                        model = (string)json["model"];
                        yearOfManufacture = (string)json["year"];
                        regNumber = (string)json["gos_number"];
                        color = (string)json["color"];
                        numberEngine = (string)json["engine_number"];
                        numberBody = (string) json["body_number"];
                        numberChassis = (string) json["chassis_number"];
                        PTSnumber = (string) json["pts"];
                        powerLs = (string) json["power_engine"];
                        vin = (string) json["identification_number"];
                        break;
                case "00000016-0000-0000-0000-000000000000":
                    groupName = DBCommon.GetImmovableItemGroupName(Convert.ToInt32(json["type"].ToString()));

                    data = (string) json["purchase_date"];
                    // Both number and kadastr_number come from "kadastr_number", so the
                    // registration number always equals the cadastral number.
                    number = (string)json["kadastr_number"];                        
                    foundation = (string)json["purchase_name"];
                    type_right = (string)json["vid"];
                    kadastr_number = (string)json["kadastr_number"];                        
                    area = (string)json["area"];
                    break;
                case "0000001B-0000-0000-0000-000000000000":
                    groupName = DBCommon.GetValuablePropertyItemGroupName(Convert.ToInt32(json["type"].ToString()));
                    break;
                case "0000001D-0000-0000-0000-000000000000":
                case "0000001A-0000-0000-0000-000000000000":
                case "0000001C-0000-0000-0000-000000000000":
                case "00000019-0000-0000-0000-000000000000":
                    groupName = DBCommon.GetPersonalItemGroupName(group_id);
                    break;
                // Other groups take their name from ItemGroupBO; with no matching row the name
                // stays empty.
                default:
                    ItemGroupDS itemGroup = ItemGroupBO.GetById(group_id);
                    if (itemGroup.ItemGroup.Count > 0)
                    {
                        groupName = itemGroup.ItemGroup[0].name;
                    }
                    break;
            }
            // The object must hold an "address" object with a "text" entry, or this throws.
            Dictionary<string, object> address = (Dictionary<string, object>)json["address"];
            var guidId = Guid.NewGuid();
            // A present, non-empty "id" must be valid Guid text, or new Guid throws
            // FormatException; without one, a fresh Guid is made, so the element's id differs on
            // every call.
            if (json.ContainsKey("id") && !string.IsNullOrEmpty((string)json["id"])) {
                guidId = new Guid((string)json["id"]);
            }
            // "report_string" becomes the element's text.
            listObjectKM.Add(GetObject(guidId.ToString(), (string)json["name"], groupName, priceEstimation, (string)json["report_string"], (string)address["text"], model, yearOfManufacture, regNumber, color, numberEngine, numberBody, numberChassis, PTSnumber, powerLs, vin, data, number, foundation, type_right, kadastr_number, area));
            return listObjectKM;
        }

        /// <summary>
        /// Builds {id, text, kmobject}, where kmobject holds id, short name, group, text, estimate
        /// and an information block with the address. A real-estate group name adds kind, cadastral
        /// number, purpose, area and a rights registration block. A vehicle or machinery group name
        /// adds model, year, numbers, colour, PTS, power and VIN. Any other name gets only the base
        /// fields.
        /// </summary>
        public Dictionary<String, object> GetObject(string id,string name,string groupName,double priceEstimation,string text,string address, string model ="", string yearOfManufacture = "", string regNumber ="", string color = "", string numberEngine = "", string numberBody = "", string numberChassis = "", string PTSnumber = "", string powerLs = "", string vin = "", string data = "", string number = "", string foundation = "", string type_right = "", string kadastr_number = "", string area = "")  
        {
            Dictionary<String, object> Item = new Dictionary<string, object>();
            Item["id"] = id;
            Item["text"] = text;
            Item["kmobject"] = new Dictionary<string, object>();
            Dictionary<String, object> kmObject = (Dictionary<string, object>)Item["kmobject"];
            kmObject["id"] = id;
            kmObject["СокращённоеНазвание"] = name;
            kmObject["Группа"] = groupName;
            kmObject["text"] = text;
            kmObject["ОценочнаяСтоимость"] = priceEstimation;
            kmObject["Информация_об_объекте"] = new Dictionary<string, object>();
            Dictionary<String, object> informationAboutObject = (Dictionary<string, object>)kmObject["Информация_об_объекте"];
            informationAboutObject["Адрес"] = address;
            // Matching is exact and case-sensitive, so a group name spelled differently gets only
            // the base fields.
            switch (groupName) {
                // Недвижимое имущество
                case "Здания":
                case "Земельный участок":
                case "Квартиры":
                case "Жилое помещение":
                case "Жилые дома":
                case "Гаражи":
                case "Иное недвижимое имущество":
                    // Both kind and purpose take the group name itself.
                    informationAboutObject["Вид"] = groupName;
                    informationAboutObject["Кадастровый_номер"] = kadastr_number;
                    informationAboutObject["Назначение"] = groupName;
                    informationAboutObject["Площадь"] = area;
                    kmObject["Гос_регистрация_права"] = new Dictionary<string, object>();
                    Dictionary<String, object> TheResultOfCreatingPCIIS = (Dictionary<string, object>)kmObject["Гос_регистрация_права"];
                    TheResultOfCreatingPCIIS["Дата"] = data;
                    TheResultOfCreatingPCIIS["Номер"] = number;
                    TheResultOfCreatingPCIIS["Основание"] = foundation;
                    TheResultOfCreatingPCIIS["Вид_права"] = type_right;
                    break;
                // Движимое имущество
                case "Машины и оборудование":
                case "Автомобили легковые":
                case "Автомобили грузовые":
                case "Мототранспортные средства":
                case "Сельскохозяйственная техника":
                case "Водный транспорт":
                case "Воздушный транспорт":
                case "Иные транспортные средства":
                    // Registration date, certificate number and kW power are always empty, and
                    // colour is written under two keys.
                    kmObject["Дата_постановка_на_учёт"] = "";
                    kmObject["Модель"] = model;
                    kmObject["Год_выпуска"] = yearOfManufacture;
                    kmObject["Регистрационный_номер"] = regNumber;
                    kmObject["Цвет"] = color;
                    kmObject["Гамма"] = color;
                    kmObject["Номер"] = new Dictionary<string, object>();
                    Dictionary<String, object> number_id = (Dictionary<string, object>)kmObject["Номер"];
                    number_id["двигателя"] = numberEngine;
                    number_id["кузова"] = numberBody;
                    number_id["шасси"] = numberChassis;
                    kmObject["ПТС_номер"] = PTSnumber;
                    kmObject["Свидетельство_номер"] = "";
                    kmObject["Мощность"] = new Dictionary<string, object>();
                    Dictionary<String, object> power_id = (Dictionary<string, object>)kmObject["Мощность"];
                    power_id["лс"] = powerLs;
                    power_id["квт"] = "";
                    kmObject["VIN"] = vin;
                    break;
            }
            return Item;
        }
        
        /// <summary>
        /// All values come from the adapter's loaded row, not from the manProcId argument. The
        /// current date is formatted by Util as day, month name and year.
        /// </summary>
        public string GetProcedureData(Guid manProcId) {
            Dictionary<string, object> dic = new Dictionary<string, object>();
            dic["Должник"] = DeptorBO.GetDebtorInfo(_managerProcedureRow.deptor_id);
            dic["Управляющий"] = ManagerBO.GetManagerInfo(_managerProcedureRow.manager_id);
            dic["Процедура"] = ManagerProcedureBO.GetManagerProcedureInfo(_managerProcedureRow.manproc_id);
            dic["Текущая_дата"] = Util.GetDate(DateTime.Today, Util.DateFormat.DD_Month_YYYY);
            var variable = _jssObject.Serialize(dic);
            return _jssObject.Serialize(dic);
        }

        public Guid AuctionID { get { return _managerProcedureRow.manproc_id; } }

        /// <summary>
        /// A null column reads as an empty string; the setter writes straight into the row.
        /// </summary>
        public string Json { get { return _managerProcedureRow.Isjson_biddingsNull() ? "" : _managerProcedureRow.json_biddings; } set { _managerProcedureRow.json_biddings = value; } }

        /// <summary>
        /// Returns "" whenever the biddings column is null, whatever the stored field holds.
        /// </summary>
        public string CurrentJson { get { return _managerProcedureRow.Isjson_biddingsNull() ? "" : __CurrentJson; } set { __CurrentJson = value; } }

        private Dictionary<string, object> _jsonDeserial;

        /// <summary>
        /// The parsed value is cast to a dictionary, so a top-level JSON array throws
        /// InvalidCastException.
        /// </summary>
        private void SetJson(string jsonStr) {
            _jsonDeserial = (Dictionary<string, object>)_jssObject.DeserializeObject(jsonStr);
        }

        public override DataTable GetTable() {
            return __DS.ManagerProcedure;
        }
        
        /// <summary>
        /// A 200 response returns the whole body. Any other status returns at most the first 100
        /// lines, each ending in a newline, so a 250-line error page yields 100 lines.
        /// </summary>
        private static string ServerResponse(HttpStatusCode status, StreamReader sr){
            if (HttpStatusCode.OK == status){
					return sr.ReadToEnd();
				}
				var sb = new StringBuilder();
				for(var i = 0; i < 100; ++i){
					var str = sr.ReadLine();
					if (str == null) { 
						break; 
					}
					sb.AppendLine(str);
				}	
				return sb.ToString();
        }

        private WebProxy GetWebProxy(Settings settings){
            return new WebProxy(settings.AProxyServer, settings.AProxyPort);
        }

        /// <summary>
        /// Sends a GET request, going through the configured proxy when enabled. A WebException
        /// carrying a non-OK response sets status from it, logs it and returns a fixed error
        /// message. Any other WebException ends with BadRequest and the same message. Other
        /// exception types propagate.
        /// </summary>
        private string ExecuteWebRequest(string url, out HttpStatusCode status) {
            var request = WebRequest.Create(url) as HttpWebRequest;
            var settings = Settings.Instance;
            if(Settings.Instance.AUseProxy) request.Proxy = GetWebProxy(settings);

            try{
                using(var response = request.GetResponse() as HttpWebResponse){
                    using (var stream = response.GetResponseStream()) {
                        using (var reader = new StreamReader(stream, Encoding.UTF8)) {
                            status = response.StatusCode;
                            return ServerResponse(status, reader);
                        }
                    }
                }
            }
            catch (WebException ex) {
               var response = ex.Response as HttpWebResponse;
               if(response != null && response.StatusCode != HttpStatusCode.OK){
                   status = response.StatusCode;
                   _log.Error(ex.Response, ex);
                   return "Ошибка доступа к удаленному серверу";
               }
            }
          	status = HttpStatusCode.BadRequest;
            return "Ошибка доступа к удаленному серверу";
        }

        /// <summary>
        /// Unlike the url overload, this one neither uses a proxy nor catches exceptions, so a
        /// WebException reaches the caller.
        /// </summary>
        private static string ExecuteWebRequest(HttpWebRequest request, out HttpStatusCode status) {
            using(var response = request.GetResponse() as HttpWebResponse) {
                using (var stream = response.GetResponseStream()) {
                    using (var reader = new StreamReader(stream, Encoding.UTF8)) {
                        status = response.StatusCode;
                        return ServerResponse(status, reader);
                    }
                }
            }
        }

        /// <summary>
        /// Sends a form-encoded POST. The body is ASCII-encoded, one byte per character, so
        /// ContentLength, set from the string length, matches the bytes written; non-ASCII
        /// characters are sent as '?'.
        /// </summary>
        private string ExecuteSendRequest(string url, string postData, out HttpStatusCode status) {
            var request = (HttpWebRequest)WebRequest.Create(url);

            request.Method = "POST";
            request.ContentLength = postData.Length;
            request.ContentType = "application/x-www-form-urlencoded";

            // The request body must be fully written and closed before the response is requested.
            using(var stream = request.GetRequestStream()) {
                var encoding = new ASCIIEncoding();
                var data = encoding.GetBytes(postData);
                stream.Write(data, 0, data.Length);
                stream.Flush();
                stream.Close();
            }


            return ExecuteWebRequest(request, out status);
        }
        
        /// <summary>
        /// Reads url, type and data from any object by reflection. The POST is sent only when data
        /// is a string; otherwise no request is made.
        /// </summary>
        public void Ajax(object options) {
        	var url = (string)GetParam(options, "url");
        	// Any url starting with "http", "https" included, is used as is; others get the fixed
        	// host prefixed.
        	if(!url.StartsWith("http")) url = "http://devhost.example" + url;

        	var type = (string)GetParam(options, "type");

        	var status = HttpStatusCode.InternalServerError;
        	var response = string.Empty;

        	var data = GetParam(options, "data");
        	var postData = data as string;
        	if(postData != null){
        		response = ExecuteSendRequest(url, postData, out status);
        	}
        }

        /// <summary>
        /// Reads the named property of options by reflection, so an anonymous object works; a
        /// missing property throws.
        /// </summary>
        static private object GetParam(object options, string param){
            return options.GetType().InvokeMember(param, BindingFlags.GetProperty, null, options, new object[0]);
        }
    }
}



namespace OBVEVO.Model.Assembly {
    using System;
	using System.Collections;
	using System.Collections.Generic;
	using System.Data;
	using System.Diagnostics;
	using System.Diagnostics.CodeAnalysis;
	using System.IO;
	using System.Net;
	using System.Reflection;
	using System.Text;
	using System.Timers;
	using System.Web.Script.Serialization;

	using log4net;

	using OBVEVO.Common;
	using OBVEVO.Data;
    using OBVEVO.Domain.CreditorMeetings.Agenda;

    /// <summary>
    /// Agenda question model whose number depends on the bulletin type and on whether the question
    /// is in the agenda.
    /// </summary>
    public class AgendItemModel
    {
        public Guid Id;
        public string Title;

        public string Message;

        private string _Number;
        /// <summary>
        /// For Bulletin8 items the getter returns AdditionalQuestionNumber and ignores _Number. The
        /// setter always writes _Number, so setting Number on such an item does not change what is
        /// read.
        /// </summary>
        public string Number
        {
            get
            {
                if (BulletinType == OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.Bulletin8)
                {
                    return AdditionalQuestionNumber;                   
                }
                else
                    return _Number;
            }
            set { _Number = value; }
        }

        private bool _InAgenda = true;
        public bool InAgenda
        {
            get { return _InAgenda; }
            // Setting false clears the number; setting true again does not restore it.
            set
            {
                _InAgenda = value;
                if (!_InAgenda)
                {
                    Number = string.Empty;
                }
            }
        }

        public IList Variants;

        /// <summary>
        /// Defaults to true.
        /// </summary>
        public bool IsPresentCalcPercent = true;

        public OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes BulletinType;

        /// <summary>
        /// Guid.Empty until a bulletin user is assigned.
        /// </summary>
        public Guid IdBulletinUser = Guid.Empty;
        public string AdditionalQuestionNumber;
    }

    /// <summary>
    /// Plain public-field container for one agenda question; JavaScriptSerializer writes public
    /// fields under their names, so the field names as written become the JSON keys.
    /// </summary>
    public class AgendaItem {
        public string названиеВопроса;
        public string статусВопроса;
        public string видВопроса;
        public string типРасчетаГолосов;
        public bool    учетГолосовЗалогКредиторов;
        public bool    вопросБезГолосования;
        public string вопросБезГолосованияУстановлен;
        public OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes типБюллетеня;
        public string формулировкаРешения;
        public IList формулировкаОтвета;

        public bool включенВповестку;
        public DefaultVote ГолосованиеПоВопросу;
        public IList<UserVote> ГолосаПользователей;
        public IList<VoteResult> ВариантыГолосования;
        public string принятоеРешение;
        public string привязкаЗаявкиКдопВопросу;
        public string номерВсписке;
    }
}
