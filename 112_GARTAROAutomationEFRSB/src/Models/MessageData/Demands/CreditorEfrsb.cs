/*
 * Base creditor type. The XmlInclude list registers the five subclasses, so XmlSerializer can pick
 * one from an element's xsi:type. All data fields come from Participant.
 */
using GARTARO.AutomationEFRSB.Models.MessageData.Participants;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace GARTARO.AutomationEFRSB.Models.MessageData.Demands
{    
    [XmlInclude(typeof(CreditorCompany))]
    [XmlInclude(typeof(CreditorPerson))]
    [XmlInclude(typeof(CreditorIndividualEntrepreneur))]
    [XmlInclude(typeof(CreditorNonResidentPerson))]
    [XmlInclude(typeof(CreditorNonResidentCompany))]
    public class CreditorEfrsb: Participant
    {
    }
}
