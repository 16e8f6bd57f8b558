/*
 * Chooses whether report costs are shown in roubles or in thousands of roubles, based on two
 * global settings: one for procedures on physical persons and one for all other procedures.
 * GetCostUnits returns the unit label and IsThousand returns the matching flag for the same
 * choice, so the two agree while the settings stay unchanged between calls. IsThousandByManprocId
 * first works out from a stored procedure whether it is for a physical person, then applies the
 * same rule.
 */
using OBVEVO.Common;
using OBVEVO.Data.BO;
using OBVEVO.Data;
using System;

namespace GARTARO.ReportPreviewPersonal.Report.Helpers
{
	/// <summary>
	/// Вспомогательный класс при работе с отчетами "ПРЕДВАРИТЕЛЬНЫЕ ОСНОВНЫЕ ХАРАКТЕРИСТИКИ ДОЛЖНИКА"
	/// </summary>
	public static class GenerationParametersReportHelper
	{
		/// <summary>
		/// Получить наименование единицы измерения стоимости
		/// </summary>
		public static string GetCostUnits(bool isPhysical)
		{
            // Example: a physical-person report with AIsUnitThousandPhysical set gets "тыс. руб."
            // whatever AIsUnitThousand holds.
            if (isPhysical)
            {
                if (OBVEVO.Common.Settings.Instance.AIsUnitThousandPhysical)
                {
                    return "тыс. руб.";
                }
                else
                {
                    return "руб.";
                }
            }
            else
            {
                if (OBVEVO.Common.Settings.Instance.AIsUnitThousand)
                {
                    return "тыс. руб.";
                }
                else
                {
                    return "руб.";
                }
            }
        }

        public static bool IsThousand(bool isPhysical)
        {
            if (isPhysical)
            {
                if (OBVEVO.Common.Settings.Instance.AIsUnitThousandPhysical)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else
            {
                if (OBVEVO.Common.Settings.Instance.AIsUnitThousand)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }

        public static bool IsThousandByManprocId(Guid manprocId)
        {
			var manproc = ManagerProcedureBO.GetByManProcId(manprocId);
            // Only the first returned procedure row is consulted. An id that yields no rows throws
            // here, and the exception is not caught in this method.
            bool isPhysical = DBCommon.ProcedureForPhysical(manproc.ManagerProcedure[0].procedure_id);
            if (isPhysical)
            {
                if (OBVEVO.Common.Settings.Instance.AIsUnitThousandPhysical)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else
            {
                if (OBVEVO.Common.Settings.Instance.AIsUnitThousand)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }
    }
}
