/*
 * Stores a generated document in the generated-documents folder. It either saves the decoded
 * base64 form bytes, when no template location is given, or records the template location through
 * DocumentGenerator2.
 */
using System;
using System.Windows.Forms;
using valvinia.mod;
using valvinia.mod.soldebex.bind_ama;
using App.Resources;

namespace Efrsb.Messages
{
    /// <summary>
    /// Генератор документов для модуля РСКС на стороне АМА.
    /// </summary>
    public class FileDocumentGenerator : IDocumentGenerator
    {
        private DocumentGenerator2 documentGenerator = new DocumentGenerator2();

        public void сохранение_документа_в_фх(IПроцедура ИП, string ИФС, string РасположениеШаблона, string ШаблонФормы)
        {
            // Path.GetFileName drops any directory part of ИФС, so "sub\b.docx" lands as b.docx in
            // that folder.
            var path = System.IO.Path.Combine(StringTable.GeneratedDocumentsFolder(), System.IO.Path.GetFileName(ИФС));
            if (string.IsNullOrEmpty(РасположениеШаблона))//Если передали base64, то сохраним его содержимое
                documentGenerator.SaveDocumentBytes(ИП, path, Convert.FromBase64String(ШаблонФормы));
            else
                documentGenerator.учесть_сгенерированный_документ(ИП, path, РасположениеШаблона, false);
        }

    }
}
