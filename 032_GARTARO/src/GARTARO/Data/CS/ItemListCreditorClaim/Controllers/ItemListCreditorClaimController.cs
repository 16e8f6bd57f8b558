/*
 * Decides whether a procedure's type allows the tab to be shown, by looking up the type for the
 * procedure id and accepting six listed types.
 */
using OBVEVO.Data;
using System;

namespace GARTARO.Data.CS.ItemListCreditorClaim.Controllers
{
    /// <summary>
    /// Контроллер
    /// </summary>
    public class ItemListCreditorClaimController
    {
        /// <summary>
        /// Проверка на типа процедуры для возможности отображения вкладки
        /// </summary>
        /// <param name="procedureId">Id процедуры</param>
        /// <returns>true - да, false - нет</returns>
        public static bool CheckAvailableForThisProcedure(Guid procedureId)
        {
            // The empty id is rejected before the lookup, so no type query is made for it.
            if (procedureId.Equals(Guid.Empty))
                return false;

            // The six listed types return true; every other type returns false.
            switch (DBCommon.GetProcedureType(procedureId))
            {
                case DBCommon.ManagerProcedureType.DebtRestructuring:
                case DBCommon.ManagerProcedureType.AbsentDebtorNew:
                case DBCommon.ManagerProcedureType.ExternalManagementNew:
                case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew:
                case DBCommon.ManagerProcedureType.PropertyRealization:
                case DBCommon.ManagerProcedureType.DeceasedDebtor:
                    return true;

                default:
                    return false;
            }
        }
    }
}
