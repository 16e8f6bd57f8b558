/*
 * Serializable input to Сохранить_документы_в_ФХ, pairing a filename with HTML and plain bodies
 * plus string identifiers for the manager and debtor.
 */
using System;

namespace valvinia.mod.soldebex.models.documents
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
