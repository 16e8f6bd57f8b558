/*
 * Configures a replica for one particular database schema. The constructor registers two extra
 * conflict finders for the creditor claim tables and fills ListTableInfo with one entry per
 * synchronized table. EqualMasterIDAndReplicaID decides whether a replica belongs to the master by
 * comparing the identifier stored in each side's system table. The four claim tables registered
 * last carry prev_id and next_id column groups. The same four names, lowercased, are what
 * FinderConflictsInsertClaims and FinderConflictsUpdateClaims dispatch on.
 */
using System;
using System.Data;

namespace GALRIRIX.SyncData
{
    public class AMAReplica : Replica
    {
        /// <summary>
        /// Name of the table that holds per-database system values; EqualMasterIDAndReplicaID reads
        /// it, and InitListTableInfo also registers it as an ordinary synchronized table.
        /// </summary>
        public const string SystemTable = "SystemTable";

        /// <summary>
        /// Key looked up with Rows.Find in the system table, so it must equal the primary key value
        /// of the identifier row.
        /// </summary>
        public const string KeyId = "IDDATABASE";

        /// <summary>
        /// Column of the system table row that holds the identifier compared between master and
        /// replica.
        /// </summary>
        public const string FieldValue = "value";

        public AMAReplica(string file_db_master, string connection, string folder_root_master, string[] folders)
            : base(file_db_master, connection, folder_root_master, folders)
        {
            // The finders are given as types, not instances; both types declare a public
            // parameterless constructor as well as the internal one taking a SyncEngine.
            this.CustomFindersConflicts = new Type[] { typeof(FinderConflictsInsertClaims), typeof(FinderConflictsUpdateClaims) };

            // ListTableInfo must already exist when this runs, because InitListTableInfo only adds
            // entries to it and never creates it.
            this.InitListTableInfo();
        }

        /// <summary>
        /// Returns true only when both databases yield a system table and the identifier values are
        /// equal by object.Equals. For boxed values that also requires the same runtime type, so an
        /// int 5 and a long 5 compare unequal. A null table, a null value or any exception gives
        /// false.
        /// </summary>
        public override bool EqualMasterIDAndReplicaID(string connection_replica)
        {
            try
            {
                DataTable dt_master = UtilsDatabase.GetDataTable(this.ConnectionMaster, AMAReplica.SystemTable);
                DataTable dt_replica = UtilsDatabase.GetDataTable(connection_replica, AMAReplica.SystemTable);
                if (dt_master != null && dt_replica != null)
                {
                    // Rows.Find needs a primary key on the loaded table and throws otherwise. If
                    // the key row is absent, Find returns null and the indexer throws. Both cases
                    // end in the catch below with a false result.
                    object id_master = dt_master.Rows.Find(AMAReplica.KeyId)[AMAReplica.FieldValue];
                    object id_replica = dt_replica.Rows.Find(AMAReplica.KeyId)[AMAReplica.FieldValue];
                    if (id_master != null && id_replica != null)
                        return id_master.Equals(id_replica);
                    else
                        _log.ErrorFormat("master_id: '{0}'; replica_id: '{1}'", id_master ?? "-", id_replica ?? "-");
                }
            }
            catch (Exception e)
            {
                // Any exception from the reads is only logged, so callers see it as a mismatch.
                _log.Error(e);
            }
            return false;
        }

