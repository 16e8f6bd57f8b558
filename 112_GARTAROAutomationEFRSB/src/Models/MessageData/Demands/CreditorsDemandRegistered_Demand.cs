/*
 * One Demand entry in a registered-demands message: the registration date, creditor, sums, reason,
 * queue and pledge codes.
 */
using GARTARO.AutomationEFRSB.Models.MessageData.CodeDescriptions;
using System;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace GARTARO.AutomationEFRSB.Models.MessageData.Demands
{
    public class CreditorsDemandRegistered_Demand
    {
        /// <summary>
        /// IsNullable lets an element marked xsi:nil read as null rather than fail to parse.
        /// </summary>
        [XmlElement("DateRegistered", IsNullable = true)]
        public DateTime? DateRegistered { get; set; }

        /// <summary>
        /// The subclass is chosen by the Creditor element's xsi:type.
        /// </summary>
        [XmlElement("Creditor", typeof(CreditorEfrsb))]
        public CreditorEfrsb Creditor { get; set; }

        public CreditorsDemandRegistered_Sum Sum { get; set; }

        [XmlElement("SumDeclared", IsNullable = true)]
        public decimal? SumDeclared { get; set; }

        public string OccurenceReason { get; set; }

        /// <summary>
        /// Not nullable, so a missing element reads as false.
        /// </summary>
        public bool IsDebtSalaryOrSeverance { get; set; }

        [XmlElement("Queue", IsNullable = true)]
        public CreditorsDemandRegistered_Queue Queue { get; set; }

        /// <summary>
        /// Code and description pair; CodeValue turns it into an enum.
        /// </summary>
        public CreditorsDemandRegistered_PledgeSecurity PledgeSecurity { get; set; }

        [XmlElement("PledgeSecuritySum", IsNullable = true)]
        public decimal? PledgeSecuritySum { get; set; }
    }
}
