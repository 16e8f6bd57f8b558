/*
 * Picks one of two reason families by procedure type. The first four types use the KP enum, form
 * and creator, and Recorded and Updated use the RI ones. Both entry points branch on the same
 * grouping, and any other type throws. Text generation goes to a fresh creator on each call, while
 * the dialog entry point returns the closed form so the caller can read its selection.
 */
using GARTARO.Data.CS.ProcedureContinueReason.Formulation;
using System;
using System.Windows.Forms;
using GARTARO.Data.CS.ProcedureContinueReason.Internal;
using GARTARO.Data.CS.ProcedureContinueReason.Interface;

namespace GARTARO.Data.CS.ProcedureContinueReason
{
    public static class ProcedureContinueReasonHelper
    {
        public static string GetTextByContinueReason(Common.ManagerProcedureType procedureType, Enum reason, string customFormulation = null, string separator = ", ")
        {
            var creator = GetCreatorByProcType(procedureType);
            // A new creator is built on every call, so nothing is cached between calls.
            return creator.GetTextByContinueReason(reason, customFormulation, separator);
        }

        public static IContinueReasonFormInfo ShowProcedureContinueForm(Common.ManagerProcedureType procedureType, Enum reason = null,
            string customReason = "", IWin32Window owner = null)
        {
            switch (procedureType)
            {
                case Common.ManagerProcedureType.Keyed:
                case Common.ManagerProcedureType.Ordered:
                case Common.ManagerProcedureType.KeyedPlain:
                case Common.ManagerProcedureType.OrderedPlain:
                    // A null reason becomes None, so the form opens with nothing checked. A reason
                    // from the other family's enum fails the unboxing cast with
                    // InvalidCastException.
                    reason = reason ?? ContinueReasonKP.None;
                    var formKp = new ContinueReasonKpForm((ContinueReasonKP) reason, customReason);
                   
                    // ShowDialog blocks until the form closes and does not dispose it, so the
                    // returned form can still report its selection, text and DialogResult.
                    formKp.ShowDialog(owner);
                    return formKp;
                case Common.ManagerProcedureType.Recorded:
                case Common.ManagerProcedureType.Updated:
                    reason = reason ?? ContinueReasonRI.None;
                    var formRi = new ContinueReasonRIForm((ContinueReasonRI) reason, customReason);
                    formRi.ShowDialog(owner);
                    return formRi;
                default:
                    throw new Exception("Процедура не поддерживается");
            }
        }


        /// <summary>
        /// Возвращает формирователь формулировки основания продления для типа процедуры
        /// </summary>
        public static IContinueReasonCreator GetCreatorByProcType(Common.ManagerProcedureType procedureType)
        {
            // This grouping must match the one in ShowProcedureContinueForm, so that each
            // procedure type gets the same family for both its form and its text.
            switch (procedureType)
            {
                case Common.ManagerProcedureType.Keyed:
                case Common.ManagerProcedureType.Ordered:
                case Common.ManagerProcedureType.KeyedPlain:
                case Common.ManagerProcedureType.OrderedPlain:
                    return new KPContinueReasonCreator();
                case Common.ManagerProcedureType.Recorded:
                case Common.ManagerProcedureType.Updated:
                    return new RIContinueReasonCreator();
                default:
                    throw new Exception("Процедура не поддерживается");
            }
        }
    }
}
