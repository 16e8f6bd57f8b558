/*
 * Describes one outgoing mail item for a ManProcId. It holds the send and response-waiting dates,
 * the mail number, the recipient's name, INN and address, and the request type. It also holds the
 * report flag, the report text with its document name and measure report type, the packet-request
 * persons, the RPSS id, status and creation date, and the attached file names.
 */
using OBVEVO.Domain.PacketRequest;
using System;

namespace OBVEVO.Domain.Mails
{
    public class MailOutInfo
    {
        public Guid ManProcId { get; set; }
        public DateTime SendDate { get; set; }
        public DateTime ResponseWaitingDate { get; set; }
        public string MailNumber { get; set; }
        public string RecipientName { get; set; }
        public string RecipientINN { get; set; }
        public string RecipientAddress { get; set; }
        /// <summary>
        /// Тип запроса.
        /// РПСС
        /// АРС
        /// ФНС
        /// 
        /// </summary>
        public RequestTypeEnum RequestType { get; set; }
        public bool IncludeReport { get; set; }
        public string ReportString { get; set; }
        public string DocumentName { get; set; }
        public MeasureReportType MeasureReportType { get; set; }
        public PersonInfo[] PacketRequestPersons { get; set; }
        public string RpssId { get; set; }
        public RpssMailStatus RpssStatus { get; set; }
        public DateTime RpssCreateDate { get; set; }
        /// <summary>
        /// The class initialises none of its arrays, so PacketRequestPersons and AttachedFiles stay
        /// null until they are set.
        /// </summary>
        public string[] AttachedFiles { get; set; }
    }
}
