/*
 * Records a generated document for a procedure through ProcedureStorageWriter, always filed under
 * PublisherFolderName. Binary bodies arrive as base64 and are decoded first.
 */
using valvinia.mod.bind_ama;
using valvinia.mod.soldebex.bind_gartaro;
using System.IO;

namespace valvinia.mod.soldebex.binded
{
    public class DocumentGenerator : IDocumentGenerator
    {
        private const string PublisherFolderName = "Ъ_публикатор";
        public void сохранение_документа_в_фх(
            IПроцедура процедура,
            string filename,
            string file_body_html,
            string file_body)
        {
            // GetFileName drops any directory, so "x/y/act.pdf" becomes PublisherFolderName joined
            // with "act.pdf".
            var процедура_имеет_публикатор = Path.Combine(PublisherFolderName, Path.GetFileName(filename));
            // An empty or null HTML body means file_body holds base64 binary; malformed base64
            // makes FromBase64String throw FormatException.
            if (string.IsNullOrEmpty(file_body_html))
            {
                m_генератор_документов.учесть_бинарный_сгенерированный_документ(процедура, процедура_имеет_публикатор, System.Convert.FromBase64String(file_body));
                return;
            }
            m_генератор_документов.учесть_сгенерированный_документ(процедура, процедура_имеет_публикатор, file_body_html, false);
        }

        ProcedureStorageWriter m_генератор_документов = new ProcedureStorageWriter();
    }
}
