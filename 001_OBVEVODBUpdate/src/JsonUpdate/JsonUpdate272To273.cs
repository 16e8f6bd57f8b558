/*
 * Migrates stored JSON to a new layout in two passes over one open connection. In the first pass,
 * for each Assembly row a fresh dictionary is parsed from the JSON template. It is filled from the
 * row's columns, from the XML agenda held in its json column and from its AssemblyRepresentative
 * rows, then serialized back into Assembly.json. In the second pass, all Manager rows are read
 * into memory, their two address JSON columns get their legacy English keys renamed to Russian
 * ones plus a composed full address, and the rows are written back inside one transaction. Nested
 * values are built as anonymous objects, which JavaScriptSerializer writes out by property name,
 * so those property names are the JSON keys.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Text.RegularExpressions;
using System.Web.Script.Serialization;

using log4net;
using OBVEVO.Common;
using OBVEVO.Common.CS.DataMap;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Data.CreditorRegistryDSTableAdapters;
using OBVEVO.Domain;
using OBVEVO.Data.CS;
using System.Xml;
using log4net.Config;
using System.IO;
using System.Globalization;

namespace OBVEVO.DBUpdate.JsonUpdate
{
    /// <summary>
    /// Work starts in Update; the only state shared by the methods is the logger and the serializer
    /// below.
    /// </summary>
    public class JsonUpdate272To273 : AbstractTask
    {
        #region Структура JSON

        /// <summary>
        /// Template for one assembly document, parsed anew for every row. Keys that the Update*
        /// methods never overwrite, such as the results publication fields and the whole
        /// уведомления block, keep these template values. вопросы keeps its empty lists when a row
        /// has no agenda or its agenda fails to load as XML.
        /// </summary>
        private const String JSON =
@"{
    ""idСобрания"": ""00000000-0000-0000-0000-000000000000"",
    ""статусСобрания"": {
        ""собраниеНеНазначено"": false,
        ""собраниеНазначено"": true,
        ""уведомлениеОтправлено"": false,
        ""собраниеНеСостоялось"": false,
        ""собраниеПроведено"": false
    },
    ""датаСобрания"": ""2016/03/28 10:00"",
    ""адресСобрания"": {
        ""индекс"": """",
        ""субъект"": {
            ""id"": """",
            ""text"": """"
        },
        ""район"": {
            ""id"": """",
            ""text"": """"
        },
        ""город"": {
            ""id"": """",
            ""text"": """"
        },
        ""улица"": {
            ""id"": """",
            ""text"": """"
        },
        ""дом"": """",
        ""корпус"": """",
        ""квартира"": """",
        ""полныйАдрес"": """"
    },
    ""адресОзнакомленияСМатериалами"": {
        ""индекс"": """",
        ""субъект"": {
            ""id"": """",
            ""text"": """"
        },
        ""район"": {
            ""id"": """",
            ""text"": """"
        },
        ""город"": {
            ""id"": """",
            ""text"": """"
        },
        ""улица"": {
            ""id"": """",
            ""text"": """"
        },
        ""дом"": """",
        ""корпус"": """",
        ""квартира"": """",
        ""полныйАдрес"": """"
    },
    ""началоОзнакомленияСМатериалами"": ""2016/03/21 10:00"",
    ""окончаниеОзнакомленияСМатериалами"": ""2016/03/21 11:00"",
    ""началоРегистрации"": ""2016/03/28 09:00"",
    ""окончаниеРегистрации"": ""2016/03/28 10:00"",
    ""датаПубликацииЕФРСБ"": null,
    ""номерСообщенияЕФРСБ"": null,
    ""датаПубликацииРезультатовЕФРСБ"": null,
    ""номерСообщенияОРезультатахЕФРСБ"": null,
    ""вопросы"": {
        ""основныеВопросы"": [],
        ""дополнительныеВопросы"": [],
        ""заявки"": []
    },
    ""участники"": {
        ""кредиторы"": [],
        ""представители"": [],
        ""СРО"": {
            ""id"": """",
            ""наименованиеУчастника"": """",
            ""адрес"": {
                ""индекс"": """",
                ""субъект"": {
                    ""id"": """",
                    ""text"": """"
                },
                ""район"": {
                    ""id"": """",
                    ""text"": """"
                },
                ""город"": {
                    ""id"": """",
                    ""text"": """"
                },
                ""улица"": {
                    ""id"": """",
                    ""text"": """"
                },
                ""дом"": """",
                ""корпус"": """",
                ""квартира"": """",
                ""полныйАдрес"": """"
            },
            ""статус"": """",
            ""ФИОПредставителя"": """",
            ""зарегистрирован"": false,
            ""правоГолоса"": false,
            ""реквизитыДокумента"": """",
            ""паспортныеДанные"": {
                ""серия"": null,
                ""номер"": null,
                ""выдан"": null
            },
            ""требованияСумма"": {
            ""залоговаяСумма"": null,
                ""неЗалоговаяСумма"": null
            },
            ""физЛицо"": false
        },
        ""иные"": []
    },
    ""уведомления"": {
        ""кредиторы"": [],
        ""представители"": [],
        ""СРО"": {
            ""id"": null,
            ""выбран"": false,
            ""наименованиеУчастника"": null,
            ""адрес"": {
                ""индекс"": """",
                ""субъект"": {
                    ""id"": """",
                    ""text"": """"
                },
                ""район"": {
                    ""id"": """",
                    ""text"": """"
                },
                ""город"": {
                    ""id"": """",
                    ""text"": """"
                },
                ""улица"": {
                    ""id"": """",
                    ""text"": """"
                },
                ""дом"": """",
                ""корпус"": """",
                ""квартира"": """",
                ""полныйАдрес"": """"
            },
            ""паспортныеДанные"": {
                ""серия"": null,
                ""номер"": null,
                ""выдан"": null
            }
        },
        ""иные"": []
    }
}";

        #endregion

        #region Типы бюллетеней

        /// <summary>
        /// Legacy bulletin codes as stored in the agenda XML's bulletin_type element;
        /// GetValueByCode turns a code such as "Bulletin8" into a member here. The code Bulletin7
        /// belongs to BulletinBuilder, and BulletinUser has the value 6.
        /// </summary>
        enum DebtBulletinType
        {
            [CodeAndDescription("Bulletin1", "Бюллетень №1 (простой)")]
            Bulletin1 = 1,
            [CodeAndDescription("Bulletin2", "Бюллетень №2 (с вариантами решений)")]
            Bulletin2 = 2,
            [CodeAndDescription("Bulletin3", "Бюллетень по определению количественного состава комитета кредиторов")]
            Bulletin3 = 3,
            [CodeAndDescription("Bulletin4", "Бюллетень об избрании членов комитета кредиторов")]
            Bulletin4 = 4,
            [CodeAndDescription("Bulletin5", "Бюллетень о списании дебиторской задолженности должника")]
            Bulletin5 = 5,
            [CodeAndDescription("Bulletin7", "Бюллетень №1 (простой)")]
            BulletinBuilder = 7,
            [CodeAndDescription("Bulletin8", "Бюллетень по дополнительным вопросам")]
            Bulletin8 = 8,
            [CodeAndDescription("Bulletin9", "Бюллетень по включению дополнительного вопроса")]
            Bulletin9 = 9,
            [CodeAndDescription("BulletinUser", "Пользовательская бюллетень")]
            BulletinUser = 6
        }

        /// <summary>
        /// Bulletin codes written to типБюллетеня in the new JSON; ConvertToVotingItem maps each
        /// DebtBulletinType onto one of these.
        /// </summary>
        enum VoteType
        {
            [CodeAndDescription("бюллетень1Простой", "Бюллетень №1 (простой)")]
            бюллетень1Простой,
            [CodeAndDescription("бюллетень2СВариантамиРешений", "Бюллетень №2 (с вариантами решений)")]
            бюллетень2СВариантамиРешений,
            [CodeAndDescription("бюллетеньПоОпределениюКоличСоставаКомитетаКредиторов", "Бюллетень по определению количественного состава комитета кредиторов")]
            бюллетеньПоОпределениюКоличСоставаКомитетаКредиторов,
            [CodeAndDescription("бюллетеньОбИзбранииЧленовКомитетаКредиторов", "Бюллетень об избрании членов комитета кредиторов")]
            бюллетеньОбИзбранииЧленовКомитетаКредиторов,
            [CodeAndDescription("бюллетеньОСписанииДебиторскойЗадолженности", "Бюллетень о списании дебиторской задолженности должника")]
            бюллетеньОСписанииДебиторскойЗадолженности,
            [CodeAndDescription("бюллетень1ПростойЗастройщик", "Бюллетень №1 (простой)")]
            бюллетень1ПростойЗастройщик,
            [CodeAndDescription("бюллетеньПоДопВопросам", "Бюллетень по дополнительным вопросам")]
            бюллетеньПоДопВопросам,
            [CodeAndDescription("бюллетеньПоВключениюДопВопроса", "Бюллетень по включению дополнительного вопроса")]
            бюллетеньПоВключениюДопВопроса,
            [CodeAndDescription("пользовательскийБюллетень", "Пользовательский бюллетень")]
            пользовательскийБюллетень
        }

        /// <summary>
        /// Names the three вопросы lists; GetXmlValue(string) returns the member name from
        /// Enum.GetName, and UpdateAssemblyAgenda compares against that same name.
        /// </summary>
        enum VotingItem
        {
            основной,
            дополнительный,
            заявка
        }
        #endregion

        #region Участники собрания

        /// <summary>
        /// Carries the two claim totals into ConvertRepresentative; left null, they serialize as
        /// JSON null, as for delegates and the SRO, who never get sums.
        /// </summary>
        class AssemblyRepresentativeDTO
        {
            public decimal? secured = null;
            public decimal? notsecured = null;
        }

        /// <summary>
        /// Target participant statuses. Code and description are the same text, so a code from
        /// ConvertStatus can be compared with GetDescription, as
        /// UpdateCreditorsAssemblyRepresentative does.
        /// </summary>
        enum RepresentativeType
        {
            [CodeAndDescription ("Конкурсный кредитор", "Конкурсный кредитор")]
            КонкурсныйКредитор = 1,
            [CodeAndDescription("Уполномоченный орган", "Уполномоченный орган")]
            УполномоченныйОрган = 2,
            [CodeAndDescription("Представитель собственника имущества должника – унитарного предприятия", "Представитель собственника имущества должника – унитарного предприятия")]
            ПредставительУнитарногоПредприятия = 3,
            [CodeAndDescription("Представитель учредителей (участников) должника", "Представитель учредителей (участников) должника")]
            ПредставительУчредителей = 4,
            [CodeAndDescription("Представитель работников должника", "Представитель работников должника")]
            ПредставительРаботников = 5,
            [CodeAndDescription("Участник строительства", "Участник строительства")]
            УчастникСтроительства = 6,
            [CodeAndDescription("СРО", "СРО")]
            СРО = 7,
            [CodeAndDescription("Орган по контролю (надзору)", "Орган по контролю (надзору)")]
            ОрганПоКонтролю = 8,
            [CodeAndDescription("Иной", "Иной")]
            Иной = 9
        }

        #endregion
        public JsonUpdate272To273 ()
        {

        }

        readonly ILog log = LogManager.GetLogger (typeof (JsonUpdate272To273));
        /// <summary>
        /// One serializer serves every parse and write in both passes; DeserializeObject yields
        /// Dictionary&lt;string, object&gt; for JSON objects, which the casts in
        /// CreateFullAddressAddress depend on.
        /// </summary>
        readonly JavaScriptSerializer serializer = new JavaScriptSerializer();

        /// <summary>
        /// Runs the assembly pass, then the manager pass. The assembly pass has no transaction, so
        /// assemblies written before an exception stay written.
        /// </summary>
        public void Update (IDbConnection connection)
        {
            log.InfoFormat ("Start update json verson {0}", "2.72 -- 2.73.1");

            #region Собрания

            //Updating Agenda JSon
            {
                // The Assembly reader stays open while each row's own queries and its UPDATE run
                // on the same connection.
                using (var cmd = connection.CreateCommand()) {
                    cmd.CommandText = "SELECT * FROM Assembly";

                    using (var rdrAssembly = cmd.ExecuteReader()) {
                        while (rdrAssembly.Read()) {
                            object json = JSON;
                            // A fresh parse per row gives each assembly its own mutable
                            // dictionary, so nothing set for one row carries to the next.
                            var data = (IDictionary<string, object>)serializer.DeserializeObject(json.ToString());

                            UpdateAssemblyJson (data, rdrAssembly, connection);
                            // The raw json column is passed with DBNull included, which
                            // UpdateAssemblyAgenda treats as having no agenda.
                            UpdateAssemblyAgenda (data, rdrAssembly["json"]);
                            
                            // Участники собрания

                            UpdateAssemblyRepresentative (data, rdrAssembly, connection);

                            // The serialized document replaces the json column that held the
                            // agenda XML, so the agenda has to be read before this write.
                            UpdateAssemblyAgenda (new Guid (rdrAssembly["assembly_id"].ToString()), serializer.Serialize(data), connection);
                        }
                    }
                }
            }
            #endregion

            #region Участники процедуры

            {
                using (var cmd = connection.CreateCommand()) {
                    cmd.CommandText = "SELECT corresp_address_json, sro_address_json, manager_id FROM Manager";

                    var rows = new DataTable();
                    using (var read = cmd.ExecuteReader())
                        rows.Load(read);
                    using (var rdrAssembly = rows.CreateDataReader()) {

                        // A single transaction spans all manager rows, and its commit is reached
                        // only if every row converts and writes.
                        var transaction = connection.BeginTransaction();

                        while (rdrAssembly.Read()) {

                            // A NULL address column is written back as the empty object {} rather
                            // than NULL, because the empty dictionary is serialized.
                            IDictionary<string, object> corresp_json = new Dictionary<string, object>();
                            IDictionary<string, object> sro_json = new Dictionary<string, object>();

                            if (rdrAssembly["corresp_address_json"] != DBNull.Value) {
                                var corresp = rdrAssembly["corresp_address_json"].ToString();
                                corresp_json = (IDictionary<string, object>)serializer.DeserializeObject (corresp);
                                // The conversion rewrites the dictionary in place. A missing
                                // legacy key makes its indexer throw, so a row whose JSON already
                                // uses the new keys stops the whole pass.
                                ConvertAddress(corresp_json);
                            }

                            if (rdrAssembly["sro_address_json"] != DBNull.Value) {
                                var sro = rdrAssembly["sro_address_json"].ToString();
                                sro_json = (IDictionary<string, object>)serializer.DeserializeObject (sro);
                                ConvertAddress (sro_json);
                            }
                            
                            // The row is written in the transaction begun above, the rows
                            // having been read in full first.
                            Update(transaction, connection, new Guid(rdrAssembly["manager_id"].ToString()), corresp_json, sro_json);
                        }

                        // Reached only when every manager row has converted and written without
                        // throwing.
                        transaction.Commit ();
                    }
                }
            }

            #endregion
        }
        #region Участники процедуры

        /// <summary>
        /// Renames the eight legacy keys to Russian ones in place, then adds полныйАдрес built from
        /// the renamed values. No new key may exist beforehand, since Dictionary.Add throws on a
        /// duplicate. полныйАдрес must come last because CreateFullAddressAddress reads the new
        /// keys.
        /// </summary>
        private void ConvertAddress (IDictionary<string, object> data)
        {
            ConvertAddressObject (data, "PostIndex", "индекс");
            ConvertAddressObject (data, "Subject", "субъект", true);
            ConvertAddressObject (data, "Area", "район", true);
            ConvertAddressObject (data, "City", "город", true);
            ConvertAddressObject (data, "Street", "улица", true);
            ConvertAddressObject (data, "House", "дом");
            ConvertAddressObject (data, "Building", "корпус");
            ConvertAddressObject (data, "Office", "квартира");

            data.Add ("полныйАдрес", CreateFullAddressAddress (data));
        }

        /// <summary>
        /// Joins the parts present into one comma-separated string. The index, house, building and
        /// flat are skipped only when null; the subject, area, city and street are skipped when
        /// their text is null or empty. Example: индекс "101000", субъект text "Region", улица text
        /// "Main", дом "1", the rest null or empty-text, gives "101000, Region, Main, 1, ". An
        /// empty (non-null) index or house string is not skipped and adds its own ", ".
        /// </summary>
        private string CreateFullAddressAddress (IDictionary<string, object> data)
        {
            var result = string.Empty;

            if (data["индекс"] != null) {
                result += data["индекс"] + ", ";
            }

            IDictionary<string, object> localData;

            if (data["субъект"] != null) {
                // After ConvertAddressObject these values are parsed dictionaries or {id, text}
                // placeholders, so the cast holds; each must carry a text key.
                localData = (Dictionary < string,object> )data["субъект"];
                if (localData["text"] != null && !string.IsNullOrEmpty ((string)localData["text"])) {
                    result += localData["text"] + ", ";
                }
            }

            if (data["район"] != null) {
                localData = (Dictionary<string, object>)data["район"];
                if (localData["text"] != null && !string.IsNullOrEmpty((string)localData["text"])) {
                    result += localData["text"] + ", ";
                }
            }

            if (data["город"] != null) {
                localData = (Dictionary<string, object>)data["город"];
                if (localData["text"] != null && !string.IsNullOrEmpty((string)localData["text"])) {
                    result += localData["text"] + ", ";
                }
            }

            if (data["улица"] != null) {
                localData = (Dictionary<string, object>)data["улица"];
                if (localData["text"] != null && !string.IsNullOrEmpty((string)localData["text"])) {
                    result += localData["text"] + ", ";
                }
            }

            if (data["дом"] != null) {
                result += data["дом"] + ", ";
            }

            if (data["корпус"] != null) {
                result += data["корпус"] + ", ";
            }

            if (data["квартира"] != null) {
                result += data["квартира"] + ", ";
            }

            // Trim drops the trailing space, then Substring cuts the last comma: "101000, Region,
            // Main, 1, " becomes "101000, Region, Main, 1". An address with no parts stays empty,
            // which the length check guards.
            result = result.Trim ();
            if (result.Length > 0) {
                result = result.Substring (0, result.Length - 1);
            }
            
            return result;
        }

        /// <summary>
        /// Moves the value under oldKey to newKey, keeping null and strings as they are. Any other
        /// value is cast to IDictionary and throws if it is not one. oldKey must exist, or the
        /// indexer throws KeyNotFoundException.
        /// </summary>
        private void ConvertAddressObject (IDictionary<string, object> data, string oldKey, string newKey)
        {
            var temp = data[oldKey];

            if (temp is string || temp == null) {
                data.Add (newKey, temp);
            } else {
                data.Add (newKey, (IDictionary<string, object>)temp);
            }

            data.Remove (oldKey);
        }

        /// <summary>
        /// Like the three-argument form, but with isDict true a string or null is replaced by an
        /// empty {id, text} pair, so the subject, area, city and street all end up as objects. A
        /// plain-text old value is dropped. All four callers pass true.
        /// </summary>
        private void ConvertAddressObject(IDictionary<string, object> data, string oldKey, string newKey, bool isDict)
        {
            var temp = data[oldKey];

            if (temp is string || temp == null) {
                if (isDict == false) {
                    data.Add (newKey, temp);
                } else {
                    var temp2 = new Dictionary<string, object>();
                    temp2.Add ("id", string.Empty);
                    temp2.Add ("text", string.Empty);
                    data.Add(newKey, temp2);
                }

            } else {
                data.Add (newKey, (IDictionary<string, object>)temp);
            }
            data.Remove (oldKey);
        }

        /// <summary>
        /// Writes both converted address documents for one manager. The command must carry the
        /// pending transaction, since SqlClient rejects a command without it while a local
        /// transaction is open.
        /// </summary>
        private void Update (IDbTransaction transaction, IDbConnection connection, Guid managerId, IDictionary<string, object> corresp_address, IDictionary<string, object> sro_address)
        {
            var sql = "UPDATE Manager SET corresp_address_json = @corresp_address_json, sro_address_json = @sro_address_json WHERE manager_id = @manager_id";

            using (var cmd = connection.CreateCommand()) {
                cmd.CommandText = sql;
                cmd.Transaction = transaction;
                cmd.AddWithValue("corresp_address_json", serializer.Serialize(corresp_address));
                cmd.AddWithValue("sro_address_json", serializer.Serialize(sro_address));
                cmd.AddWithValue("manager_id", managerId);

                // The UPDATE returns no rows; the result of ExecuteScalar is not used.
                cmd.ExecuteScalar ();
            }
        }

        #endregion

        #region Собрания

        /// <summary>
        /// Turns the agenda XML from the old json column into the three question lists. An empty
        /// column, or text that does not load as XML, leaves the template's empty lists in place.
        /// The root must be an agenda element, and each child element describes one item.
        /// </summary>
        private void UpdateAssemblyAgenda (IDictionary<string, object> data, object json)
        {
            var jsonAgenda = json != DBNull.Value ? json.ToString () : string.Empty;

            IList<object> secured = new List<object>();
            IList<object> accessory = new List<object>();
            IList<object> basic = new List<object>();

            if (jsonAgenda != string.Empty) {
                var doc = new XmlDocument ();

                try {
                    doc.LoadXml (jsonAgenda);
                } catch {
                    return;
                }

                foreach (XmlNode node in doc["agenda"].ChildNodes) {
                    var inagendaNode = node["inagenda"];
                    // bulletinType already holds a VoteType code, which is why it is compared with
                    // VoteType codes below.
                    var bulletinType = ConvertToVotingItem(GetXmlValue(node, "bulletin_type"));

                    // An item is taken when its inagenda element reads true, or when it is an
                    // additional-question or inclusion bulletin; bool.Parse throws on text other
                    // than true or false.
                    if ((inagendaNode != null && bool.Parse(inagendaNode.InnerText))
                        || bulletinType == CodeAndDescriptionAttribute.GetCode(VoteType.бюллетеньПоВключениюДопВопроса)
                        || bulletinType == CodeAndDescriptionAttribute.GetCode(VoteType.бюллетеньПоДопВопросам)) {
                        var ispresentpercent = GetXmlValue(node, "ispresentpercent");

                        // The two additional-question bulletins are written as the simple
                        // bulletin, and every other code passes through; for example, Bulletin8
                        // converts to бюллетеньПоДопВопросам, then becomes бюллетень1Простой here.
                        // An ispresentpercent of false selects counting from all registered
                        // creditors, while true, empty or a missing element selects counting from
                        // those present.
                        var question = new {
                            вопрос = GetXmlValue(node, "agenda_item_title"),
                            типБюллетеня = (bulletinType != CodeAndDescriptionAttribute.GetCode(VoteType.бюллетеньПоВключениюДопВопроса)
                             && bulletinType != CodeAndDescriptionAttribute.GetCode(VoteType.бюллетеньПоДопВопросам)
                                    ? bulletinType
                                    : CodeAndDescriptionAttribute.GetCode(VoteType.бюллетень1Простой)
                             ),
                            // Статус голосования
                            статусГолосования = "Ожидание",
                            порядокПодсчетаГолосов = !string.IsNullOrEmpty(ispresentpercent) && !bool.Parse(ispresentpercent)
                                    ? "От общего числа кредиторов, включенных в реестр кредиторов"
                                    : "От числа присутствующих на собрании",
                            голосованиеЗавершено = false,
                            решение = GetXmlValue(node, "agenda_item_result"),
                            вариантыРешений = new object[0],
                            включенВПовестку = true,
                            результатыГолосования = new object[0],
                            примечание = ""
                        };

                        // The list is chosen from the raw old code, not the converted one:
                        // Bulletin9 goes to заявки, Bulletin8 to дополнительныеВопросы, and
                        // anything else to основныеВопросы. Example: Bulletin2 yields основной, so
                        // the question joins basic.
                        var voting = GetXmlValue(GetXmlValue(node, "bulletin_type"));
                        if (voting == Enum.GetName(typeof(VotingItem), VotingItem.основной))
                            basic.Add(question);
                        else if (voting == Enum.GetName(typeof(VotingItem), VotingItem.дополнительный))
                            accessory.Add(question);
                        else if (voting == Enum.GetName(typeof(VotingItem), VotingItem.заявка))
                            secured.Add(question);
                    }
                }

                // Replaces the template's dictionary with an anonymous object; within each list,
                // questions keep the order of their XML elements.
                data["вопросы"] = new {
                    основныеВопросы = basic,
                    дополнительныеВопросы = accessory,
                    заявки = secured
                };
            }
        }

        /// <summary>
        /// A missing element reads as an empty string, which both code mappers turn into their
        /// default.
        /// </summary>
        private string GetXmlValue (XmlNode parent, string element)
        {
            var node = parent[element];
            return node != null ? node.InnerText : string.Empty;
        }

        /// <summary>
        /// Maps a legacy bulletin code to a VotingItem name; only Bulletin8 and Bulletin9 leave the
        /// основной bucket, and an empty code stays there too.
        /// </summary>
        private string GetXmlValue (string value)
        {
            if (value != string.Empty) {
                switch ((DebtBulletinType)CodeAndDescriptionAttribute.GetValueByCode(typeof(DebtBulletinType), value))
                {
                    case DebtBulletinType.Bulletin9 :
                        return Enum.GetName(typeof(VotingItem), VotingItem.заявка);
                    case DebtBulletinType.Bulletin8 :
                        return Enum.GetName(typeof(VotingItem), VotingItem.дополнительный);
                    default:
                        return Enum.GetName(typeof(VotingItem), VotingItem.основной);
                }
            } else {
                return Enum.GetName (typeof (VotingItem), VotingItem.основной);
            }
        }

        /// <summary>
        /// Maps an old DebtBulletinType code to the new VoteType code. Bulletin1 and any other
        /// unlisted value fall to the simple bulletin, and so does an empty string.
        /// </summary>
        private string ConvertToVotingItem(string value)
        {
            if (value != string.Empty) {
                switch ((DebtBulletinType)CodeAndDescriptionAttribute.GetValueByCode(typeof(DebtBulletinType), value)) {
                    case DebtBulletinType.Bulletin2:
                        return CodeAndDescriptionAttribute.GetCode(VoteType.бюллетень2СВариантамиРешений);
                    case DebtBulletinType.Bulletin3:
                        return CodeAndDescriptionAttribute.GetCode(VoteType.бюллетеньПоОпределениюКоличСоставаКомитетаКредиторов);
                    case DebtBulletinType.Bulletin4:
                        return CodeAndDescriptionAttribute.GetCode(VoteType.бюллетеньОбИзбранииЧленовКомитетаКредиторов);
                    case DebtBulletinType.Bulletin5:
                        return CodeAndDescriptionAttribute.GetCode(VoteType.бюллетеньОСписанииДебиторскойЗадолженности);
                    case DebtBulletinType.Bulletin8:
                        return CodeAndDescriptionAttribute.GetCode(VoteType.бюллетеньПоДопВопросам);
                    case DebtBulletinType.Bulletin9:
                        return CodeAndDescriptionAttribute.GetCode(VoteType.бюллетеньПоВключениюДопВопроса);
                    case DebtBulletinType.BulletinUser:
                        return CodeAndDescriptionAttribute.GetCode(VoteType.пользовательскийБюллетень);
                    case DebtBulletinType.BulletinBuilder:
                        return CodeAndDescriptionAttribute.GetCode(VoteType.бюллетень1ПростойЗастройщик);
                    default:
                        return CodeAndDescriptionAttribute.GetCode(VoteType.бюллетень1Простой);
                }
            } else {
                return CodeAndDescriptionAttribute.GetCode(VoteType.бюллетень1Простой);
            }
        }
        
        /// <summary>
        /// Fills the scalar assembly fields from one Assembly row. assembly_date goes straight
        /// through Convert.ToDateTime and so must not be NULL, while the other dates pass through
        /// ConvertDate, which maps NULL to JSON null.
        /// </summary>
        private void UpdateAssemblyJson (IDictionary<string, object> data, IDataRecord rdr, IDbConnection connection)
        {
            // The "f" format in the invariant culture is long date plus short time: 28 March 2016
            // 10:00 becomes "Monday, 28 March 2016 10:00", unlike the slash form in the template.
            data["датаСобрания"] = Convert.ToDateTime(rdr["assembly_date"]).ToString("f", CultureInfo.InvariantCulture);
            data["idСобрания"] = rdr["assembly_id"];
            // Every migrated assembly is marked as scheduled, with notice not sent; only the
            // not-held and held flags come from the row.
            data["статусСобрания"] = new {
                собраниеНеНазначено = false,
                собраниеНазначено = true,
                уведомлениеОтправлено = false,
                собраниеНеСостоялось = Convert.ToBoolean(rdr["incomplete"]),
                собраниеПроведено = Convert.ToBoolean(rdr["done"])
            };
            // The old free-text address has no separate parts, so ConvertAddress(string) puts the
            // whole text in улица.text and полныйАдрес.
            data["адресСобрания"] = ConvertAddress(Convert.ToString(rdr["assembly_address"]));
            data["началоОзнакомленияСМатериалами"] = ConvertDate (rdr["assembly_doc_begin"]);
            data["окончаниеОзнакомленияСМатериалами"] = ConvertDate(rdr["assembly_doc_end"]);
            data["началоРегистрации"] = ConvertDate(rdr["assembly_reg_begin"]);
            data["окончаниеРегистрации"] = ConvertDate(rdr["assembly_reg_end"]);
            data["датаПубликацииЕФРСБ"] = ConvertDate(rdr["msgInFedresursDate"]);
            data["номерСообщенияЕФРСБ"] = rdr["msgInFedresursNumber"];

            // When inspection_address is true, the assembly address object is reused for the
            // materials; otherwise the address of the procedure's manager is read from the Manager
            // table.
            var isInspection = Convert.ToBoolean(rdr["inspection_address"]);

            if (isInspection)
                data["адресОзнакомленияСМатериалами"] = data["адресСобрания"];
            else
                data["адресОзнакомленияСМатериалами"] = ConvertManagerAddress(connection, new Guid(rdr["manproc_id"].ToString())); 
        }

        /// <summary>
        /// Sorts the assembly's representative rows into participant groups by status. Creditors,
        /// authorised bodies and construction participants go to кредиторы; workers', founders' and
        /// unitary-enterprise representatives go to представители. Others and control bodies go to
        /// иные, and the SRO row fills СРО. Statuses not listed in the switch are ignored.
        /// </summary>
        private void UpdateAssemblyRepresentative (IDictionary<string, object> data, IDataRecord rdr, IDbConnection connection)
        {
            IList<object> creditors = new List<object>();
            IList<object> delegates = new List<object>();
            IList<object> others = new List<object>();

            // Stays in place if no SRO row exists; with several SRO rows, the last one read wins.
            var crmanager = CreateEmptyRepresentative ();

            using (var cmd = connection.CreateCommand()) {
                cmd.CommandText = "SELECT * FROM AssemblyRepresentative WHERE assembly_id = @assembly_id";
                cmd.AddWithValue("@assembly_id", new Guid(rdr["assembly_id"].ToString()));
                using (var rdrRepr = cmd.ExecuteReader()) {

                    var manId = new Guid(rdr["manproc_id"].ToString());

                    while (rdrRepr.Read()) {
                        // Enum.Parse accepts a member name or its numeric value as text and throws
                        // on anything else.
                        var status = (StatusRepr)Enum.Parse(typeof(StatusRepr), rdrRepr["status"].ToString());

                        switch (status)
                        {
                            case StatusRepr.КонкурсныйКредитор:
                            case StatusRepr.УполномоченныйОрган:
                            case StatusRepr.УчастникСтроительства:
                                UpdateCreditorsAssemblyRepresentative(creditors, rdrRepr, manId,
                                                                      DateTime.Parse(rdr["assembly_date"].ToString()));
                                break;
                            case StatusRepr.ПредставительРаботников:
                            case StatusRepr.ПредставительУчредителей:
                            case StatusRepr.ПредставительУнитарногоПредприятия:
                                UpdateDelegatesAssemblyRepresentative(delegates, rdrRepr);
                                break;
                            case StatusRepr.Иной:
                            case StatusRepr.ОрганПоКонтролю:
                                UpdateCreditorsAssemblyRepresentative(others, rdrRepr, manId, DateTime.Parse(rdr["assembly_date"].ToString()));
                                break;
                            case StatusRepr.СРО:
                                crmanager = UpdateSROAssemblyRepresentative (rdrRepr);
                                break;
                        }
                    }
                }
            }

            data["участники"] = new
            {
                кредиторы = creditors,
                представители = delegates,
                СРО = crmanager,
                иные = others
            };
        }

        /// <summary>
        /// Builds a delegate entry with no claim sums and физЛицо set to true; its id is the
        /// representative row's repr_id, not a contact id.
        /// </summary>
        private void UpdateDelegatesAssemblyRepresentative (IList<object> data, IDataRecord rdr)
        {
            var status = ConvertStatus (rdr["status"].ToString ());
            var defStatus = "Новый участник собрания";
            var name = (string)rdr["name"];
            // Either placeholder name means no real name was entered, so the representative name
            // stays empty and the displayed name falls back to the status text.
            var clarifiedName = name == "Участник собрания пока не известен" || name == defStatus ? string.Empty : name;
            var full_name = string.IsNullOrEmpty(clarifiedName) ? status : clarifiedName;

            if (rdr["contact_id"] != DBNull.Value) {
                var contactId = new Guid (rdr["contact_id"].ToString ());
                // When a contact is linked, the displayed name is replaced by what
                // GetFullNameContact returns, which is the contact's full name.
                full_name = GetFullNameContact (contactId);
            }
            
            bool fizLico = true;

            var ar_id = new Guid(rdr["repr_id"].ToString());

            data.Add(ConvertRepresentative(rdr, ar_id, clarifiedName, full_name, status, fizLico, new AssemblyRepresentativeDTO()));
        }

        /// <summary>
        /// Builds a creditor-type entry with its claim totals as of the assembly date. Rows without
        /// a contact, or whose contact has no qualifying claims, add nothing. Every row that gets
        /// through is then deleted from AssemblyRepresentative, added or not. Any failure, the
        /// delete included, is rethrown as a BOException.
        /// </summary>
        private void UpdateCreditorsAssemblyRepresentative(IList<object> data, IDataRecord rdr, Guid manId, DateTime assemblyDate)
        {
            try {
                var status = ConvertStatus(rdr["status"].ToString());
                var defStatus = "Новый участник собрания";
                var name = (string)rdr["name"];
                var clarifiedName = name == "Участник собрания пока не известен" || name == defStatus ? string.Empty : name;


                if (rdr["contact_id"] != DBNull.Value) {
                    var contactId = new Guid(rdr["contact_id"].ToString());
                    Console.WriteLine("Контрагент: " + contactId.ToString());
                    var contactName = GetFullNameContact(contactId);
                    var fizLico = CalculateFizLico(contactId);


                    // Part values passed to GetByCreditor and matched against each claim's _part
                    // below.
                    byte isClaim = 1;
                    byte isSecured = 2;

                    var regDs = new CreditorRegistryDS();

                    // status holds a RepresentativeType code, and its description is the same
                    // text, so this comparison matches. Construction participants are looked up in
                    // registry type 10 for both parts and in type 100 with part 0; everyone else
                    // in type 3 for both parts.
                    if (status == CodeAndDescriptionAttribute.GetDescription(RepresentativeType.УчастникСтроительства)) {
                        byte isForConstructor = 10;
                        byte isNegativeRegistry = 100;
                        CreditorRegistryBO.GetByCreditor(manId, isForConstructor, isSecured, contactId, regDs, true, null);
                        CreditorRegistryBO.GetByCreditor(manId, isForConstructor, isClaim, contactId, regDs, true, null);
                        CreditorRegistryBO.GetByCreditor(manId, isNegativeRegistry, 0, contactId, regDs, true, null);
                    } else {
                        CreditorRegistryBO.GetByCreditor(manId, 3, isSecured, contactId, regDs, true, null);
                        CreditorRegistryBO.GetByCreditor(manId, 3, isClaim, contactId, regDs, true, null);
                    }


                    if (regDs.CreditorRegistry.Count > 0) {
                        decimal? sum_sec = null;
                        decimal? sum_claim = null;
                        foreach (var reg in regDs.CreditorRegistry) {
                            // Registries with queue 100 are totalled from building_sum; all others
                            // from _sum_rest, split into secured and plain parts.
                            if (reg.queue != 100) {
                                CreditorClaimBO.GetListByRegistryID(reg.registry_id, false, regDs, true, false, assemblyDate, true);

                                // A claim counts when it has an entry date on or before the
                                // assembly date, is included, and has no exclusion date. The
                                // filter runs over every claim loaded into regDs so far, and each
                                // registry with a match reassigns the total rather than adding to
                                // it.
                                var secured = regDs.CreditorClaim.Where(cl =>
                                        !cl.Isdate_inNull() && cl.date_in <= assemblyDate &&
                                        cl._part == isSecured && cl.include && cl.Isexclude_dateNull());

                                if (secured.Any())
                                    sum_sec = secured.Sum(cl => cl._sum_rest);

                                var claim = regDs.CreditorClaim.Where(cl =>
                                        !cl.Isdate_inNull() && cl.date_in <= assemblyDate &&
                                        cl._part == isClaim && cl.include && cl.Isexclude_dateNull());

                                if (claim.Any())
                                    sum_claim = claim.Sum(cl => cl._sum_rest);

                            } else {
                                CreditorClaimBO.GetListByRegistryID(reg.registry_id, false, regDs, true, false, assemblyDate, true);
                                CreditorClaimBO.CalculateIsHistoryForBuilding(regDs, assemblyDate, true, null);
                                // Claims that take part in the history check: included ones that
                                // are either historical or not excluded.
                                var claims = regDs.CreditorClaim.Where(cl => cl.include && (cl._is_hist || cl.Isexclude_dateNull()));
                                // With no such claim the registry is not historical; otherwise it
                                // is historical only when none of them is current. Example: three
                                // claims, two historical and one not, give one non-historical
                                // claim, so _is_hist is false and the building sum is taken.
                                if (claims.Count() == 0) {
                                    reg._is_hist = false;
                                } else {
                                    reg._is_hist = claims.Count(cl => !cl._is_hist) == 0;
                                }
                                
                                if (!reg._is_hist) {


                                    var jk = regDs.CreditorClaim.Where(
                                        cl =>
                                        !cl.Isdate_inNull() && cl.date_in <= assemblyDate && cl._part == 0 && cl.include &&
                                        cl.Isexclude_dateNull());
                                    // A construction participant's building_sum goes into the
                                    // secured total, which is written as залоговаяСумма.
                                    if (jk.Any()) sum_sec = jk.Sum(cl => cl.building_sum);
                                }
                            }
                        }
                        // The entry is added only when at least one total has a value, and its id
                        // is the contact id.
                        if (sum_sec.HasValue || sum_claim.HasValue) {
                            data.Add(ConvertRepresentative(rdr, contactId, clarifiedName, contactName, status, fizLico, new AssemblyRepresentativeDTO() {
                                notsecured = sum_claim,
                                secured = sum_sec
                            }));
                        }
                    }
                }
                // Runs for every row that reaches this point, with or without a linked contact.
                AssemblyRepresentativeBO.Delete(new Guid(rdr["repr_id"].ToString()));
            } catch (Exception exc) {
                throw new BOException("Ошибка при переносе участника собрания", exc);
            }
        }
        /// <summary>
        /// Returns the contact's full name, or an empty string when the contact is not
        /// found.
        /// </summary>
        private string GetFullNameContact (Guid contactId)
        {
            try {
                var contactDs = ContactBO.GetById(contactId, null);
                if (contactDs != null && contactDs.Contact.Count > 0)
                    return contactDs.Contact[0].ContactFullName;
                return string.Empty;
            } catch (Exception e) {
                // The contact id is written to the console before the failure is rethrown with a
                // wrapped message.
                Console.WriteLine("Ошибка с контрагентом: " + contactId.ToString());
                throw new Exception("Ошибка при получении наименования контрагента", e);
            }
        }

        /// <summary>
        /// Treats a contact as a natural person when its inn has exactly 12 characters: 12 gives
        /// true, 10 gives false. No row gives false, and so does a NULL inn, since DBNull's text is
        /// empty. The query runs on DB.g_Connection, not on the connection passed to Update.
        /// </summary>
        private bool CalculateFizLico (Guid contactId)
        {
            try {
                IDbCommand sqlSelectCommand = DBUpdateFactory.CreateDbCommand("SELECT C.inn FROM Contact C WHERE C.contact_id=@contact_id", DB.g_Connection);
                sqlSelectCommand.AddParameterWithValue("@contact_id", DBCommon.DBValue(contactId), DbType.Guid);
                object objName = sqlSelectCommand.ExecuteScalar();
                if (objName != null)
                    return objName.ToString().Length == 12;
                return false;
            } catch (Exception e) {
                throw new Exception("Ошибка при получении наименования контрагента", e);
            }
        }

        /// <summary>
        /// Builds the SRO entry. Without a linked contact, a new person contact is created and
        /// saved from the row's name, address and passport, and its id becomes the entry id. With a
        /// linked contact, the stored contact supplies the id and full name.
        /// </summary>
        private object UpdateSROAssemblyRepresentative (IDataRecord rdr)
        {
            var sroStatus = ConvertStatus (rdr["status"].ToString ());
            var sroDefStatus = "Новый участник собрания";
            var sroName = (string)rdr["name"];
            var sroClarifiedName = sroName == "Участник собрания пока не известен" || sroName == sroDefStatus ? string.Empty : sroName;
            var sroFIO = string.Empty;

            ContactDS sroContact;

            if (rdr["contact_id"] == DBNull.Value) {
                // A placeholder name falls back to the status text, which then becomes the new
                // contact's last name.
                sroFIO = string.IsNullOrEmpty (sroClarifiedName) ? sroStatus : sroClarifiedName;

                sroContact = CreateContact (sroFIO, rdr);
            } else {
                sroContact = ContactBO.GetById (new Guid (rdr["contact_id"].ToString ()), null);
                sroFIO = sroContact.Contact[0].ContactFullName;
            }

            // Uses the same 12-character inn rule as CalculateFizLico, applied to the contact just
            // loaded or created.
            var sroFizLico = sroContact.Contact[0].inn.Length == 12;

            return ConvertRepresentative (rdr, sroContact.Contact[0].contact_id, sroClarifiedName, sroFIO, sroStatus, sroFizLico, new AssemblyRepresentativeDTO());
        }

        /// <summary>
        /// Turns a stored StatusRepr name into the RepresentativeType code used in the статус
        /// field. A StatusRepr value not listed returns null, and text that is not a StatusRepr
        /// makes Enum.Parse throw.
        /// </summary>
        private string ConvertStatus (string status)
        {
            var result = (StatusRepr)Enum.Parse(typeof(StatusRepr), status);

            switch (result)
            {
                // Конкурсный кредитор
                case StatusRepr.КонкурсныйКредитор:
                    return CodeAndDescriptionAttribute.GetCode(RepresentativeType.КонкурсныйКредитор);

                // Представитель унитарного предприятия
                case StatusRepr.ПредставительУнитарногоПредприятия:
                    return CodeAndDescriptionAttribute.GetCode(RepresentativeType.ПредставительУнитарногоПредприятия);

                case StatusRepr.ОрганПоКонтролю:
                    return CodeAndDescriptionAttribute.GetCode(RepresentativeType.ОрганПоКонтролю);

                // Представитель работников
                case StatusRepr.ПредставительРаботников:
                    return CodeAndDescriptionAttribute.GetCode(RepresentativeType.ПредставительРаботников);

                case StatusRepr.СРО:
                    return CodeAndDescriptionAttribute.GetCode(RepresentativeType.СРО);

                case StatusRepr.ПредставительУчредителей:
                    return CodeAndDescriptionAttribute.GetCode(RepresentativeType.ПредставительУчредителей);

                // Уполномоченный орган
                case StatusRepr.УполномоченныйОрган:
                    return CodeAndDescriptionAttribute.GetCode(RepresentativeType.УполномоченныйОрган);
                case StatusRepr.УчастникСтроительства:
                    return CodeAndDescriptionAttribute.GetCode(RepresentativeType.УчастникСтроительства);
                case StatusRepr.Иной:
                    return CodeAndDescriptionAttribute.GetCode(RepresentativeType.Иной);
                default:
                    return null;
            }
        }

        /// <summary>
        /// Splits a passport string with GetPassport into серия, номер and выдан, keeping empty
        /// parts as empty strings.
        /// </summary>
        private object ConvertPassport (string passport)
        {
            var pasportArr = GetPassport(passport);

            var result = new {
                серия = string.IsNullOrEmpty (pasportArr[0]) ? "" : pasportArr[0],
                номер = string.IsNullOrEmpty (pasportArr[1]) ? "" : pasportArr[1],
                выдан = string.IsNullOrEmpty (pasportArr[2]) ? "" : pasportArr[2]
            };


            return result;
        }

        /// <summary>
        /// Placeholder with the same keys as the output of ConvertRepresentative, so СРО has one
        /// shape whether or not an SRO row exists; its address and passport come from converting
        /// empty strings.
        /// </summary>
        private object CreateEmptyRepresentative ()
        {
            return new {
                id = Guid.Empty,
                наименованиеУчастника = string.Empty,
                адрес = ConvertAddress (string.Empty),
                статус = string.Empty,
                ФИОПредставителя = string.Empty,
                зарегистрирован = false,
                правоГолоса = false,
                реквизитыДокумента = string.Empty,
                паспортныеДанные = ConvertPassport (string.Empty),
                требованияСумма = new {
                    залоговаяСумма = (decimal?)null,
                    неЗалоговаяСумма = (decimal?)null,
                },
                физЛицо = false
            };
        }

        /// <summary>
        /// Shared builder for the participant entries. It reads address, document and passport from
        /// the representative row and marks each entry it builds as registered with the right to
        /// vote.
        /// </summary>
        private object ConvertRepresentative (IDataRecord rdr, Guid contactId, string clarifiedName, string full_name, string status, bool fizLico, AssemblyRepresentativeDTO dto)
        {
            var result = new {
                id = contactId,
                наименованиеУчастника = full_name,
                адрес = ConvertAddress (rdr["address"].ToString ()),
                статус = status,
                ФИОПредставителя = clarifiedName,
                зарегистрирован = true,
                правоГолоса = true,
                реквизитыДокумента = rdr["document"].ToString (),
                паспортныеДанные = ConvertPassport (rdr["passport"].ToString ()),
                требованияСумма = new {
                    залоговаяСумма = dto.secured,
                    неЗалоговаяСумма = dto.notsecured,
                },
                физЛицо = fizLico
            };
            return result;
        }

        /// <summary>
        /// Wraps unstructured address text in the new address shape: the whole text becomes
        /// улица.text and полныйАдрес, and every other part is empty.
        /// </summary>
        private object ConvertAddress (string address)
        {
            return new {
                индекс = "",
                субъект = new { id = "", text = "" },
                район = new { id = "", text = "" },
                город = new { id = "", text = "" },
                улица = new { id = "", text = address },
                дом = "",
                корпус = "",
                квартира = "",
                полныйАдрес = address

            };
        }

        /// <summary>
        /// Writes the finished document over Assembly.json outside any transaction, so each
        /// assembly is saved as soon as it is built.
        /// </summary>
        private static void UpdateAssemblyAgenda (Guid assemblyId, string json, IDbConnection connection)
        {
            var sql = "UPDATE Assembly SET json = @json WHERE assembly_id = @assembly_id";

            IDbCommand cmd = connection.CreateCommand ();
            cmd.CommandText = sql;
            cmd.AddWithValue ("@json", json);
            cmd.AddWithValue ("@assembly_id", assemblyId);

            cmd.ExecuteNonQuery ();
        }

        private object ConvertDate (object date)
        {
            // DBNull becomes null, serialized as JSON null; other values use the same invariant
            // "f" format as датаСобрания.
            return date == DBNull.Value ? (object)null : Convert.ToDateTime (date).ToString ("f", CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Resolves manproc_id to its manager through ManagerProcedureBO, reads that manager's
        /// index, region, city and address columns, and has StringUtils join them in full form.
        /// </summary>
        private object ConvertManagerAddress (IDbConnection connection, Guid manProcID)
        {
            string address;

            using (var cmd = connection.CreateCommand()) {
                cmd.CommandText = "SELECT a_index, a_region, a_city, a_address FROM Manager WHERE manager_id = @manager_id";
                // The procedure must exist, since its first row is indexed directly.
                cmd.AddWithValue("@manager_id", ManagerProcedureBO.GetByManProcId(manProcID).ManagerProcedure[0].manager_id);
                using (var rdr = cmd.ExecuteReader()) {
                    // The result of Read is not checked, so a matching Manager row must exist
                    // before the columns are read.
                    rdr.Read();
                    address = StringUtils.Address(rdr["a_index"].ToString(), rdr["a_region"].ToString(),
                                                  rdr["a_city"].ToString(), rdr["a_address"].ToString(),
                                                  StringUtils.AddressForm.Full);
                }
            }

            return ConvertAddress(address);
        }

        /// <summary>
        ///     Разделяет строку на три части: серия паспорта (4 цифры),
        ///     номер паспорта (6 цифр) и сведения о выдаче.
        ///     Если строка не соответствует формату, она целиком
        ///     считается сведениями о выдаче.
        /// </summary>
        private static string[] GetPassport (string passport)
        {
            string[] result = {"", "", ""};

            var comma = new Regex(",\\s");
            var four = new Regex("^\\d{4}$");
            var six = new Regex("^\\d{6}$");

            // Splits on a comma followed by whitespace into at most three pieces, so commas after
            // the second split stay in the issue text. Example: "1234, 567890, issued by office,
            // city" gives "1234", "567890" and "issued by office, city". "567890, 1234, x" fails
            // the four-digit test and is kept whole as the issue text.
            var temp = comma.Split(passport, 3);
            if (temp.Length == 3 && four.IsMatch(temp[0]) && six.IsMatch(temp[1])) {
                for (var i = 0; i < 3; i++) {
                    result[i] = temp[i];
                }
            } else {
                result[2] = passport; 
            }
            
            return result;
        }

        /// <summary>
        /// Creates and saves a person contact for an SRO row that has none, filled from the row's
        /// address text and split passport, with the whole name in lastname. The returned dataset
        /// holds the single new row, which UpdateSROAssemblyRepresentative reads back at index 0.
        /// </summary>
        private static ContactDS CreateContact (string name, IDataRecord rdr)
        {
            var result = new ContactDS ();

            var row = ContactBO.NewContactRow (result);

            // A new id on each call, so each SRO row without a contact gets its own contact.
            row.contact_id = Guid.NewGuid ();
            row.lastname = name;
            row.type_id = DBCommon.GetGuid (DBCommon.ContactType.Person);
            row.a_address = rdr["address"].ToString();

            var passports = GetPassport (rdr["passport"].ToString ());
            row.passport_series = passports[0];
            row.passport_number = passports[1];
            row.passport_given = passports[2];

            result.Contact.AddContactRow (row);

            ContactBO.Create (result, null);

            return result;
        }
        #endregion
    }
}
