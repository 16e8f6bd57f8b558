/*
 * Chooses the money unit for report amounts, thousands of roubles or roubles, from two settings
 * flags: one for procedures on physical persons and one for all others. IsThousandByManprocId
 * first looks up the procedure by its manager-procedure id and asks whether it concerns a physical
 * person, then makes the same choice as IsThousand.
 */
using OBVEVO.Common;
using OBVEVO.Data.BO;
using System;

namespace OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewService
{
    public static class GenerationParametersPreviewService
    {
        public static string GetCostUnits(bool isPhysical)
        {
            return isPhysical
                ? (Settings.Instance.AIsUnitThousandPhysical ? "(тыс. руб.)" : "(руб.)")
                : (Settings.Instance.AIsUnitThousand ? "(тыс. руб.)" : "(руб.)");
        }
        public static bool IsThousand(bool isPhysical)
        {
            return isPhysical
                ? Settings.Instance.AIsUnitThousandPhysical
                : Settings.Instance.AIsUnitThousand;
        }
        public static bool IsThousandByManprocId(Guid manprocId)
        {
            // Reads the first ManagerProcedure row returned for the id, so the id is expected to
            // match at least one procedure.
            var procedureInfo = ManagerProcedureBO.GetByManProcId(manprocId).ManagerProcedure[0];
            var isPhysical = Data.DBCommon.ProcedureForPhysical(procedureInfo.procedure_id);

            return isPhysical
                ? Settings.Instance.AIsUnitThousandPhysical
                : Settings.Instance.AIsUnitThousand;
        }
    }
}
