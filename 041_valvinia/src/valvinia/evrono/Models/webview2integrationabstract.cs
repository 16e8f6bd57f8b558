/*
 * Two internal data shapes: OutMail describes one sent letter by GUID, number, document name and
 * date; PostMessage pairs a name with data of any type.
 */
namespace valvinia.evrono.Models
{
    //Корреспонденция, отправление письма
    class OutMail
    {
        public System.Guid mail_id { get; set; }
        public string mail_number { get; set; }
        public string document_name { get; set; }
        public System.DateTime date { get; set; }
    }

    class PostMessage
    {
        public string name { get; set; }
        public object data { get; set; }
    }
}
