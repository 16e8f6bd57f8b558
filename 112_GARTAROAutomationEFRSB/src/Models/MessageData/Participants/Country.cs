/*
 * Code and Name children of a participant's Country element.
 */
using System.Xml.Serialization;

namespace GARTARO.AutomationEFRSB.Models.MessageData.Participants
{
    public class Country
    {
        public string Code { get; set; }

        public string Name { get; set; }
    }
}
