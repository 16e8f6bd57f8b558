/*
 * Puts report values into Word field elements as plain text, a picture or a table. A field is
 * either a FieldCode, meaning a complex field spread over several runs, or a SimpleField. For
 * complex fields the code expects a fixed layout of runs around the code run. It removes the runs
 * that are not needed, so only the value is left in the document. Text values may be split by the
 * parser helper into new paragraphs or styled runs, which TryReplaceElem puts in place of the old
 * element. Errors during replacement are logged and returned as false.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using OBVEVO.Reports.CS.ReportLib;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Wordprocessing;
using log4net;
using DocumParser = Docum.Controllers.DocumentParamController;

namespace Docum.Extensions
{

    public static class OpenXmlElementExtension
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(Docum.Controllers.DocumentHelper));

        /// <summary>
        /// Puts newElem where oldElem was and reports success. A null newElem returns false and
        /// leaves oldElem untouched, and any exception is logged and also gives false.
        /// </summary>
        public static bool TryReplaceElem(this OpenXmlElement oldElem, OpenXmlElement newElem)
        {
            try
            {

                if (newElem == null)
                    return false;

                // The new element is inserted before oldElem is removed, because oldElem is the
                // anchor that marks the position.
                oldElem.InsertAfterSelf(newElem);

                oldElem.Remove();

                return true;
            }
            catch (Exception ex)
            {
                log.Error("Произошла ошибка при замене параметра в документе", ex);
                return false;
            }
        }



        /// <summary>
        /// Заменить элемент набором элементов
        /// </summary>
        /// <param name="oldElem">элемент, в котором заменяется параметр на экземпляр</param>
        /// <param name="elements">элементы, на которые замена произойдет</param>
        public static bool TryReplaceElem(this OpenXmlElement oldElem, IEnumerable<OpenXmlElement> elements)
        {
            try
            {
                // An empty sequence returns false and leaves oldElem in place, so the caller can
                // fall back to another way of filling the field.
                if (elements.Any())
                {
                    var lastElement = oldElem;
                    // Each element goes after the one inserted before it, which keeps the given
                    // order: for A, B, C the siblings become oldElem, A, B, C and then oldElem is
                    // dropped.
                    foreach (var elem in elements)
                    {
                        lastElement.InsertAfterSelf(elem);
                        lastElement = elem;
                    }

                    oldElem.Remove();
                    return true;
                }
                return false;
            }
            catch (Exception ex)
            {
                log.Error("Произошла ошибка при замене параметра в документе", ex);
                return false;
            }
        }

        public static void FillValueInElement(this OpenXmlElement field, string replacementText)
        {
            if (field == null)
                return;
            Text textPR = null;
            // The run holding the FieldCode must sit after the begin run and before the separator
            // run, which is followed by the placeholder run and the end run. All of them except
            // the placeholder are removed, so its text becomes ordinary text.
            if (field is FieldCode)
            {
                var run = field.Parent as Run;
                var startRun = run.PreviousSibling<Run>();
                var sepRun = run.NextSibling<Run>();
                var placeholderRun = sepRun.NextSibling<Run>();
                var endRun = placeholderRun.NextSibling<Run>();
                run.Remove();
                startRun.Remove();
                sepRun.Remove();
                endRun.Remove();
                textPR = placeholderRun.GetFirstChild<Text>();
            }
            else if (field is SimpleField)
            {
                // For a simple field the SimpleField wrapper stays, and only the first Text of its
                // first run is overwritten.
                var run = field.GetFirstChild<Run>();
                textPR = run.GetFirstChild<Text>();

            }
            // If no Text element was found, the document is left unchanged.
            if (textPR != null)
            {

                if (!DocumParser.SimpleText(replacementText))
                {
                    // For text with line transfers the whole paragraph that holds the field is
                    // replaced. If the parser returns no elements, control falls through to the
                    // bold check and then to the plain assignment.
                    if (DocumParser.TextWithTransfer(replacementText))
                    {
                        var paragraph = ((textPR.Parent as Run).Parent as Paragraph);
                        var newTextElems = DocumParser.GetTextElements(replacementText, paragraph);
                        if (paragraph.TryReplaceElem(newTextElems))
                            return;
                    }
                    if (DocumParser.TextWithBold(replacementText))
                    {

                        // Bold text replaces only the run that holds the placeholder, so the rest
                        // of the paragraph is kept.
                        var run = textPR.Parent as Run;
                        var newTextElems = DocumParser.CreateNewTextElementsWithCheckStyle(replacementText, run);

                        if (run.TryReplaceElem(newTextElems))
                            return;
                    }
                }

                // This is the fallback for plain text and for any case whose replacement did not
                // take place.
                textPR.Text = replacementText;
            }
        }

        public static void FillValueInElement(this OpenXmlElement field, WordprocessingDocument doc, Bitmap bitmapValue)
        {
            if (field == null)
                return;
            OpenXmlElement fieldPPR = null;            
            // For a complex field the run holding the code is kept as the container for the
            // drawing. The run before it and the three runs after it are removed.
            if (field is FieldCode)
            {
                fieldPPR = field.Parent as Run;
                var beginRun = (fieldPPR as Run).PreviousSibling<Run>();
                var endRun = (fieldPPR as Run).NextSibling<Run>();
                var startRun = endRun.NextSibling<Run>();
                var codeRun = startRun.NextSibling<Run>();
                beginRun.Remove();
                endRun.Remove();
                startRun.Remove();
                codeRun.Remove();
            }
            else if (field is SimpleField)
            {
                // For a simple field the paragraph is the container, and the SimpleField itself is
                // swapped for a new run that wraps the drawing.
                fieldPPR = field.Parent as Paragraph;
            }
            if (fieldPPR != null)
            {
                // The bitmap bytes go into a new image part declared as PNG in the main document
                // part.
                Byte[] bitmapArray = (byte[])new ImageConverter().ConvertTo(bitmapValue, typeof(Byte[]));
                var docxStream = new MemoryStream(bitmapArray);
                var imagePart = doc.MainDocumentPart.AddImagePart(ImagePartType.Png);
                imagePart.FeedData(docxStream);
                // The relationship id returned by GetIdOfPart links the drawing to the image part.
                // The page width is handed to the parser so it can size the picture.
                var drawing = DocumParser.CreateNewPictureElement(bitmapValue, doc.MainDocumentPart.GetIdOfPart(imagePart), DocumParser.GetPageWidth(doc));
                if (field is FieldCode) fieldPPR.ReplaceChild(drawing, field);
                else fieldPPR.ReplaceChild(new Run(drawing), field);
            }
        }

        public static void FillValueInElement(this OpenXmlElement field, WordprocessingDocument doc, DataTable dataTable)
        {
            if (field == null)
                return;
            Paragraph fieldPPR = null;
            if (field is FieldCode)
            {
                // No field runs are removed here, because the whole paragraph holding the field is
                // replaced below.
                fieldPPR = (field.Parent as Run).Parent as Paragraph;
            }
            else if (field is SimpleField)
            {
                fieldPPR = field.Parent as Paragraph;
            }
            if (fieldPPR != null)
            {
                var newTable = DocumParser.CreateNewTableElement(dataTable, DocumParser.GetPageWidth(doc));
                // A table cannot sit inside a paragraph, so the whole paragraph holding the field
                // is replaced in whatever element holds it: the body, a header, a footer or a
                // table cell. A table cell must still end with a paragraph.
                var parent = fieldPPR.Parent;
                parent.ReplaceChild(newTable, fieldPPR);
                if (parent is TableCell && newTable.NextSibling() == null) parent.AppendChild(new Paragraph());
            }
        }

    }
}
