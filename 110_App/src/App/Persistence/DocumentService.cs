/*
 * Keeps one Структура row in a StructureDataSet, either created with defaults or loaded through
 * DataSetRepository, and exposes it as the data table. The row's settings JSON is parsed into
 * параметрыМодуля whenever the row changes. Payload returns the stored settings, or a freshly
 * serialized default form model when the settings blob is marked changed. SaveDocument writes
 * Payload into the row before updating. Two helpers read JSON from the page and query or insert
 * category records through RecordRepository.
 */
namespace App.Persistence {

using App.DocumentScanning;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;
using System;
using System.Collections;
using System.Collections.Generic;

    public class DocumentService : TableSource {
        protected log4net.ILog log;

		/// <summary>
		/// Every member reads row 0 through Структура, so the dataset must hold a row before any of
		/// them runs.
		/// </summary>
		private readonly StructureDataSet admin;
        private readonly System.Web.Script.Serialization.JavaScriptSerializer javaScriptSerializer;
        private Dictionary<string, object> параметрыМодуля;
        private Guid id_структуры;

        private StructureDataSet.СтруктураRow Структура
        {
            get { return admin.Структура[0]; }
        }

        /// <summary>
        /// Загрузка модуля.
        /// </summary>
        /// <param name="id_Struct">Идентификатор модуля.</param>
        public DocumentService(Guid id_Struct) : this() {
            admin = DataSetRepository.LoadByIdWithLogging(id_Struct);
            LoadSettings(Структура.настройки);
        }

        /// <summary>
        /// The parent id and optional settings are applied to the default row first. If the
        /// repository returns rows for id_Struct, the loaded dataset replaces the default one and
        /// its own settings are parsed. Otherwise the default row keeps the values set here.
        /// </summary>
        public DocumentService(Guid id_Struct, Guid id_Structure, string Настройки = "")
            : this() {         
            id_структуры = id_Struct;
            LoadSettings(Структура.настройки);
            Структура.id_родителя = id_Structure;
            // Only a non-empty settings string replaces the defaults. The empty default argument
            // keeps them.
            if (Настройки != string.Empty) {
                Структура.настройки = Настройки; 
                LoadSettings(Настройки);
            }

            StructureDataSet structureCopy = DataSetRepository.LoadById(id_Struct);
            if (structureCopy.Структура.Count != 0) {
                admin                           = structureCopy;
                LoadSettings(Структура.настройки);
            }
        }

        public void SaveDocument() {
            // Reading Payload may regenerate the settings from BuildFormFieldsModel before they
            // are stored.
            admin.Структура[0].настройки = Payload;
            DataSetRepository.UpdateChanges(admin, null);
        }

        public void Refresh()
        {
            DataSetRepository.InsertChanges(admin, null);
        }

        public void DeleteDocument()
        {
            DataSetRepository.DeleteById(admin.Структура[0].id_структуры);
        }
        /// <summary>
        /// The serializer and the row must exist, in that order, before LoadSettings and Структура
        /// are used. The new row is filled with defaults, and its settings are parsed.
        /// </summary>
        public DocumentService() {
			log = log4net.LogManager.GetLogger(typeof(DocumentService));

            javaScriptSerializer = new System.Web.Script.Serialization.JavaScriptSerializer();
            admin = new StructureDataSet();
            admin.Структура.AddСтруктураRow(DataSetRepository.CopyWithNewIds(admin, id_структуры));
            Структура.ЗаполнитьПоУмолчанию();
            LoadSettings(Структура.настройки);
        }

        public Guid DocumentId {
            get { return Структура.id_структуры; }
        }        
        public Guid OwnerId
        {
            get { return Структура.id_родителя; }
            set { Структура.id_родителя = value; }
        }
        /// <summary>
        /// When the row reports a changed settings blob, the getter serializes a new default model
        /// instead of returning the stored string. The setter stores the raw string without
        /// re-parsing параметрыМодуля.
        /// </summary>
        public string Payload
        {
            get {
                if (Структура.ИзмененаБлобаНастроек())
                    return javaScriptSerializer.Serialize(BuildFormFieldsModel());
                return Структура.настройки; 
            }
            set { Структура.настройки = value; }
        }

        /// <summary>
        /// Получение таблицы данных.
        /// </summary>
        public override System.Data.DataTable BuildTable() {
            return admin.Структура;
        }

        private void LoadSettings(string Настройки) {
            // The cast assumes the settings are a JSON object. JavaScriptSerializer returns such
            // objects as Dictionary<string, object>, and an array or scalar would fail the cast.
            параметрыМодуля = (Dictionary<string, object>)javaScriptSerializer.DeserializeObject(Настройки);
        }

