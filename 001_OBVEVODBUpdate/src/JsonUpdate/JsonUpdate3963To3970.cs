/*
 * Runs two migrations in order. UpdateItemData moves user-defined property groups, those with
 * index above 7 in a row's ListOfGroupNames, onto account categories of type "G". For each such
 * group it finds or creates a category by name, renumbers that group's NewGroup items and stamps
 * their group_id, then resets the row's group list to the eight template names.
 * UpdateJointClaims_3970 adds empty joint-claim arrays to each assembly and to its creditors. Both
 * methods load the full result set into a DataTable first, so the connection is free for the
 * per-row UPDATE commands.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Web.Script.Serialization;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using log4net;
using log4net.Util;

namespace OBVEVO.DBUpdate.JsonUpdate
{
    public class JsonUpdate3963To3970
    {
        private readonly ILog logger_ = LogManager.GetLogger(typeof(JsonUpdate3963To3970));
        private readonly JavaScriptSerializer jsonSerializer_ = new JavaScriptSerializer();

        private const string NEW_DATA = @"{""Data"":{""Mortgagee"":[],""Immovable"":{""Land"":[],""Home"":[],""Apartments"":[],""Garages"":[],""Other"":[]},""Movable"":{""Cars"":[],""Lorries"":[],""Moto"":[],""Agricultural"":[],""Water"":[],""Air"":[],""Other"":[]},""Accounts"":{""Account"":[],""Cash"":[]},""Shares"":[],""OtherSecurities"":[],""Cash"":{""Jewelry"":[],""Art"":[],""Professional"":[],""Other"":[]},""AccountsReceivable"":[],""MeansOfIndividualization"":[],""NewGroup"":[],""NewGroup"": [],""ListOfGroupNames"": [{""name"": ""Недвижимое имущество"",""index"": 0}, {""name"": ""Движимое имущество"",""index"": 1},{""name"": ""Денежные средства"",""index"": 2}, {""name"": ""Акции и иное участие в коммерческих организациях"",""index"": 3},{""name"": ""Иные ценные бумаги"", ""index"": 4},{""name"": ""Ценное имущество"",""index"": 5},{""name"": ""Дебиторская задолженность"",""index"": 6},{""name"": ""Исключительные права на результаты интеллектуальной деятельности и приравненные к ним средства индивидуализации"",""index"": 7}]}}";

        public void Update(IDbConnection connection)
        {
            logger_.InfoFormat("Start update json verson {0}", "3.96.3 -- 3.97.0");

            UpdateItemData(connection);
            UpdateJointClaims_3970(connection);
        }

        private void UpdateItemData(IDbConnection connection)
        {
            using (var command = connection.CreateCommand())
            {
                command.CommandText = "SELECT * FROM PersonalItem";
                var rows = new DataTable();
                using (var read = command.ExecuteReader())
                    rows.Load(read);
                using (var reader = rows.CreateDataReader())
                {
                    while (reader.Read())
                    {
                        // Only the ListOfGroupNames part of this literal is used. Its eight
                        // entries replace the row's own list at the end.
                        const string jsonDataString =
                            @"{""Data"":{""Mortgagee"":[],""Immovable"":{""Land"":[],""Home"":[],""Apartments"":[],""Garages"":[],""Other"":[]},""Movable"":{""Cars"":[],""Lorries"":[],""Moto"":[],""Agricultural"":[],""Water"":[],""Air"":[],""Other"":[]},""Accounts"":{""Account"":[],""Cash"":[]},""Shares"":[],""OtherSecurities"":[],""Cash"":{""Jewelry"":[],""Art"":[],""Professional"":[],""Other"":[]},""AccountsReceivable"":[],""MeansOfIndividualization"":[],""NewGroup"":[],""NewGroup"": [],""ListOfGroupNames"": [{""name"": ""Недвижимое имущество"",""index"": 0}, {""name"": ""Движимое имущество"",""index"": 1},{""name"": ""Денежные средства"",""index"": 2}, {""name"": ""Акции и иное участие в коммерческих организациях"",""index"": 3},{""name"": ""Иные ценные бумаги"", ""index"": 4},{""name"": ""Ценное имущество"",""index"": 5},{""name"": ""Дебиторская задолженность"",""index"": 6},{""name"": ""Исключительные права на результаты интеллектуальной деятельности и приравненные к ним средства индивидуализации"",""index"": 7}]}}";
                        var newDataDs = (IDictionary<string, object>)jsonSerializer_.DeserializeObject(jsonDataString);

                        var newDataGroups = (IDictionary<string, object>) newDataDs["Data"];
                        // oldGroups holds the template's eight names, and newGroups below holds
                        // the row's current list. The names are the reverse of where the data
                        // comes from.
                        var oldGroups =newDataGroups["ListOfGroupNames"];

                        var oldDataDs =
                            (IDictionary<string, object>)jsonSerializer_.DeserializeObject(reader["json"].ToString());
                        var oldDataGroup = (IDictionary<string, object>)oldDataDs["Data"];

                        var newGroups = oldDataGroup["ListOfGroupNames"];
                        var newItems = oldDataGroup["NewGroup"];

                        // This is 8 from the template. Renumbered groups start right after the
                        // eight standard indexes.
                        int groupCount = ((IList<object>) oldGroups).Count;
                        // Entries are matched by reference, so each item is renumbered at most
                        // once. For example, if group 8 maps to new index 9, its items become "9".
                        // When the row's own group 9 is processed next, those items match again,
                        // but Add returns false, so they are not moved a second time.
                        var movedItems = new HashSet<object>();

                        foreach (object gr in   (IList<object>)newGroups)
                        {
                            var newGroup = (IDictionary<string, object>) gr;
                            // The cast needs the index to have been parsed as an integer. Indexes
                            // 0 to 7 are the standard groups and are left alone.
                            if ((int) newGroup["index"] > 7)
                            {
                                // The lookup runs again for each group, so it sees categories
                                // created earlier in this run.
                                var accGr = AccountCategoryBO.GetByType("G");
                                Guid categoryId = Guid.Empty;
                                int index = 0;
                                // When no "G" category exists yet, the first one is created and
                                // the group gets index 8.
                                if (accGr.AccountCategory.Count == 0)
                                {
                                    index = groupCount;
                                    categoryId= AccountCategoryBO.Create((string)newGroup["name"], "G");
                                }
                                else
                                {
                                    // The category is matched by exact name. A match at position i
                                    // gives index i + 8, so the third category (i = 2) gives 10.
                                    for (int index1 = 0; index1 < accGr.AccountCategory.Count; index1++)
                                    {
                                        var accountCategoryRow = accGr.AccountCategory[index1];
                                        if (accountCategoryRow.category_name.Equals((string)newGroup["name"]))
                                        {
                                            index += index1 + groupCount;
                                            categoryId = accountCategoryRow.category_id;
                                            break;
                                        }
                                    }
                                }

                                // When no name matches, a new category is created and its index is
                                // the existing count plus 8. With 3 categories that gives 11. This
                                // block is skipped after the empty-list branch, because that
                                // branch already set categoryId.
                                if (categoryId.Equals(Guid.Empty))
                                {
                                    index = accGr.AccountCategory.Count + groupCount;
                                    categoryId = AccountCategoryBO.Create((string)newGroup["name"], "G");
                                }

                                foreach (object obj in (IList<object>) newItems)
                                {
                                    var itms = (IDictionary<string, object>) obj;
                                    // The group is stored as a string. A missing or non-numeric
                                    // value throws, which aborts the migration partway, since no
                                    // transaction is used.
                                    var grInt = int.Parse((string) itms["group"]);
                                    if (grInt == (int) newGroup["index"] && movedItems.Add(obj))
                                    {
                                        if (index != 0)
                                        {
                                            itms["group"] = index.ToString();
                                        }
                                        // Items are linked to their category by the GUID string,
                                        // alongside the renumbered index.
                                        itms["group_id"] = categoryId.ToString();
                                    }
                                }
                            }
                        }

                        // The row's list is put back to the eight template names. The custom
                        // groups now exist only as categories referenced by group_id.
                        oldDataGroup["ListOfGroupNames"] = oldGroups;

                        Update(new Guid(reader["item_id"].ToString()), jsonSerializer_.Serialize(oldDataDs), connection);
                    }
                }
            }
        }

        private static void Update(Guid itemId, string jsonData, IDbConnection connection)
        {
            const string sql = "UPDATE PersonalItem SET json = @json WHERE item_id = @item_id";
            IDbCommand command = connection.CreateCommand();
            command.CommandText = sql;
            command.AddWithValue("@json", jsonData);
            command.AddWithValue("@item_id", itemId);
            command.ExecuteNonQuery();
        }

        /// <summary>
        /// For each Assembly row, gives every creditor under участники/кредиторы an empty
        /// idСовместныхТребований array, and gives the assembly an empty совместныеТребования
        /// array.
        /// </summary>
        private void UpdateJointClaims_3970(IDbConnection connection)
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
                        // The transaction begins after the SELECT has been fully loaded. Every
                        // UPDATE shares it, so any exception rolls back all assemblies and is
                        // rethrown wrapped.
                        IDbTransaction tr = connection.BeginTransaction();
                        try
                        {
                            while (reader.Read())
                            {
                                var assembly =
                                    (IDictionary<string, object>)jsonSerializer_.DeserializeObject(reader[0].ToString());
                                if (assembly != null)
                                {
                                    var participants = (IDictionary<string, object>)assembly["участники"];

                                    // JavaScriptSerializer returns JSON arrays as object[]. A
                                    // missing участники or кредиторы key throws, which triggers
                                    // the rollback.
                                    var creditors = (object[])participants["кредиторы"];
                                    if (creditors.Length != 0)
                                    {
                                        foreach (IDictionary<string, object> creditor in creditors)
                                        {
                                            // Add throws when the key already exists, so running
                                            // this over data that was already migrated rolls back
                                            // the whole pass.
                                            creditor.Add("idСовместныхТребований", new object[] { });
                                        }
                                        participants["кредиторы"] = creditors;
                                        assembly["участники"] = participants;
                                    }

                                    // Here too, an assembly that already has this key causes an
                                    // exception and a full rollback.
                                    assembly.Add("совместныеТребования", new object[] { });

                                    // The target row is identified by the JSON's idСобрания value,
                                    // because the SELECT reads only the json column.
                                    Update(new Guid(assembly["idСобрания"].ToString()), jsonSerializer_.Serialize(assembly), connection, tr);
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
        /// The command joins the caller's transaction. Any failure is rethrown with the original
        /// kept as the inner exception, so the caller's catch can roll back.
        /// </summary>
        private static void Update(Guid assemblyId, string jsonData, IDbConnection connection, IDbTransaction tr)
        {
            const string UPDATE_SQL =
                        "UPDATE Assembly SET json = @json WHERE assembly_id = @assembly_id";
            try
            {
                IDbCommand command = connection.CreateCommand();
                command.Transaction = tr;
                command.CommandText = UPDATE_SQL;
                command.AddWithValue("@json", jsonData);
                command.AddWithValue("@assembly_id", assemblyId);
                command.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при обновлении json в собрании", ex);
            }
        }
    }
}
