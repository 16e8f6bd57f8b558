/*
 * Document payload passed to IМетоды.на_генерацию_документа; its INN, OGRN and SNILS fields match
 * the lookup parameters of GetManagerInfo and GetProcedureInfo.
 */
using System;

namespace torlavan.models.documents
{
    [Serializable]
    public class DocumentInfo
    {
        public string filename { get; set; }
        public string file_body_html { get; set; }
        public string file_body { get; set; }
        public string manager_inn { get; set; }
        public string debtor_inn { get; set; }
        public string debtor_ogrn { get; set; }
        public string debtor_snils { get; set; }
    }
}
