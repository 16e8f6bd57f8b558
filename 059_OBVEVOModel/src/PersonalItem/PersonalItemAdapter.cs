/*
 * Wraps a single personal-property record: a typed dataset row whose json column holds the whole
 * property description, which it passes to PersonalItemBO for create, update and delete. Each
 * constructor either builds a fresh row or loads one, then parses the row's JSON. The Json
 * property falls back to a serialized empty model when the column is null, and UpdateToDB writes
 * that value back before saving. InitListGroup and AddNewGroup work on property groups stored as
 * account categories of kind "G", taking and returning JSON strings.
 */
using OBVEVO.Data;
using OBVEVO.Data.BO;
using System;
using System.Collections.Generic;
using System.Collections;
using System.Data;
using System.Web.Script.Serialization;

namespace OBVEVO.Model.PersonalItem
{
    public class PersonalItemAdapter : OBVEVO.Model.Base.BaseAdapter
    {
        protected log4net.ILog _log = log4net.LogManager.GetLogger(typeof(PersonalItemAdapter));

        /// <summary>
        /// Set by the constructors; the row accessor below reads row 0 of its PersonalItem table.
        /// </summary>
        private readonly PersonalItemDS _table = null;
        private readonly System.Web.Script.Serialization.JavaScriptSerializer _jsonSerializer = new System.Web.Script.Serialization.JavaScriptSerializer();
        /// <summary>
        /// Holds the result of the latest parseJson call; each constructor overwrites it.
        /// </summary>
        private Dictionary<string, object> json_dict;
        private Guid _manProcId;
        /// <summary>
        /// Always the first row, so every property and method that uses it assumes the table holds
        /// at least one row.
        /// </summary>
        private PersonalItemDS.PersonalItemRow _personalItemRow
        {
            get
            {
                return _table.PersonalItem[0];
            }
        }

        /// <summary>
        /// Получает сведения о личном имуществе с заданным PersonalItemID
        /// </summary>
        /// <param name="personalItemId">PersonalItemID</param>
        public PersonalItemAdapter(Guid personalItemId) : this()
        {
            // this() first builds a new row; the loaded table then replaces it, and the loaded
            // json column is parsed.
            _table = PersonalItemBO.GetById(personalItemId);
            parseJson(_personalItemRow.json);
        }
       

        /// <summary>
        /// Редактирует JSON сведений о личном имуществе заданного ManProcId
        /// </summary>
        /// <param name="manProcId">ManProcId</param>
        public PersonalItemAdapter(Guid manProcId, Guid personalItemId, string jsonString = "") : this()
        {
            // this() has already run, so the new row was built while this field still had its
            // default value; manproc_id is then set on that row below.
            _manProcId = manProcId;
            parseJson(_personalItemRow.json);
            _personalItemRow.manproc_id = manProcId;
           
            // An empty jsonString keeps the json the new row already has.
            if (jsonString != "")
            {
                _personalItemRow.json = jsonString;
                parseJson(jsonString);
            }

            // When a record for this procedure already exists, the loaded table replaces the new
            // one, so the manproc_id and jsonString set above remain only when none is found.
            var result = PersonalItemBO.GetByManProcId(manProcId);
            if (result.PersonalItem.Count != 0)
            {
                _table = result;
                parseJson(_personalItemRow.json);
            }
        }

        /// <summary>
        /// Обновляет в Базе Данных
        /// </summary>
        public void UpdateToDB()
        {
            // Json yields the empty model when the column is null, so an update then stores that
            // model instead of null.
            _table.PersonalItem[0].json = Json;
            PersonalItemBO.Update(_table);
        }

        /// <summary>
        /// Добавляет в Базу Данных
        /// </summary>
        public void CreateToDB()
        {
            // Inserts the rows held in the table; for an adapter made by the parameterless
            // constructor that is its single new row.
            PersonalItemBO.Create(_table);
        }

        /// <summary>
        /// Удаляет из Базы Данных
        /// </summary>
        public void DeleteToDB()
        {
            // Deletes by the item_id of row 0 only.
            PersonalItemBO.Delete(_table.PersonalItem[0].item_id);
        }

        /// <summary>
        /// Конструктор для новых записей
        /// </summary>
        public PersonalItemAdapter()
        {
            _table = new PersonalItemDS();
            // The row must be added before the accessor is used, since _personalItemRow reads
            // PersonalItem[0].
            _table.PersonalItem.AddPersonalItemRow(PersonalItemBO.NewPersonalItemRow(_table, this._manProcId));
            // New rows start with a null author column.
            _personalItemRow.SetauthorNull();
            parseJson(_personalItemRow.json);
        }

        #region Свойства

