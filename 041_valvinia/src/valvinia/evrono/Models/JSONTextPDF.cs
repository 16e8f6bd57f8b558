/*
 * Checksum, long size and a content string, held as public fields.
 */
namespace valvinia.evrono.Models
{
    public class JSONTextPDF
    {
        public string контрольная_сумма_ГОСТ;
        public long размер;
        public string content;
    }
}
