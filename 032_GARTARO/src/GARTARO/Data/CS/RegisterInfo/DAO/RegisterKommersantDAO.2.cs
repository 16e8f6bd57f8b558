/*
 * Sets up two read commands over manager procedures that join debtor, procedure type and manager
 * data with the newspaper and poster publication fields. SelectAllCommand returns every procedure,
 * while SelectDefault narrows the same columns to open procedures still missing publication
 * details.
 */
using System.Data;
using OBVEVO.Data.DAO;

namespace GARTARO.Data.CS.RegisterInfo.DAO
{
    public class RegisterKommersantDAO : BaseDAO
    {
        public RegisterKommersantDAO(IDbConnection connection)
            : base(ref connection)
        {
            _conn = connection;
            Configure();
        }

        private void Configure()
        {
            SelectAllCommand = conn.CreateCommand();
            SelectAllCommand.CommandText =
                @"SELECT PL.shortname , D.name, D.inn, MP.procedure_start, MP.procedure_finish, MP.procedure_continue, M.firstname, M.lastname, M.middlename, MP.newspaper_no, MP.poster_no, MP.publication_date, MP.manproc_id, MP.manager_id FROM ((ManagerProcedure as MP LEFT JOIN Deptor as D on D.deptor_id = MP.deptor_id) LEFT JOIN ProcedureList as PL on PL.procedure_id = MP.procedure_id) LEFT JOIN Manager as M on M.manager_id = MP.manager_id";

            SelectDefault = conn.CreateCommand();
            // A row is kept when the procedure is not closed and at least one of publication date,
            // poster number or newspaper number is missing, with an empty string counting as
            // missing for the two numbers. For example, an open procedure with a publication date
            // and newspaper number but poster_no '' is included.
            SelectDefault.CommandText =
                @"SELECT PL.shortname , D.name , D.inn, M.firstname, M.lastname, M.middlename, MP.procedure_start, MP.procedure_finish, MP.procedure_continue, MP.newspaper_no, MP.poster_no, MP.publication_date, MP.manproc_id, MP.manager_id FROM ((ManagerProcedure as MP LEFT JOIN Deptor as D on D.deptor_id = MP.deptor_id) LEFT JOIN ProcedureList as PL on PL.procedure_id = MP.procedure_id) LEFT JOIN Manager as M on M.manager_id = MP.manager_id WHERE (MP.publication_date is null or (MP.poster_no is null or MP.poster_no = '') or (MP.newspaper_no is null or MP.newspaper_no = '')) AND Not MP.closed ";
        }
    }
}
