/*
 * Amounts of a registered demand.
 */
using System.Xml.Serialization;

namespace GARTARO.AutomationEFRSB.Models.MessageData.Demands
{
    public class CreditorsDemandRegistered_Sum
    {
        [XmlElement("MainDebt", IsNullable = true)]
        public decimal? MainDebt { get; set; }

        [XmlElement("FinancialSanctions", IsNullable = true)]
        public decimal? FinancialSanctions { get; set; }

        /// <summary>
        /// Not nullable, so a missing Total reads as 0, while the two parts may be nil.
        /// </summary>
        public decimal Total { get; set; }
    }
}