        /// <summary>
        /// Загрузка вариантов выбора категории участия
        /// </summary>
        public string BuildSelectItems(string ЗаписьОЗащитниках) {
            // Expects a JSON object with ЗаписКнигиРегистраций containing an энумерация array.
            // Only the array's length is used.
            var списокКатегорийСведений = (object[])((Dictionary<string, object>)((Dictionary<string, object>)javaScriptSerializer.DeserializeObject(ЗаписьОЗащитниках))["ЗаписКнигиРегистраций"])["энумерация"];
            var Типы_категорий = RecordRepository.LoadByAltKey(StringTable.CategoryListKey());
            var ДанныеДляОтправки = new System.Collections.ArrayList();

            // Group indices continue after the existing entries. For example, 3 entries and 2
            // groups give the groups indices 3 and 4.
            var length = new System.Collections.ArrayList(списокКатегорийСведений).Count;
            foreach (AccountDataSet.GroupRow тип_категории in Типы_категорий.Groups) {
                ДанныеДляОтправки.Add(new Triple<string, int, Guid>(тип_категории.GroupName, length, тип_категории.GroupId));
                length++;
            }
            return javaScriptSerializer.Serialize(ДанныеДляОтправки);
        }

        public string CountDocuments(string КонтрагентОбъект) {
            // Reads the ЭлементСписка string, inserts it as a record under the category list key,
            // and returns the repository's result as text.
            string ВыбранныйЭлемент = (string)(((Dictionary<string, object>)javaScriptSerializer.DeserializeObject(КонтрагентОбъект))["ЭлементСписка"]);
            return RecordRepository.InsertRecord(ВыбранныйЭлемент, StringTable.CategoryListKey()).ToString();
        }

        /// <summary>
        /// Builds the default form model: 11 slots, each an empty list or a group of empty lists.
        /// The last slot holds eight name/index pairs numbered 0 to 7.
        /// </summary>
        public object BuildFormFieldsModel() {
            var array = new System.Collections.ArrayList();
            array.Add(new Pair<string, int>("Непредоставление_государственными_органами_всех_ответов", 0));
            array.Add(new Pair<string, int>("Отсутствие_средств_для_продолжения_процедуры_банкротства", 1));
            array.Add(new Pair<string, int>("Необходимость_проведения_мероприятий_по_розыску_имущества", 2));
            array.Add(new Pair<string, int>("Необходимость_оценки_имущества_должника", 3));
            array.Add(new Pair<string, int>("Необходимость_рассмотрения_дела_о_разделе_совместно_нажитого_имущества_супругов", 4));
            array.Add(new Pair<string, int>("Необходимость_завершения_мероприятий_по_реализации_выявленного_имущества_должника", 5));
            array.Add(new Pair<string, int>("Невозможность_проведения_анализа_сделок_должника_на_момент_направления_запроса_о_выдаче_копий_документов", 6));
            array.Add(new Pair<string, int>("Наличие_оснований_для_оспаривания_сделок_должника", 7));
            return new Box<Undecuple<ArrayList,
                                     Quintuple2<ArrayList, ArrayList, ArrayList, ArrayList, ArrayList>,
                                     Septuple<ArrayList, ArrayList, ArrayList, ArrayList, ArrayList, ArrayList, ArrayList>,
                                     Pair2<ArrayList, ArrayList>,
                                     ArrayList,
                                     ArrayList,
                                     Quadruple<ArrayList, ArrayList, ArrayList, ArrayList>,
                                     ArrayList,
                                     ArrayList,
                                     ArrayList,
                                     ArrayList>>(
                new Undecuple<ArrayList,
                              Quintuple2<ArrayList, ArrayList, ArrayList, ArrayList, ArrayList>,
                              Septuple<ArrayList, ArrayList, ArrayList, ArrayList, ArrayList, ArrayList, ArrayList>,
                              Pair2<ArrayList, ArrayList>,
                              ArrayList,
                              ArrayList,
                              Quadruple<ArrayList, ArrayList, ArrayList, ArrayList>,
                              ArrayList,
                              ArrayList,
                              ArrayList,
                              ArrayList>(
                    new ArrayList(),
                    new Quintuple2<ArrayList, ArrayList, ArrayList, ArrayList, ArrayList>(
                        new ArrayList(), new ArrayList(), new ArrayList(), new ArrayList(), new ArrayList()),
                    new Septuple<ArrayList, ArrayList, ArrayList, ArrayList, ArrayList, ArrayList, ArrayList>(
                        new ArrayList(), new ArrayList(), new ArrayList(), new ArrayList(), new ArrayList(), new ArrayList(), new ArrayList()),
                    new Pair2<ArrayList, ArrayList>(new ArrayList(), new ArrayList()),
                    new ArrayList(),
                    new ArrayList(),
                    new Quadruple<ArrayList, ArrayList, ArrayList, ArrayList>(
                        new ArrayList(), new ArrayList(), new ArrayList(), new ArrayList()),
                    new ArrayList(),
                    new ArrayList(),
                    new ArrayList(),
                    array));
        }

    }
}
