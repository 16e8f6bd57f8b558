/*
 * Runs two passes, each of which loads its rows into a DataTable and then writes every change in
 * one transaction. If any step fails, that pass is rolled back and the error is rethrown wrapped.
 * UpdateAssemblyData reshapes each Assembly JSON. It adds a Росреестр entry to the participants
 * and notifications, copies each participant's наименованиеУчастника into
 * краткоеНаименованиеУчастника, ensures a совместныеТребования array exists, and gives each demand
 * two empty string fields. UpdateAssemblyData394 rewrites a_address on selected Contact rows, but
 * only where the current address equals one fixed value.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Web.Script.Serialization;
using log4net;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;

namespace OBVEVO.DBUpdate.JsonUpdate
{
    public class JsonUpdate3972To3980
    {
        private readonly ILog logger_ = LogManager.GetLogger(typeof(JsonUpdate3972To3980));
        private readonly JavaScriptSerializer jsonSerializer_ = new JavaScriptSerializer();

        public void Update(IDbConnection connection)
        {
            logger_.InfoFormat("Start update json verson {0}", "3.97.2 -- 3.98.0");
            UpdateAssemblyData(connection);
            UpdateAssemblyData394(connection);
        }

        private void UpdateAssemblyData(IDbConnection connection)
        {
          
            using (var command = connection.CreateCommand())
            {
                command.CommandText = "SELECT json FROM Assembly";
                var rows = new DataTable();
                using (var read = command.ExecuteReader())
                    rows.Load(read);
                using (var reader = rows.CreateDataReader())
                {
                    if (reader != null)
                    {
                        IDbTransaction tr = connection.BeginTransaction();
                        try
                        {
                            while (reader.Read())
                            {
                                var json =
                                    (IDictionary<string, object>) jsonSerializer_.DeserializeObject(reader[0].ToString());
                                if (json != null)
                                {
                                    string idSobr = (string) json["idСобрания"];

                                    var participants = (IDictionary<string, object>) json["участники"];

                                    // Dictionary.Add throws if the key is already there, so a
                                    // second run over the same data rolls back the whole pass.
                                    participants.Add("Росреестр", new object());
                                    var creditors = (object[]) participants["кредиторы"];
                                    if (creditors.Length != 0)
                                    {
                                        foreach (IDictionary<string, object> creditor in creditors)
                                        {
                                            // The short name starts as the full name. A
                                            // participant without наименованиеУчастника throws
                                            // KeyNotFoundException.
                                            creditor.Add("краткоеНаименованиеУчастника",
                                                creditor["наименованиеУчастника"]);
                                        }
                                        participants["кредиторы"] = creditors;
                                    }
                                    var representatives = (object[]) participants["представители"];
                                    if (representatives.Length != 0)
                                    {
                                        foreach (IDictionary<string, object> representative in representatives)
                                        {
                                            representative.Add("краткоеНаименованиеУчастника",
                                                representative["наименованиеУчастника"]);
                                        }

                                        participants["представители"] = representatives;
                                    }

                                    // СРО is a single object, not a list. A JSON null casts to
                                    // null and is skipped, as is an empty object.
                                    var sro = (IDictionary<string, object>) participants["СРО"];
                                    if (sro != null && sro.Count > 0)
                                    {
                                        sro.Add("краткоеНаименованиеУчастника", sro["наименованиеУчастника"]);
                                        participants["СРО"] = sro;
                                    }

                                    var other = (object[]) participants["иные"];
                                    if (other.Length != 0)
                                    {
                                        foreach (IDictionary<string, object> o in other)
                                        {
                                            o.Add("краткоеНаименованиеУчастника", o["наименованиеУчастника"]);
                                        }

                                        participants["иные"] = other;
                                    }

                                    json["участники"] = participants;

                                    // Unlike the participant lists, UpdateNotifications keeps
                                    // short names that already exist instead of failing on them.
                                    var notifications = UpdateNotifications((IDictionary<string, object>)json["уведомления"]);
                                    notifications.Add("Росреестр", new object());
                                    json["уведомления"] = notifications;

                                    // Assemblies without the key get an empty array, so the loop
                                    // below finds zero demands and changes nothing.
                                    var groupDemands = new object[] {};
                                    if (!json.ContainsKey("совместныеТребования"))
                                    {
                                        json.Add("совместныеТребования", groupDemands);
                                    }

                                    var newDemands = (object[]) json["совместныеТребования"];
                                    if (newDemands.Length != 0)
                                    {
                                        foreach (IDictionary<string, object> d in newDemands)
                                        {
                                            // Both fields start as empty strings. A demand that
                                            // already has either key throws and rolls back the
                                            // pass.
                                            d.Add("ФИОПредставителя", "");
                                            d.Add("реквизитыДокумента", "");
                                        }

                                        json["совместныеТребования"] = newDemands;
                                    }
                                    Update(new Guid(json["idСобрания"].ToString()), jsonSerializer_.Serialize(json), connection,
                                        tr);
                                }
                            }

                            tr.Commit();
                        }
                        catch (Exception ex)
                        {
                            tr.Rollback();
                            throw new Exception("Ошибка при обновлении собраний", ex);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Only the иные list is touched, and its entries are changed in place. The same dictionary
        /// is returned.
        /// </summary>
        private IDictionary<string, object> UpdateNotifications(IDictionary<string, object> notifications)
        {
            var others = (object[])notifications["иные"];

            foreach (IDictionary<string, object> o in others)
            {
                if (!o.ContainsKey("краткоеНаименованиеУчастника"))
                {
                    o.Add("краткоеНаименованиеУчастника", o["наименованиеУчастника"]);
                }
            }

            notifications["иные"] = others;
            return notifications;
        }

        private static void Update(Guid assemblyId, string jsonData, IDbConnection connection, IDbTransaction tr)
        {
            const string UPDATE_SQL =
                        "UPDATE Assembly SET json = @json WHERE assembly_id = @assembly_id";
            try
            {
                IDbCommand command = connection.CreateCommand();
                command.CommandText = UPDATE_SQL;
                command.Transaction = tr;
                command.AddWithValue("@json", jsonData);
                command.AddWithValue("@assembly_id", assemblyId);
                command.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при обновлении json в собрании", ex);
            }
        }

        /// <summary>
        /// Matches contacts either by one fixed id built with Util.ConvertLongToGuid or by a fixed
        /// last name. It then rewrites the address only on matched rows whose current value is the
        /// expected one.
        /// </summary>
        private static void UpdateAssemblyData394(IDbConnection connection)
        {
            using (var command =
                    connection.CreateCommand())
            {
                command.CommandText =
                    "SELECT a_address, contact_id FROM Contact WHERE contact_id=@contact_id OR lastname='АРБИТРАЖНЫЙ СУД КРАСНОДАРСКОГО КРАЯ'";
                command.AddWithValue("@contact_id", Util.ConvertLongToGuid(25L));
                var rows = new DataTable();
                using (var read = command.ExecuteReader())
                    rows.Load(read);
                using (var reader = rows.CreateDataReader())
                {
                    if (reader != null)
                    {
                        IDbTransaction tr = connection.BeginTransaction();
                        try
                        {
                            while (reader.Read())
                            {
                                var address = reader[0].ToString();
                                var contactId = new Guid(reader[1].ToString());

                                // The comparison is exact and case-sensitive after trimming, so
                                // any other address is left unchanged.
                                if (address.Trim() == "ул. Красная д. 6")
                                {
                                    var updateAddress = "ул. Постовая, д. 32";
                                    Update(updateAddress, contactId, connection, tr);
                                }
                            }

                            tr.Commit();
                        }
                        catch (Exception ex)
                        {
                            tr.Rollback();
                            throw new Exception("Ошибка при обновлении арбитражного суда", ex);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// This overload is chosen by signature. It writes one contact's address inside the
        /// caller's transaction and wraps any failure.
        /// </summary>
        private static void Update(string updateAddress, Guid contactId, IDbConnection connection, IDbTransaction tr)
        {
            const string UPDATE_SQL_CONTACT =
                "UPDATE Contact SET a_address = @a_address WHERE contact_id = @contact_id";
            try
            {
                IDbCommand command = connection.CreateCommand();
                command.CommandText = UPDATE_SQL_CONTACT;
                command.Transaction = tr;
                command.AddWithValue("@a_address", updateAddress);
                command.AddWithValue("@contact_id", contactId);
                command.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при обновлении адреса арбитражного суда", ex);
            }
        }
    }
}
