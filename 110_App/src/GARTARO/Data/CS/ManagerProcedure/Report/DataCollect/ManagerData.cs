/*
 * Fills the manager block of the report from the manager record linked to the procedure. Personal
 * details, SRO details, the main insurance and the place of drafting come from the manager row.
 * The additional insurance comes from the procedure row itself. Optional columns become null when
 * they are empty in the database.
 */
using GARTARO.Data.CS.ManagerProcedure.Report.Models;

using DataAccess;
using ManagerProcedureRow = CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow;
using ManagerRow = CreditorRegistry.ManagerDataSet.ManagerRow;

namespace GARTARO.Data.CS.ManagerProcedure.Report.DataCollect
{
    internal class ManagerData
    {
        public static Управляющий Collect(ManagerProcedureRow manProcRow)
        {
            var rows = DebtorRepository2.LoadManager(manProcRow.ManagerId);
            // Expects the lookup to return at least one row, and only the first row is used. An
            // empty result makes this indexer throw.
            ManagerRow row = rows.Managers[0];

            var sro = new СРО()
            {
                Название = !row.IsColumn16Null() ? row.Column16 : null,
                Адрес = !row.IsColumn18Null() ? row.Column18 : null,
                ИНН = !row.IsColumn19Null() ? row.Column19 : null,
                ЕГРСРОАУ = !row.IsColumn17Null() ? row.Column17 : null
            };

            // No column is read for the insurer's tax number, so it is always null, both here and
            // in the additional insurance below.
            var ins = new Страхование()
            {
                Страховщик = !row.IsColumn27Null() ? row.Column27 : null,
                ИНН = null,
                Договор = !row.IsColumn26Null() ? row.Column26 : null
            };
            var additIns = new Страхование()
            {
                Страховщик = !manProcRow.IsColumn10Null() ? manProcRow.TextValue4 : null,
                ИНН = null,
                Договор = !manProcRow.IsColumn09Null() ? manProcRow.TextValue3 : null
            };


            // The three name parts are read directly, without the null checks used for the other
            // columns. These columns are therefore expected to hold values, since the typed row
            // accessor throws on a database null.
            var managerData = new Управляющий
            {
                Фамилия = row.Column03,
                Имя = row.Column02,
                Отчество = row.Column04,
                ИНН = !row.IsColumn30Null() ? row.Column30 : null,
                Адрес_корреспонденции = !row.IsColumn25Null() ? row.Column25 : null,
                СРО = sro,
                Страхование = ins,
                Доп_страхование = additIns,
                Страховки = !row.IsColumn60Null() ? row.Column60 : null,
                Место_составления = !row.IsColumn08Null() ? row.Column08 : null
            };
            return managerData;
        }
    }
}
