/*
 * Pairs a ФинанализРД object with a ПланРеструктуризации object. The property named Финанализ
 * returns the ФинанализРД field, not a Финанализ as in ПроцедураН.
 */
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    public class ПроцедураРД
    {
        private ФинанализРД financialAnalysis;
        private ПланРеструктуризации restructuringPlan;
        public ФинанализРД Финанализ
        {
        get => financialAnalysis;
        set => financialAnalysis = value;
    }
        public ПланРеструктуризации План_реструктуризации
        {
        get => restructuringPlan;
        set => restructuringPlan = value;
    }
}
}
