/*
 * Chosen for xsi:type "Participants.Person.v1"; it adds no members.
 */
using System.Xml.Serialization;

namespace GARTARO.AutomationEFRSB.Models.MessageData.Demands
{
    [XmlType("Participants.Person.v1")]
    public class CreditorPerson: CreditorEfrsb
    {
        
    }
}
