using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Data;
using static OBVEVO.Data.ContactDS;
using System;

namespace GARTARO.Data.CS.Documents.ExportExcel
{
    /// <summary>
    /// Информация о процедуре должника
    /// </summary>
    public class ProcedureInfoModel
    {
        /// <summary>
        /// Выбрана ли процедура в списке
        /// </summary>
        [JsonProperty("selected")]
        public bool Selected { get; set; }

        /// <summary>
        /// Идентификатор процедуры
        /// </summary>
        [JsonProperty("manProcId")]
        public Guid ManProcId { get; set; }

        /// <summary>
        /// Должник - ФИО
        /// </summary>
        [JsonProperty("debtorName")]
        public string DebtorName { get; set; }

        /// <summary>
        /// Должник - Фамилия И.О.
        /// </summary>
        [JsonProperty("shortDebtorName")]
        public string ShortDebtorName { get; set; }

        /// <summary>
        /// Идентификатор Арбитражного управляющего
        /// </summary>
        [JsonProperty("managerId")]
        public Guid ManagerId { get; set; }

        /// <summary>
        /// Арбитражный управляющий ФИО
        /// </summary>
        [JsonProperty("managerName")]
        public string ManagerName { get; set; }

        /// <summary>
        /// Арбитражный управляющий Фамилия И.О.
        /// </summary>
        [JsonProperty("shortManagerName")]
        public string ShortManagerName { get; set; }

        /// <summary>
        /// ИНН
        /// </summary>
        [JsonProperty("debtorINN")]
        public string DebtorINN { get; set; }

        /// <summary>
        /// Сокращенное наименование типа процедуры
        /// </summary>
        [JsonProperty("shortProcedureType")]
        public string ShortProcedureType { get; set; }

        /// <summary>
        /// Конструктор
        /// </summary>
        [JsonConstructor]
        public ProcedureInfoModel() { }

        /// <summary>
        /// Конструктор с данными арбитражного управляющего
        /// </summary>
        /// <param name="manProcRow"></param>
        /// <param name="debtorRow"></param>
        /// <param name="managerRow"></param>
        public ProcedureInfoModel(ManagerProcedureDS.ManagerProcedureRow manProcRow, DeptorDS.DeptorRow debtorRow, ManagerDS.ManagerRow managerRow)
        {
            // Both lookups go by procedure_id, not manproc_id, so the debtor kind and procedure
            // type follow the procedure record linked to this row.
            var forPhysical = DBCommon.ProcedureForPhysical(manProcRow.procedure_id); 
            var mpType = DBCommon.GetProcedureType(manProcRow.procedure_id);

            // основные данные процедуры
            Selected = false;
            ManProcId = manProcRow.manproc_id;
            // For a physical-person procedure the name is assembled from the first, middle and
            // last name columns; otherwise the single organisation name column is used as it
            // stands.
            DebtorName = forPhysical ? StringUtils.FullName(debtorRow.first_name, debtorRow.middle_name, debtorRow.last_name) : debtorRow.name;
            // Organisation short names come from a separate helper that takes the full name, since
            // organisations have no separate name parts to abbreviate.
            ShortDebtorName = forPhysical ? StringUtils.ShortName(debtorRow.first_name, debtorRow.middle_name, debtorRow.last_name) : StringUtils.GetOrganizationShortName(debtorRow.name);
            // A null INN becomes an empty string, so the export cell is blank rather than null.
            DebtorINN = debtorRow.IsinnNull() ? string.Empty : debtorRow.inn;

            ManagerId = managerRow.manager_id;
            ManagerName = StringUtils.FullName(managerRow.firstname, managerRow.middlename, managerRow.lastname);
            ShortManagerName = StringUtils.ShortName(managerRow.firstname, managerRow.middlename, managerRow.lastname);

            ShortProcedureType = DBCommon.GetShortCurrentProcedureName(mpType);

        }

        /// <summary>
        /// Конструктор без данных арбитражного управляющего
        /// </summary>
        /// <param name="manProcRow"></param>
        /// <param name="debtorRow"></param>
        public ProcedureInfoModel(ManagerProcedureDS.ManagerProcedureRow manProcRow, DeptorDS.DeptorRow debtorRow)
        {
            // Same as the constructor with manager data, but ShortManagerName, ManagerName and
            // ManagerId stay at their defaults (null and Guid.Empty), so exported rows built from
            // this instance get an empty manager cell.
            var forPhysical = DBCommon.ProcedureForPhysical(manProcRow.procedure_id);
            var mpType = DBCommon.GetProcedureType(manProcRow.procedure_id);            

            // основные данные процедуры
            Selected = false;
            ManProcId = manProcRow.manproc_id;
            DebtorName = forPhysical ? StringUtils.FullName(debtorRow.first_name, debtorRow.middle_name, debtorRow.last_name) : debtorRow.name;
            ShortDebtorName = forPhysical ? StringUtils.ShortName(debtorRow.first_name, debtorRow.middle_name, debtorRow.last_name) : StringUtils.GetOrganizationShortName(debtorRow.name);            
            DebtorINN = debtorRow.IsinnNull() ? string.Empty : debtorRow.inn;

            ShortProcedureType = DBCommon.GetShortCurrentProcedureName(mpType);
        }
    }
}
