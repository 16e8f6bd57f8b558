/*
 * Package content models whose Cyrillic and mixed property names serialize as they stand.
 * Attachments and the cover letter each carry a size and a контрольная_сумма_ГОСТ string. Sizes
 * are int, so they cannot exceed int.MaxValue.
 */
using System.Collections.Generic;

namespace valvinia.evrono.Models
{
    public class EVRONOPackage
    {
        public string Пояснительное_письмо_pdf { get; set; }
        public string xml_для_albemexа { get; set; }
        public string Пояснительное_письмо { get; set; }
        public string подпись_к_сопроводительной_записке { get; set; }
        public CoverLetterXml coverletter_xml { get; set; }
        public List<AttachmentHash> приложения { get; set; }
    }

    public class CoverLetterXml
    {
        public string text { get; set; }
        public int размер { get; set; }
        public string контрольная_сумма_ГОСТ { get; set; }
    }

    /// <summary>
    /// One attachment: its name, type, size and content as a string, plus a display name and
    /// checksum.
    /// </summary>
    public class AttachmentHash
    {
        public string filename { get; set; }
        public string type { get; set; }
        public int size { get; set; }
        public string content { get; set; }
        public string наименование { get; set; }
        public string контрольная_сумма_ГОСТ { get; set; }
    }

}
