/*
 * Records a generated document for a procedure with Генератор_документов, keeping filename exactly
 * as given.
 */
using valvinia.mod.welrinix.bind_gartaro;
using valvinia.mod.bind_ama;

namespace valvinia.mod.welrinix.binded
{
    public class DocumentGenerator : IDocumentGenerator
    {
        public void на_генерацию_документа(
            IПроцедура процедура,
            string filename,
            string file_body_html,
            string file_body)
        {
            // With no HTML body, file_body is treated as base64 and decoded to bytes; invalid
            // base64 throws FormatException.
            if (string.IsNullOrEmpty(file_body_html))
            {
                m_генератор_документов.учесть_бинарный_сгенерированный_документ(процедура, filename, System.Convert.FromBase64String(file_body));
                return;
            }
            m_генератор_документов.учесть_сгенерированный_документ(процедура, filename, file_body_html, false);
        }

        Генератор_документов m_генератор_документов = new Генератор_документов();
    }
}
