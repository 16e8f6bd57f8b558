/*
 * Collects the fields of a Word document from the main body, every header part and every footer
 * part, and wraps each one in a DocumentParam.
 */
using OBVEVO.Reports.CS.ReportLib.Model;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Wordprocessing;
using System.Collections.Generic;
using System.Linq;

namespace Docum.Extensions
{

    public static class WordprocessingDocumentExtension
    {

        public static IEnumerable<DocumentParam> GetDocumentParam(this WordprocessingDocument doc)
        {
            // A null document gives null, not an empty list.
            if (doc == null)
                return null;

            var res = new List<DocumentParam>();
            var docFieldCodeElems = doc.MainDocumentPart.RootElement.Descendants<FieldCode>().ToList();
            var docSimpleFieldElems = doc.MainDocumentPart.RootElement.Descendants<SimpleField>().ToList();
            foreach (var part in doc.MainDocumentPart.HeaderParts)
            {
                docFieldCodeElems.AddRange(part.RootElement.Descendants<FieldCode>());
                docSimpleFieldElems.AddRange(part.RootElement.Descendants<SimpleField>());
            }
            foreach (var part in doc.MainDocumentPart.FooterParts)
            {
                docFieldCodeElems.AddRange(part.RootElement.Descendants<FieldCode>());
                docSimpleFieldElems.AddRange(part.RootElement.Descendants<SimpleField>());
            }
            // All FieldCode params come first, in the order body, headers, footers, and then all
            // SimpleField params. Equal fields found in several parts are kept as separate
            // entries.
            res.AddRange(docFieldCodeElems.ConvertAll(item => new DocumentParam(item)));
            res.AddRange(docSimpleFieldElems.ConvertAll(item => new DocumentParam(item)));
            return res;
        }

    }
}
