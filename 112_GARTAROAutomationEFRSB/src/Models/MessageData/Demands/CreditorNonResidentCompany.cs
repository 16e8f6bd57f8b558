/*
 * Chosen for xsi:type "Participants.NonResisentCompany.v1"; it adds no members.
 */
using System.Xml.Serialization;

namespace GARTARO.AutomationEFRSB.Models.MessageData.Demands
{
    [XmlType("Participants.NonResisentCompany.v1")]
    public class CreditorNonResidentCompany: CreditorEfrsb
    {
        
    }
}
