/*
 * Routes a generated form to FileDocumentGenerator2. An empty template location means ШаблонФормы
 * carries base64 content, which is decoded and saved as bytes; otherwise the template location is
 * recorded as the generated document.
 */
using valvinia.mod.welrinix.bind_ama;

namespace Efrsb.Messages
{
    /// <summary>
    /// Генератор документов для модуля РСКС.
    /// </summary>
    public class DocumentGenerator : IDocumentGenerator
    {
        private FileDocumentGenerator2 fileGenerator = new FileDocumentGenerator2();

        public void на_генерацию_документа(valvinia.mod.IПроцедура ИП, string ИФС, string РасположениеШаблона, string ШаблонФормы)
        {
            if (string.IsNullOrEmpty(РасположениеШаблона))//Если передали base64, то сохраним его содержимое
                fileGenerator.SaveDocumentBytes(ИП, ИФС, System.Convert.FromBase64String(ШаблонФормы));
            else
                fileGenerator.учесть_сгенерированный_документ(ИП, ИФС, РасположениеШаблона, false);
        }
    }
}
