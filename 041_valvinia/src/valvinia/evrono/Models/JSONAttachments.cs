/*
 * Plain data shape for one attachment: file name, type, integer size, content and наименование.
 */
namespace valvinia.evrono.Models
{
    public class JSONAttachments
    {
        public string filename { get; set; }
        public string type { get; set; }
        public int size { get; set; }
        public string content { get; set; }
        public string наименование { get; set; }
    }
}
