/*
 * Pairs a Финанализ object with a СведенияОСубсидиарке object. Both properties pass straight
 * through to their fields and start null.
 */
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    public class ПроцедураН
    {
        private Финанализ financialAnalysis;
        private СведенияОСубсидиарке subsidiaryLiability;
        public Финанализ Финанализ
        {
        get => financialAnalysis;
        set => financialAnalysis = value;
    }
        public СведенияОСубсидиарке Сведения_о_субсидиарке
    {
        get => subsidiaryLiability;
        set => subsidiaryLiability = value;
    }
}
}
