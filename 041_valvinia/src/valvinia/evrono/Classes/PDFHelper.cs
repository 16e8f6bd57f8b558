/*
 * Renders plain text as an A4 PDF, one paragraph per line, in a font loaded from a TrueType file.
 * It returns the bytes or writes them to a file, and CreatePdfFromString is the file wrapper that
 * PDF.TextPDF calls.
 */
using System;
using System.IO;
using System.Text.RegularExpressions;
using iTextSharp.text;
using iTextSharp.text.pdf;

namespace valvinia.evrono.Classes
{
    class PDFHelper
    {
        /// <summary>
        /// There are 72 points and 25.4 mm per inch, so 30 mm gives 30*72/25.4 ≈ 85.04 pt and 10 mm
        /// ≈ 28.35 pt.
        /// </summary>
        public static float mmTOpt(float mm)
        {
            return (mm * 72) / 25.4f;
        }
        public static byte[] CreatePdfFromTextToBytes(string text, string fontPath = "C:\\Windows\\Fonts\\cour.ttf", float fontSize = 10)
        {
            if (string.IsNullOrEmpty(text))
                throw new ArgumentException("Пустой текст нельзя преобразовать в PDF.");

            using (var ms = new MemoryStream())
            {
                var document = new Document(PageSize.A4, mmTOpt(30), mmTOpt(10), mmTOpt(10), mmTOpt(10)); // поля: слева 30 мм (для переплёта), остальные 10 мм - для печати А4

                try
                {
                    PdfWriter.GetInstance(document, ms);
                    document.Open();

                    // IDENTITY_H with EMBEDDED lets Unicode text such as Cyrillic render and puts
                    // the font data into the PDF. A missing font file throws here, and the finally
                    // block still closes the document.
                    BaseFont baseFont = BaseFont.CreateFont(fontPath, BaseFont.IDENTITY_H, BaseFont.EMBEDDED);
                    var font = new iTextSharp.text.Font(baseFont, fontSize);

                    // Заменяем табуляции на пробелы
                    text = text.Replace("\t", "    ");

                    // Заменяем <br />, <br> и т.п. на \n (переводы строк)
                    text = Regex.Replace(text, @"<br\s*/?>", "\n", RegexOptions.IgnoreCase);

                    // Разделение текста на строки
                    var lines = text.Replace("\r\n", "\n").Split('\n');

                    // Lines come from text whose tabs were turned into four spaces and whose <br>
                    // variants became line breaks, with \r\n folded to \n. At the default size 10
                    // each paragraph gets a 12 pt leading.
                    foreach (var line in lines)
                    {
                        // Если строка пустая — добавляем неразрывный пробел, чтобы создать строку
                        var paragraph = new Paragraph(string.IsNullOrEmpty(line) ? "\u00A0" : line, font);
                        paragraph.Alignment = Element.ALIGN_LEFT; // выравнивание по левому краю
                        paragraph.Leading = fontSize * 1.2f;     // межстрочный интервал
                        paragraph.SpacingBefore = 0f;              // отступ до
                        paragraph.SpacingAfter = 0f;               // отступ после
                        document.Add(paragraph);
                    }
                }
                finally
                {
                    if (document.IsOpen())
                        document.Close();
                }

                // Closing the document is what finishes the PDF in ms, and MemoryStream.ToArray
                // still returns the data after the stream is closed.
                return ms.ToArray();
            }
        }

        public static void CreatePdfFromString(string text, string outputPath, string fontPath = "C:\\Windows\\Fonts\\cour.ttf", float fontSize = 10)
        {
            var bytesPDF = CreatePdfFromTextToBytes(text, fontPath, fontSize);
            File.WriteAllBytes(outputPath, bytesPDF);
        }


    }
}
