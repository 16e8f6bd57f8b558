/*
 * Picks the money unit for report amounts from two global settings: one applies when the caller
 * flags the physical-person case, the other applies otherwise. Both flags are read from
 * OBVEVO.Common.Settings.Instance on every call and nothing is cached, so a change to the settings
 * shows up on the next call.
 */
using System;

namespace App.Reporting.Meetings
{
    internal static class UnitFormatter
    {
        /// <summary>
        /// Returns "тыс. руб." when the chosen setting is on and "руб." when it is off. For
        /// example, isThousand true with AIsUnitThousandPhysical off gives "руб.".
        /// </summary>
        public static string GetUnitLabel(bool isThousand)
        {
            if (isThousand)
            {
                if (OBVEVO.Common.Settings.Instance.AIsUnitThousandPhysical)
                    return "тыс. руб.";
                return "руб.";
            }
            else
            {
                if (OBVEVO.Common.Settings.Instance.AIsUnitThousand)
                    return "тыс. руб.";
                return "руб.";
            }
        }

        public static bool IsThousandUnit(bool isThousand)
        {
            if (isThousand)
            {
                if (OBVEVO.Common.Settings.Instance.AIsUnitThousandPhysical)
                    return true;
                return false;
            }
            else
            {
                if (OBVEVO.Common.Settings.Instance.AIsUnitThousand)
                    return true;
                return false;
            }
        }

        /// <summary>
        /// Works out the physical-person case itself rather than taking it from the caller. It
        /// loads the manager procedure by manProcId, takes procedure_id from its first row and
        /// passes it to DBCommon.ProcedureForPhysical, then makes the same choice as
        /// IsThousandUnit.
        /// </summary>
        public static bool IsThousandUnitForProcedure(Guid manProcId)
        {
            if (OBVEVO.Data.DBCommon.ProcedureForPhysical(OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure[0].procedure_id))
            {
                if (OBVEVO.Common.Settings.Instance.AIsUnitThousandPhysical)
                    return true;
                return false;
            }
            else
            {
                if (OBVEVO.Common.Settings.Instance.AIsUnitThousand)
                    return true;
                return false;
            }
        }
    }
}
