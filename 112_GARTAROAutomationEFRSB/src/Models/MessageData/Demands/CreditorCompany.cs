/*
 * Chosen when a creditor's xsi:type is "Participants.Company.v1"; it adds no members.
 */
using System.Xml.Serialization;

namespace GARTARO.AutomationEFRSB.Models.MessageData.Demands
{
    [XmlType("Participants.Company.v1")]
    public class CreditorCompany: CreditorEfrsb
    {
        
    }
}