        /// <summary>
        /// ID сведений о личном имуществе, опеределяет конкретную запись
        /// </summary>
        public Guid PersonalItemID
        {
            get { return _personalItemRow.item_id; }
        }

        /// <summary>
        /// ManProcId, определяет запись, связанную с определенной Процедурой
        /// </summary>
        public Guid ManProcId
        {
            get { return _personalItemRow.manproc_id; }
            set { _personalItemRow.manproc_id = value; }
        }

        public string Json
        {
            get
            {
                // A null column yields the serialized empty model without writing it to the row.
                if (_personalItemRow.IsjsonNull()) return _jsonSerializer.Serialize(PersonalItemEmptyModel());
                return _personalItemRow.json;
            }
            set { _personalItemRow.json = value; }
        }
        #endregion

        /// <summary>
        /// Возвращает DataTable содержащую поля и данные
        /// </summary>
        public override DataTable GetTable()
        {
            return _table.PersonalItem;
        }

        private void parseJson(string json)
        {
            // The cast assumes the text is a JSON object; an array or plain value deserializes to
            // another type and fails the cast.
            json_dict = (Dictionary<string, object>) _jsonSerializer.DeserializeObject(json);
        }

        public string InitListGroup(string json)
        {
            // Expects {"Data": {"ListOfGroupNames": [...]}}; a missing key throws
            // KeyNotFoundException.
            var dict = (Dictionary<string, object>)_jsonSerializer.DeserializeObject(json);
            var dictData = (Dictionary<string, object>)dict["Data"];
            var listOfGroupNames = (object[])dictData["ListOfGroupNames"];
            AccountDS accountCategory = AccountCategoryBO.GetPersonalItemGroup("G");
            var ALGroupProperty = new ArrayList();

            // Numbering continues after the names already listed: with eight names, the first
            // stored category gets Default 8 and the next 9.
            int i = new ArrayList(listOfGroupNames).Count;
            foreach (AccountDS.AccountCategoryRow item in accountCategory.AccountCategory)
            {
                ALGroupProperty.Add(new
                {
                    ID = item.category_name,
                    Default = i,
                    GUID = item.category_id
                });
                i++;
            }

            // Only the stored categories are returned, not the names passed in.
            return _jsonSerializer.Serialize(ALGroupProperty);
        }

        public string AddNewGroup(string json)
        {
            var dict = (Dictionary<string, object>) _jsonSerializer.DeserializeObject(json);
            // Reads group_name from the JSON object, creates a kind "G" category and returns the
            // create call's result as a string.
            return AccountCategoryBO.Create((string) dict["group_name"], "G").ToString();
        }

        public object PersonalItemEmptyModel()
        {
            var tableView = new ArrayList();
            // The eight built-in groups take Default values 0 to 7.
            tableView.Add(new {ID = "Недвижимое имущество", Default = 0});
            tableView.Add(new {ID = "Движимое имущество", Default = 1});
            tableView.Add(new {ID = "Денежные средства", Default = 2});
            tableView.Add(new {ID = "Акции и иное участие в коммерческих организациях", Default = 3});
            tableView.Add(new {ID = "Иные ценные бумаги", Default = 4});
            tableView.Add(new {ID = "Ценное имущество", Default = 5});
            tableView.Add(new {ID = "Дебиторская задолженность", Default = 6});
            tableView.Add(new
            {
                ID =
                    "Исключительные права на результаты интеллектуальной деятельности и приравненные к ним средства индивидуализации",
                Default = 7
            });
            // Every collection starts empty; only ListOfGroupNames is filled, with the eight
            // groups above.
            var jsonEmptyModel = new
            {
                Table = new
                {
                    Items = new ArrayList(),
                    Table2 = new
                    {
                        take_property_bool = new ArrayList(),
                        take_property = new ArrayList(),
                        property_key = new ArrayList(),
                        group = new ArrayList(),
                        whole_or_share = new ArrayList()
                    },
                    Table3 = new
                    {
                        take_property_bool = new ArrayList(),
                        take_property = new ArrayList(),
                        property_key = new ArrayList(),
                        group = new ArrayList(),
                        argentDate = new ArrayList(),
                        argent_type = new ArrayList(),
                        operator_Name = new ArrayList()
                    },
                    Table4 = new
                    {
                        building = new ArrayList(),
                        construction = new ArrayList()
                    },
                    ListProperty = new ArrayList(),
                    Table5 = new ArrayList(),
                    Table6 = new
                    {
                        take_property_bool = new ArrayList(),
                        name_company = new ArrayList(),
                        stockVolume = new ArrayList(),
                        address = new ArrayList()
                    },
                    Table7 = new ArrayList(),
                    Table8 = new ArrayList(),
                    Table9 = new ArrayList(),
                    ListOfGroupNames = tableView
                }
            };
            return jsonEmptyModel;
        }
    }
}
