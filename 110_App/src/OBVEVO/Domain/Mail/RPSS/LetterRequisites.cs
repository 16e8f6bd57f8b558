/*
 * Holds a letter's title, send date, RegNumber and request type; SendDate is a plain string, so no
 * date parsing or format check happens here.
 */
using OBVEVO.Domain.PacketRequest;

namespace OBVEVO.Domain.Mail.RPSS
{
    public class LetterRequisites
    {
        public string Title { get; set; }
        public string SendDate { get; set; }
        public string RegNumber { get; set; }
        public RequestTypeEnum RequestType { get; set; }
    }

    
    
}
