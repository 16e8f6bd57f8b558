/*
 * Maps the manager of a procedure, with the manager's СРО membership and insurance details, into
 * the Управляющий report model. Most fields come from the manager row looked up by
 * procRow.manager_id, while the additional insurance policy comes from the procedure row itself.
 * Nullable columns are checked first and mapped to null when empty.
 */
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using static OBVEVO.Data.ManagerProcedureDS;

namespace App.Procedures
{
    /// <summary>
    /// Выбока данных для отчета Уведомление в соответствии с пунктом 1 статьи 23 закона о банкротстве
    /// </summary>
    internal class ManagerInfoBuilder
    {
        /// <summary>
        /// Подготовить данные по управляющему
        /// </summary>
        public static Управляющий BuildManagerInfo(ManagerProcedureRow procRow)
        {
            var managerDS = ManagerBO.GetById(procRow.manager_id);
            // Expects the lookup to return at least one row; only the first is used.
            var manager = managerDS.Manager[0];

            var sro = new СРО
            {
                Название = !manager.IsmemberofNull() ? manager.memberof : null,
                Адрес = !manager.Issro_addressNull() ? manager.sro_address : null,
                ИНН = !manager.Issro_innNull() ? manager.sro_inn : null,
                ЕГРСРОАУ = !manager.Ismember_noNull() ? manager.member_no : null
            };

            // The insurer's ИНН is never filled for either policy.
            var insurance1 = new Страхование
            {
                Страховщик = !manager.Isensurence_nameNull() ? manager.ensurence_name : null,
                ИНН = null,
                Договор = !manager.Isensurence_numberNull() ? manager.ensurence_number : null
            };
            var insurance2 = new Страхование
            {
                Страховщик = !procRow.Isensurence_dop_nameNull() ? procRow.ensurence_dop_name : null,
                ИНН = null, 
                Договор = !procRow.Isensurence_dop_numberNull() ? procRow.ensurence_dop_number : null
            };



            // The name parts are read without a null check, unlike the other columns, so they are
            // expected to be set. insurance_json is passed on as raw text.
            return new Управляющий
            {
                Фамилия = manager.lastname,
                Имя = manager.firstname,
                Отчество = manager.middlename,
                ИНН = !manager.IsinnNull() ? manager.inn : null,
                Адрес_корреспонденции = !manager.Isc_addressNull() ? manager.c_address : null,
                СРО = sro,
                Страхование = insurance1,
                Доп_страхование = insurance2,
                Страховки = !manager.Isinsurance_jsonNull() ? manager.insurance_json : null,
                Место_составления = !manager.Isa_cityNull() ? manager.a_city : null
            };
        }
    }
}
