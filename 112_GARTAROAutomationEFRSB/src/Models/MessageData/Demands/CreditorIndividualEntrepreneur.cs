/*
 * Chosen for xsi:type "Participants.IndividualEntrepreneur.v1"; it adds no members.
 */
using System.Xml.Serialization;

namespace GARTARO.AutomationEFRSB.Models.MessageData.Demands
{
    [XmlType("Participants.IndividualEntrepreneur.v1")]
    public class CreditorIndividualEntrepreneur: CreditorEfrsb
    {
        
    }
}
