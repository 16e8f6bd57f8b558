/*
 * Builds the database commands for the MassRegister table and the lookups around it. The
 * constructor stores the connection and then fills in the delete, insert and update commands. The
 * insert statement is chosen by whether the connection is OleDb or Npgsql. The read-only
 * properties build new select commands on each access. They join registers and manager procedures
 * with the debtor, procedure type and newspaper contact tables.
 */
using System.Data;
using OBVEVO.Data.DAO;

namespace GARTARO.Data.CS.RegisterInfo.DAO
{
    public class MassiveRegisterDAO : OBVEVO.Data.DAO.BaseDAO
    {
        public MassiveRegisterDAO(IDbConnection connection) :   base(ref connection)
        {
            // _conn must be assigned before Initialize runs, because Initialize checks its type to
            // pick the insert SQL.
            _conn = connection;
            Initialize();
        }

        /// <summary>
		/// Инициализация DAO-класса
		/// </summary>
		private void Initialize()
        {
            // Определяем имя таблицы
            oleDBDA.TableMappings.Add("Table", TABLE_NAME);
            
                // Delete and insert expect a @register_id parameter, which maps to the id column.
                DeleteCommand = conn.CreateCommand();
                DeleteCommand.CommandText = "Delete from MassRegister Where id = @register_id";

                InsertCommand = conn.CreateCommand();
                // The OleDb text brackets the date column, since date is a reserved word in Access
                // SQL; the PostgreSQL text leaves it bare.
                if (Common.IsOleDbConnection(_conn))
                    InsertCommand.CommandText = "INSERT INTO MassRegister ( id, [date], type, manproc_id, appointment, item_id )Values (@register_id,@date,@type,@manproc_id,@appointment, @item_id)";
                else if (Common.IsNpgsqlConnection(_conn))
                       InsertCommand.CommandText = "INSERT INTO MassRegister ( id, date, type, manproc_id, appointment, item_id )Values (@register_id,@date,@type,@manproc_id,@appointment, @item_id)";
                UpdateCommand = conn.CreateCommand();
                // Changes only the appointment column, keyed by a parameter named @id rather than
                // @register_id, so callers must supply that name.
                UpdateCommand.CommandText = "UPDATE massRegister SET appointment = @appointment WHERE id = @id";
                
        }

        public IDbCommand GetAllRegisteres
        {
            get
            {
                // Joins are nested in parentheses as Access SQL requires for several joins. The
                // left joins keep register rows whose procedure, debtor or procedure type is
                // missing, with null names.
                return CreateDbCommand("Select MR.*, D.name as debtor_name, PL.shortname as procedure_name From ((MassRegister as MR Left join ManagerProcedure as MP on MP.manproc_id = MR.manproc_id) Left join Deptor as D on D.deptor_id = MP.deptor_id) Left join ProcedureList as PL on PL.procedure_id = MP.procedure_id ");
            }
        }

        /// <summary>
        /// возвращает Список всех названий процедур и соответствующих им должников
        /// </summary>
        public IDbCommand GetAllManagerProceduresCommand
        {
            get
            {
                // Returns only procedures not marked closed. Distinct removes repeated rows.
                return CreateDbCommand("Select Distinct MP.manproc_id as manproc_id, D.name as debtor_name, PL.shortname as procedure_name From (ManagerProcedure as MP Left join Deptor as D on D.deptor_id = MP.deptor_id) Left join ProcedureList as PL on PL.procedure_id = MP.procedure_id Where not mp.closed");
            }
        }
        public IDbCommand GetManagerProcedureByIdCommand
        {
            get
            {
                // Takes @proc_id and applies no closed filter, so a closed procedure is still
                // found.
                return CreateDbCommand("Select MP.manproc_id as manproc_id, D.name as debtor_name, PL.shortname as procedure_name From (ManagerProcedure as MP Left join Deptor as D on D.deptor_id = MP.deptor_id) Left join ProcedureList as PL on PL.procedure_id = MP.procedure_id Where mp.manproc_id = @proc_id");
            }
        }
        /// <summary>
        /// Возвращает запись из таблицы MassRegister и информацию о должнике и процедуре
        /// </summary>
        public IDbCommand GetRegisterById
        {
            get
            {
                // Matches on the item_id column, not the register id.
                return CreateDbCommand("Select MR.*, D.name as debtor_name, PL.shortname as procedure_name From ((MassRegister as MR Left join ManagerProcedure as MP on MP.manproc_id = MR.manproc_id) Left join Deptor as D on D.deptor_id = MP.deptor_id) Left join ProcedureList as PL on PL.procedure_id = MP.procedure_id Where mr.item_id =@item_id");
            }
        }


        public IDbCommand GetMassMediaInfoByManProcId
        {
            get
            {
                // Gathers the data for one procedure: the debtor's name, sex and inn, and the full
                // and short procedure names. It also reads the newspaper and poster numbers, the
                // publication and start dates, and the newspaper contact found through
                // newspaper_contact_id.
                return CreateDbCommand("Select MP.manproc_id as manproc_id, D.name as debtor_name, PL.name as procedure_name, D.sex as sex, D.inn, PL.shortname as short_name, MP.newspaper_no as newspaper, Mp.poster_no as poster, MP.publication_date as publication_date, Mp.procedure_start as procedure_start, Mp.proc_start_resolute as resolute_start, Con.contact_id as newspaper_id, Con.shortname as newspaper_title From ((ManagerProcedure as MP Left join Deptor as D on D.deptor_id = MP.deptor_id) Left join ProcedureList as PL on PL.procedure_id = MP.procedure_id) Left join Contact as Con on Con.contact_id = MP.newspaper_contact_id Where MP.manproc_id = @manproc_id");
            }
        }
        
    }
}
