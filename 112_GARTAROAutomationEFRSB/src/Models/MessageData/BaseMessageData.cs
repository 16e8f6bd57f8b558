/*
 * Fields shared by the MessageData XML roots, mapped to elements of the same names. MessageGUID is
 * nullable; PublishDate is required.
 */
using System;
using System.Xml.Serialization;


namespace GARTARO.AutomationEFRSB.Models.MessageData
{
    public class BaseMessageData
    {
        public string Id { get; set; }

        public int? Number { get; set; }

        public string CaseNumber { get; set; }

        public DateTime PublishDate { get; set; }

        public string BankruptId { get; set; }

        public Guid? MessageGUID { get; set; }   
    }
}
