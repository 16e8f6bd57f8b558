/*
 * One received demand: the date received (may be nil), the creditor chosen by xsi:type, the
 * reason, and a non-nullable Sum that reads as 0 when absent.
 */
using System;
using System.Xml.Serialization;

namespace GARTARO.AutomationEFRSB.Models.MessageData.Demands
{
    public class ReceivingCreditorDemand2_Demand
    {
        [XmlElement("DateReceived", IsNullable = true)]
        public DateTime? DateReceived { get; set; }

        [XmlElement("Creditor", typeof(CreditorEfrsb))]
        public CreditorEfrsb Creditor { get; set; }

        public decimal Sum { get; set; }

        public string OccurenceReason { get; set; }
    }
}
