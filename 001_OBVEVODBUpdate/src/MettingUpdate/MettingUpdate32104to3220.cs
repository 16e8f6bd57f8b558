/*
 * Adds the key "видСобрания" with value "очное" to the JSON of each Assembly row of type 2 that
 * lacks it. Update stores the connection and transaction in fields that every other method reads,
 * so it must run first. Rows are loaded into an AssemblyDS through a data adapter, edited in
 * memory, and then pushed back through a second adapter whose UpdateCommand writes the json column
 * by assembly_id. All commands carry the stored transaction.
 */
#region Using directives

using System;
using System.Collections.Generic;
using System.Data;
using log4net;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.DBUpdate;
using OBVEVO.Common;
using Newtonsoft.Json;

#endregion

namespace OBVEVO.DBUpdate.MettingUpdate
{
    //Обновление данных о собраниях/заседаний комитета кредиторов для 3.22

    //1. Обновляем все собрания с типом = 2: добавляем в json
    // - свойство visit_type: "видСобрания": "очное"

    public class MettingUpdate32104to3220
    {
        #region Vars

        private readonly ILog log = LogManager.GetLogger(typeof(MettingUpdate32104to3220));
        private IDbConnection connection;
        private IDbTransaction transaction;
        /// <summary>
        /// Once set, this flag stays true for the life of the instance; it only decides whether the
        /// write-back runs.
        /// </summary>
        private bool IsDataUpdated = false;

        #endregion

        #region Functions

        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            this.connection = connection;
            this.transaction = updateTrans;
            log.InfoFormat("Start update metting verson {0}", "3.210.4 -- 3.220");
            UpdateCustomerAssembly();
        }

        private void UpdateCustomerAssembly()
        {
            try
            {
                AssemblyDS assemblyDS = new AssemblyDS();
                LoadCreditorCommitteeAssemblies(assemblyDS);
				AddVisitTypeToCreditorCommitteeAssemblies(assemblyDS);
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при обновлении данных комитета кредиторов до версии 3.22", ex);
            }
        }
        private void AddVisitTypeToCreditorCommitteeAssemblies(AssemblyDS assemblyDS)
        {
            foreach (AssemblyDS.AssemblyRow assembly in assemblyDS.Assembly)
			{
				// The JSON is parsed as a dictionary of top-level keys; nested values are kept as
				// parsed objects and written back on reserialization.
				Dictionary<string, object> jsonDictionary = JsonConvert.DeserializeObject<Dictionary<string, object>>(assembly.json);
				// Rows that already have the key stay unmodified, so a rerun changes nothing and
				// no write-back happens.
				if (!jsonDictionary.ContainsKey("видСобрания"))
				{
					jsonDictionary.Add("видСобрания", "очное");
					assembly.json = JsonConvert.SerializeObject(jsonDictionary);
					IsDataUpdated = true;
				}
            }
			
            if(IsDataUpdated)
				UpdateAssemblies(assemblyDS);
        }
        /// <summary>
        /// The update command runs in the same transaction as the select command.
        /// </summary>
        private void UpdateAssemblies(AssemblyDS assemblyDS)
        {
            try
            {
                // Maps the adapter's default "Table" name to the Assembly DataTable.
                // Adapter.Update sends UpdateCommand only for rows in Modified state, so no insert
                // or delete command is needed.
                IDbDataAdapter adapter = connection.GetAdapter();
                adapter.TableMappings.Add("Table", "Assembly");
                adapter.UpdateCommand = CreateUpdateAssemblyCommand();

                adapter.Update(assemblyDS);
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при обновлении собраний комитета кредиторов", ex);
            }
        }
        private void LoadCreditorCommitteeAssemblies(AssemblyDS assemblyDS)
        {
            try
            {
                using (IDbCommand cmd = connection.CreateCommand())
                {
                    cmd.Transaction = transaction;
                    // Only rows with type 2 are loaded; other assemblies are never parsed or
                    // written.
                    cmd.CommandText = "SELECT * FROM Assembly WHERE type = 2";
                    IDbDataAdapter adapter = connection.GetAdapter();
                    adapter.TableMappings.Add("Table", "Assembly");
                    adapter.SelectCommand = cmd;
                    adapter.Fill(assemblyDS);
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при получении собраний комитета кредиторов", ex);
            }
        }
        private IDbCommand CreateUpdateAssemblyCommand()
        {
            IDbCommand cmd = connection.CreateCommand();
            cmd.Transaction = transaction;
            cmd.CommandText = "UPDATE Assembly SET " +
                "json = @json " +
                "WHERE assembly_id = @assembly_id";
            // Each parameter is bound to a source column, so the adapter fills @json and
            // @assembly_id from every modified row in turn.
            cmd.AddParameterWithoutValue("@json", DbType.String, 0, "json");
            cmd.AddParameterWithoutValue("@assembly_id", DbType.Guid, 0, "assembly_id");
            return cmd;
        }
        #endregion
    }
}
