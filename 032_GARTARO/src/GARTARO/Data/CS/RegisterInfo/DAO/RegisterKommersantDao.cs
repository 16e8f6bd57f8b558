/*
 * Sets up two select commands over manager procedures joined with debtor, procedure type and
 * manager. The constructor stores the connection and then builds both commands. One covers every
 * procedure; the other only open procedures whose publication details are incomplete.
 */
using System.Data;
using OBVEVO.Data.DAO;

namespace GARTARO.Data.CS.RegisterInfo.DAO
{
	public class RegisterKommersantDAO : BaseDAO
    {
        public RegisterKommersantDAO(IDbConnection connection) : base(ref connection)
        {
            _conn = connection;
            Initialize();
        }

        private void Initialize()
        {
            SelectAllCommand = conn.CreateCommand();
            // No filter is applied, so closed procedures and those already published are included.
            // The left joins keep procedures with no debtor, type or manager.
            SelectAllCommand.CommandText = "SELECT PL.shortname , D.name, D.inn, MP.procedure_start, MP.procedure_finish,"
                + " MP.procedure_continue, M.firstname, M.lastname, M.middlename, MP.newspaper_no, MP.poster_no, MP.publication_date, MP.manproc_id, MP.manager_id"
                + " FROM ((ManagerProcedure as MP LEFT JOIN Deptor as D on D.deptor_id = MP.deptor_id)"
                + " LEFT JOIN ProcedureList as PL on PL.procedure_id = MP.procedure_id) LEFT JOIN Manager as M on M.manager_id = MP.manager_id";
            // A procedure is selected when it is not closed and lacks at least one of these: a
            // publication date, a poster number or a newspaper number. An empty string counts the
            // same as null.
            SelectDefault = conn.CreateCommand();
            SelectDefault.CommandText = "SELECT PL.shortname , D.name , D.inn, M.firstname, M.lastname, M.middlename, MP.procedure_start,"
                + " MP.procedure_finish, MP.procedure_continue, MP.newspaper_no, MP.poster_no, MP.publication_date, MP.manproc_id, MP.manager_id"
                + " FROM ((ManagerProcedure as MP LEFT JOIN Deptor as D on D.deptor_id = MP.deptor_id)"
                + " LEFT JOIN ProcedureList as PL on PL.procedure_id = MP.procedure_id) LEFT JOIN Manager as M on M.manager_id = MP.manager_id"
                + " WHERE (MP.publication_date is null or (MP.poster_no is null or MP.poster_no = '') or (MP.newspaper_no is null or MP.newspaper_no = ''))"
                + " AND"
                + " Not MP.closed ";
        }
    }
}
