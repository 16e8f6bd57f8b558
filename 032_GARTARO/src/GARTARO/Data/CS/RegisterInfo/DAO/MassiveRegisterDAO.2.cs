/*
 * Sets up data access for MassRegister rows, each tied to a manager procedure and an item, and for
 * the procedure lookups used with them. The constructor hands the connection to the base class,
 * keeps its own reference in _conn and only then runs Configure, which needs _conn to pick the SQL
 * dialect for the insert. Configure fixes the delete, insert and update commands. The read
 * properties build queries that add the debtor's name and the procedure's name through left joins,
 * so a register row whose procedure is missing still appears with nulls in those columns.
 */
using System.Data;
using OBVEVO.Data.DAO;

namespace GARTARO.Data.CS.RegisterInfo.DAO
{
    public class MassiveRegisterDAO : BaseDAO
    {
        public MassiveRegisterDAO(IDbConnection connection)
            : base(ref connection)
        {
            _conn = connection;
            Configure();
        }

        private void Configure()
        {
            // Results filled from the adapter's default "Table" source go into TABLE_NAME.
            oleDBDA.TableMappings.Add("Table", TABLE_NAME);

            DeleteCommand = conn.CreateCommand();
            DeleteCommand.CommandText = "Delete from MassRegister Where id = @register_id";

            InsertCommand = conn.CreateCommand();
            // The two dialects differ only in the date column: Access needs [date] in brackets
            // because date is a reserved word there, while the Postgres text leaves it bare. Both
            // bind the row id from @register_id.
            if (Common.IsMsAccess(_conn))
                InsertCommand.CommandText =
                    @"INSERT INTO MassRegister ( id, [date], type, manproc_id, appointment, item_id )
                      Values (@register_id,@date,@type,@manproc_id,@appointment, @item_id)";
            else if (Common.IsPostgres(_conn))
                InsertCommand.CommandText =
                    @"INSERT INTO MassRegister ( id, date, type, manproc_id, appointment, item_id )
                      Values (@register_id,@date,@type,@manproc_id,@appointment, @item_id)";

            UpdateCommand = conn.CreateCommand();
            // Only the appointment field can change through this command, and the row is matched
            // by @id.
            UpdateCommand.CommandText = @"UPDATE massRegister SET appointment = @appointment WHERE id = @id";
        }

        public IDbCommand GetAllRegisteres
        {
            get
            {
                return
                    CreateDbCommand(
                        @"Select MR.*, D.name as debtor_name, PL.shortname as procedure_name From ((MassRegister as MR Left join ManagerProcedure as MP on MP.manproc_id = MR.manproc_id) Left join Deptor as D on D.deptor_id = MP.deptor_id) Left join ProcedureList as PL on PL.procedure_id = MP.procedure_id ");
            }
        }

        /// <summary>
        /// Lists only procedures whose closed flag is false; Distinct folds any duplicate rows the
        /// joins could produce.
        /// </summary>
        public IDbCommand GetAllManagerProceduresCommand
        {
            get
            {
                return
                    CreateDbCommand(
                        @"Select Distinct MP.manproc_id as manproc_id, D.name as debtor_name, PL.shortname as procedure_name From (ManagerProcedure as MP Left join Deptor as D on D.deptor_id = MP.deptor_id) Left join ProcedureList as PL on PL.procedure_id = MP.procedure_id Where not mp.closed");
            }
        }

        public IDbCommand GetManagerProcedureByIdCommand
        {
            get
            {
                return
                    CreateDbCommand(
                        @"Select MP.manproc_id as manproc_id, D.name as debtor_name, PL.shortname as procedure_name From (ManagerProcedure as MP Left join Deptor as D on D.deptor_id = MP.deptor_id) Left join ProcedureList as PL on PL.procedure_id = MP.procedure_id Where mp.manproc_id = @proc_id");
            }
        }

        /// <summary>
        /// Filters on item_id, not on the register id, so it returns every register row for that
        /// item.
        /// </summary>
        public IDbCommand GetRegisterById
        {
            get
            {
                return
                    CreateDbCommand(
                        @"Select MR.*, D.name as debtor_name, PL.shortname as procedure_name From ((MassRegister as MR Left join ManagerProcedure as MP on MP.manproc_id = MR.manproc_id) Left join Deptor as D on D.deptor_id = MP.deptor_id) Left join ProcedureList as PL on PL.procedure_id = MP.procedure_id Where mr.item_id =@item_id");
            }
        }

        /// <summary>
        /// Joins Contact through newspaper_contact_id to add the newspaper's id and short title.
        /// Unlike the lists above, it returns the full procedure name as procedure_name and the
        /// short one as short_name.
        /// </summary>
        public IDbCommand GetMassMediaInfoByManProcId
        {
            get
            {
                return
                    CreateDbCommand(
                        @"Select MP.manproc_id as manproc_id, D.name as debtor_name, PL.name as procedure_name, D.sex as sex, D.inn, PL.shortname as short_name, MP.newspaper_no as newspaper, Mp.poster_no as poster, MP.publication_date as publication_date, Mp.procedure_start as procedure_start, Mp.proc_start_resolute as resolute_start, Con.contact_id as newspaper_id, Con.shortname as newspaper_title From ((ManagerProcedure as MP Left join Deptor as D on D.deptor_id = MP.deptor_id) Left join ProcedureList as PL on PL.procedure_id = MP.procedure_id) Left join Contact as Con on Con.contact_id = MP.newspaper_contact_id Where MP.manproc_id = @manproc_id");
            }
        }
    }
}
