/*
 * Keeps one PersonalItem row in a PersonalItemDS and exposes its json column, a document of asset
 * lists grouped by kind, together with persistence calls to PersonalItemBO. Every parameterized
 * constructor first runs the parameterless one to build a blank row and may then swap in a stored
 * dataset. All row access goes through index 0, so the dataset must hold at least one row. When
 * the column is null, Json serializes PersonalItemEmptyModel instead, and UpdateToDB writes that
 * text back. InitListGroup and AddNewGroup work on account categories of type "G" and exchange
 * JSON strings.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Web.Script.Serialization;
using log4net;
using OBVEVO.Data;
using OBVEVO.Data.BO;

namespace GARTARO.Data.CS.PersonalItem
{
    public class PersonalItemAdapter : BaseAdapter
    {
        #region fields

        private readonly PersonalItemDS personalItemDS;
        protected ILog _log = LogManager.GetLogger(typeof(PersonalItemAdapter));
        /// <summary>
        /// Holds the dictionary most recently parsed from JSON by _eData.
        /// </summary>
        private Dictionary<string, object> eData;
        /// <summary>
        /// One serializer shared by all parsing and serialization in this adapter.
        /// </summary>
        private readonly JavaScriptSerializer ser = new JavaScriptSerializer();
        private Guid manProcId2;

        #endregion

        #region private properties

        /// <summary>
        /// Reads the first row of whichever dataset is current, so after a constructor swaps
        /// datasets it points at the new one.
        /// </summary>
        private PersonalItemDS.PersonalItemRow _personalItemRow
        {
            get { return personalItemDS.PersonalItem[0]; }
        }

        #endregion

        #region constructors

        /// <summary>
        /// Builds a new dataset with one row from PersonalItemBO.NewPersonalItemRow, clears its
        /// author and parses its json.
        /// </summary>
        public PersonalItemAdapter()
        {
            personalItemDS = new PersonalItemDS();
            personalItemDS.PersonalItem.AddPersonalItemRow(PersonalItemBO.NewPersonalItemRow(personalItemDS, manProcId2));
            _personalItemRow.SetauthorNull();
            _eData(_personalItemRow.json);
        }
        #endregion

        public PersonalItemAdapter(Guid personalItemId) : this()
        {
            // Replaces the blank dataset built by this() with the stored one; the readonly field
            // can still be reassigned because this runs inside a constructor.
            this.personalItemDS = PersonalItemBO.GetById(personalItemId);
            _eData(_personalItemRow.json);
        }

        /// <summary>
        /// Starts from the blank row, stamps the manproc id and any given JSON on it, then looks up
        /// a stored item by that manproc id.
        /// </summary>
        public PersonalItemAdapter(Guid manProcId, Guid personalItemId, string jsonString = "") : this()
        {
            manProcId2 = manProcId;
            _eData(_personalItemRow.json);
            _personalItemRow.manproc_id = manProcId;
            if (jsonString != "")
            {
                _personalItemRow.json = jsonString;
                _eData(jsonString);
            }
            var r1 = PersonalItemBO.GetByManProcId(manProcId);
            // A stored item wins: its dataset replaces the blank one, so the manproc id and
            // jsonString set above are dropped; otherwise the blank row keeps them.
            if (r1.PersonalItem.Count != 0)
            {
                personalItemDS = r1;
                _eData(_personalItemRow.json);
            }

        }

        public void UpdateToDB()
        {
            // Goes through the Json getter, so a null column is saved as the serialized empty
            // model.
            personalItemDS.PersonalItem[0].json = Json;
            PersonalItemBO.Update(personalItemDS);
        }

        public void CreateToDB()
        {
            // Inserts the dataset as it is; unlike UpdateToDB it does not apply the Json default.
            PersonalItemBO.Create(personalItemDS);
        }

        public void DeleteToDB()
        {
            PersonalItemBO.Delete(personalItemDS.PersonalItem[0].item_id);
        }

        #region public methods
        #region properties

        public Guid PersonalItemID
        {
            get { return _personalItemRow.item_id; }
        }

        public Guid ManProcId
        {
            get { return _personalItemRow.manproc_id; }
            set { _personalItemRow.manproc_id = value; }
        }

        public string Json
        {
            get
            {
                // The default is computed on each read and is not stored in the row until
                // UpdateToDB runs.
                if (_personalItemRow.IsjsonNull())
                {
                    return ser.Serialize(PersonalItemEmptyModel());
                }
                return _personalItemRow.json;
            }
            set
            {
                _personalItemRow.json = value;
            }
        }

        #endregion



        public override DataTable GetTable()
        {
            return personalItemDS.PersonalItem;
        }

        #endregion

        private void _eData(string json)
        {
            // Throws InvalidCastException when the top level of the JSON is not an object.
            eData = (Dictionary<string, object>)ser.DeserializeObject(json);
        }


        /// <summary>
        /// Expects JSON shaped like {"Data":{"ListOfGroupNames":[...]}} and returns a JSON array of
        /// the "G" categories, each with Name, Order and Id. The names in the list are only
        /// counted, and that count becomes the first Order, so 3 names and 2 categories give Orders
        /// 3 and 4. Missing keys throw KeyNotFoundException.
        /// </summary>
        public string InitListGroup(string json)
        {
            Dictionary<string, object> data = (Dictionary<string, object>)ser.DeserializeObject(json);
            Dictionary<string, object> dictinary = (Dictionary<string, object>)data["Data"];
            object[] list = (object[])dictinary["ListOfGroupNames"];
            AccountDS cats = AccountCategoryBO.GetPersonalItemGroup("G");
            ArrayList groupNames = new ArrayList();
            var arrayList = new ArrayList(list);
            var j = arrayList.Count;
            foreach (AccountDS.AccountCategoryRow row in cats.AccountCategory)
            {
                groupNames.Add(new { Name = row.category_name, Order = j, Id = row.category_id });
                j++;
            }
            return ser.Serialize(groupNames);
        }

        public string AddNewGroup(string json)
        {
            Dictionary<string, object> data = (Dictionary<string, object>)ser.DeserializeObject(json);
            // Creates a category of type "G" named by the "group_name" field and returns its new
            // id as a string.
            Guid categoryId = AccountCategoryBO.Create((String)data["group_name"], "G");
            return categoryId.ToString();
        }

        /// <summary>
        /// Returns the default document: every asset list is empty, and Category holds eight
        /// entries numbered 0 to 7. JavaScriptSerializer writes the property names of the anonymous
        /// types as JSON keys.
        /// </summary>
        public object PersonalItemEmptyModel()
        {
            ArrayList accounts = new ArrayList();
            accounts.Add(new { Name = "Недвижимое имущество", Cat = 0 });
            accounts.Add(new { Name = "Движимое имущество", Cat = 1 });
            accounts.Add(new { Name = "Денежные средства", Cat = 2 });
            accounts.Add(new { Name = "Акции и иное участие в коммерческих организациях", Cat = 3 });
            accounts.Add(new { Name = "Иные ценные бумаги", Cat = 4 });
            accounts.Add(new { Name = "Ценное имущество", Cat = 5 });
            accounts.Add(new { Name = "Дебиторская задолженность", Cat = 6 });
            accounts.Add(new
            {
                Name = "Исключительные права на результаты интеллектуальной деятельности и приравненные к ним средства индивидуализации",
                Cat = 7
            });
            return new
            {
                JsonParams = new
                {
                    Graph = new ArrayList(),
                    RealEstate = new
                    {
                        LandPlots = new ArrayList(),
                        Houses = new ArrayList(),
                        Apartments = new ArrayList(),
                        Garages = new ArrayList(),
                        OtherRealEstate = new ArrayList(),
                    },
                    MovAssets = new
                    {
                        Cars = new ArrayList(),
                        Trucks = new ArrayList(),
                        Motorcycles = new ArrayList(),
                        AgriculturalMachinery = new ArrayList(),
                        WaterTransport = new ArrayList(),
                        AirTransport = new ArrayList(),
                        OtherTypesOfTransport = new ArrayList(),
                    },
                    MeansOfMoney = new
                    {
                        Accounts = new ArrayList(),
                        VirtualCurrency = new ArrayList(),
                    },
                    ShareOfCommercial = new ArrayList(),
                    SecurityOfShare = new ArrayList(),
                    Valuables = new
                    {
                        Jewelry = new ArrayList(),
                        ArtObjects = new ArrayList(),
                        Collections = new ArrayList(),
                        OtherValuables = new ArrayList(),
                    },
                    AccountsReceivable = new ArrayList(),
                    Exclusive_rights = new ArrayList(),
                    Others = new ArrayList(),
                    Category = accounts
                }
            };
        }
    }
}
