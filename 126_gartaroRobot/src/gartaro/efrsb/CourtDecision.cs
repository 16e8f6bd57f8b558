using System.Xml.Serialization;

namespace gartaro.efrsb
{
    //<!--Тип решения суда-->
    public class CourtDecision
    {
        // Объект типа Тип решения суда
        public DecisionType DecisionType;
    }
}
