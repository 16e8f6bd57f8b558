/*
 * Name parts, read from the LastName, FirstName and MiddleName elements.
 */
using System.Xml.Serialization;

namespace GARTARO.AutomationEFRSB.Models.MessageData.Participants
{
    public class Fio
    {

        public string LastName { get; set; }

        public string FirstName { get; set; }

        public string MiddleName { get; set; }
    }
}
