/*
 * Chosen for xsi:type "Participants.NonResidentPerson.v1"; it adds no members.
 */
using System.Xml.Serialization;

namespace GARTARO.AutomationEFRSB.Models.MessageData.Demands
{
    [XmlType("Participants.NonResidentPerson.v1")]
    public class CreditorNonResidentPerson: CreditorEfrsb
    {
        
    }
}