        /// <summary>
        /// Registers one TableInfo per synchronized table. Each call passes the table name, a
        /// singular display text, a plural display text (null for several tables), a Gender value,
        /// an optional array of column groups, and a flag. The display texts embed bracketed column
        /// names, some with a format suffix such as ':d' or ':C' and some with a dotted or
        /// parenthesized prefix.
        /// </summary>
        void InitListTableInfo()
        {
            // Column names reused in the column groups of the Budget and CreditorRegistry entries.
            const string field_manproc = "manproc_id";
            const string field_part = "part";
            const string field_queue = "queue";

            this.ListTableInfo.Add(new TableInfo("Account", "счет '[account_name]' по предприятию '[deptor(deptor_id:deptor_id).name]'", "счета", Gender.He, null, true));
            this.ListTableInfo.Add(new TableInfo("AccountTransaction", "операция [transaction_date:d] [amount:C] по счету '[Account.account_name]'", "операции", Gender.She, null, true));
            this.ListTableInfo.Add(new TableInfo("ActionDocument", "привязка документа к мероприятию", "привязки документов к мероприятиям", Gender.She, null, false));
            this.ListTableInfo.Add(new TableInfo("ActionList", "мероприятие '[name]'", "мероприятия", Gender.It, null, true));
            this.ListTableInfo.Add(new TableInfo("ActionStatus", "статус мероприятия", "статусы мероприятий", Gender.He, null, true));
            this.ListTableInfo.Add(new TableInfo("AssemblyDates", "собрание '[assembly_date:d]'", "собрания", Gender.It, null, true));
            this.ListTableInfo.Add(new TableInfo("AssemblyRepresentative", "представитель '[name]'", "представители", Gender.He, null, true));
            this.ListTableInfo.Add(new TableInfo("BudgetSettings", "привязка типа строки бюджета к категории", null, Gender.He, null, false));
            this.ListTableInfo.Add(new TableInfo("Building", "объект строительста '[name]'", "объекты строительста", Gender.He, null, true));
            this.ListTableInfo.Add(new TableInfo("Contact", "контрагент '[lastname]'", "контрагенты", Gender.He, null, true));
            this.ListTableInfo.Add(new TableInfo("ContactType", "тип контрагента '[name]'", null, Gender.He, null, true));
            this.ListTableInfo.Add(new TableInfo("Deptor", "предприятие '[name]'", "предприятия", Gender.It, null, true));
            this.ListTableInfo.Add(new TableInfo("DeptorAccount", "счет предприятия 'р/c:[account]' '[contact(account_contact_id:contact_id).lastname]'", "счета предприятий", Gender.He, null, true));
            this.ListTableInfo.Add(new TableInfo("DeptorContacts", "привязка контрагента к предприятию", null, Gender.She, null, false));
            this.ListTableInfo.Add(new TableInfo("DeptorsDebt", "дебитор '[DebitorName]'", "дебиторы", Gender.He, null, true));
            this.ListTableInfo.Add(new TableInfo("DeptorsProperty", "объект КМ '[PropName]'", "объекты КМ", Gender.He, null, true));
            this.ListTableInfo.Add(new TableInfo("Document", "документ '[name]'", "документы", Gender.He, null, true));
            this.ListTableInfo.Add(new TableInfo("DocumentArchive", "архив документа", "архивы документов", Gender.He, null, false));
            this.ListTableInfo.Add(new TableInfo("DocumentGroup", "тип документа", null, Gender.He, null, false));
            this.ListTableInfo.Add(new TableInfo("DocumentGroupValues", "привязка документа к типу", null, Gender.She, null, false));
            this.ListTableInfo.Add(new TableInfo("DocumentParams", "привязка параметра к документу", null, Gender.She, null, false));
            this.ListTableInfo.Add(new TableInfo("DocumentParamValues", "параметр в созданных документах", "параметры в созданных документах", Gender.He, null, false));
            this.ListTableInfo.Add(new TableInfo("FilterStorage", "фильтр", "фильтры", Gender.He, null, false));
            this.ListTableInfo.Add(new TableInfo("Finanaliz", "фин.анализ '[name]'", "фин.анализы", Gender.He, null, true));
            this.ListTableInfo.Add(new TableInfo("Finanaliz_data", "данные фин.анализа", "данные фин.анализов", Gender.He, null, false));
            this.ListTableInfo.Add(new TableInfo("Header", "шаблон заголовка АУ", null, Gender.He, null, false));
            this.ListTableInfo.Add(new TableInfo("ItemGroup", "группа КМ '[name]'", "группы КМ", Gender.She, null, true));
            this.ListTableInfo.Add(new TableInfo("ItemList", "объект КМ '[name]'", "объекты КМ", Gender.He, null, true));
            this.ListTableInfo.Add(new TableInfo("MailIn", "входящая корреспонденция '[document_name]'", "входящая корреспонденция", Gender.She, null, true));
            this.ListTableInfo.Add(new TableInfo("MailOut", "исходящая корреспонденция '[document_name]'", "исходящая корреспонденция", Gender.She, null, true));
            this.ListTableInfo.Add(new TableInfo("MailOther", "прочая корреспонденция '[document_name]'", "прочая корреспонденция", Gender.She, null, true));
            this.ListTableInfo.Add(new TableInfo("ManagerDeptor", "привязка ау к предприятию", null, Gender.She, null, false));
            this.ListTableInfo.Add(new TableInfo("ManagerProcedure", "процедура '[ProcedureList.shortname]' по предприятию '[Deptor.Name]'", "процедуры", Gender.She, null, true));
            this.ListTableInfo.Add(new TableInfo("ManagerProcedureTeam", "привлеченный специалист '[lastname]'", "привлеченные специалисты", Gender.He, null, true));
            this.ListTableInfo.Add(new TableInfo("Params", "параметр в документе '[name]'", "параметры в документе", Gender.He, null, false));
            this.ListTableInfo.Add(new TableInfo("ProcedureList", "шаблон процедуры '[name]'", "шаблоны процедур", Gender.He, null, true));
            // Registered through the same constant that EqualMasterIDAndReplicaID reads, so
            // renaming the constant changes both.
            this.ListTableInfo.Add(new TableInfo(AMAReplica.SystemTable, "системная информация", "системная информация", Gender.She, null, false));
            this.ListTableInfo.Add(new TableInfo("UserProcedure", "привязка пользователя к процедуре", null, Gender.She, null, false));
            this.ListTableInfo.Add(new TableInfo("Worker", "работник '[lastname]'", "работники предприятий", Gender.He, null, true));
            // From here on entries pass column groups, one inner array per group: AccountCategory
            // has a single two-column group, while Manager has one group of three name columns.
            this.ListTableInfo.Add(new TableInfo("AccountCategory", "категория '[category_name]'", "категории", Gender.She, new string[][] { new string[] { "category_name", "category_type" } }, true));
            this.ListTableInfo.Add(new TableInfo("Commitment", "вид обязательства '[commitment_name]'", "виды обязательств", Gender.He, new string[][] { new string[] { "commitment_name" } }, true));
            this.ListTableInfo.Add(new TableInfo("Budget", "бюджет '[date_composition:d]'", "бюджеты", Gender.He, new String[][] { new string[] { field_manproc } }, true));
            this.ListTableInfo.Add(new TableInfo("BudgetItem", "статья бюджета", "статьи бюджетов", Gender.She, new string[][] { new string[] { "budget_id", "itemtype_id" } }, false));
            this.ListTableInfo.Add(new TableInfo("Manager", "управляющий '[lastname]'", "управляющие", Gender.He, new string[][] { new string[] { "firstname", "lastname", "middlename" } }, true));
            this.ListTableInfo.Add(new TableInfo("UserList", "пользователь '[login]'", "пользователи", Gender.He, new string[][] { new string[] { "login" } }, true));
            // Each of the four claim tables gets separate single-column groups {prev_id} and
            // {next_id}, the link columns that the claim conflict finders check for matching
            // back-pointers.
            this.ListTableInfo.Add(new TableInfo("CreditorClaim", "требование '№[number_line] [claim_date:d] [claim_sum:C]'", "требования", Gender.It, new string[][] { new string[] { "prev_id" }, new string[] { "next_id" } }, true));
            this.ListTableInfo.Add(new TableInfo("CreditorClaimHistory", "погашение '№[number_line] [date_paid:d]'", "погашения", Gender.It, new string[][] { new string[] { "prev_id" }, new string[] { "next_id" } }, true));
            this.ListTableInfo.Add(new TableInfo("CreditorClaimPawn", "залог '№[number_line] [date_in:d]'", "залоги", Gender.He, new string[][] { new string[] { "prev_id" }, new string[] { "next_id" } }, true));
            // CreditorRegistry has three groups: procedure, contact, queue and part together, then
            // prev_id and next_id each on its own.
            this.ListTableInfo.Add(new TableInfo("CreditorRegistry", "запись о кредиторе в реестре '[Creditor.Name]'", "записи о кредиторе в реестре", Gender.She, new string[][] { new string[] { field_manproc, "contact_id", field_queue, field_part }, new string[] { "prev_id" }, new string[] { "next_id" } }, true));
        }
    }
}
