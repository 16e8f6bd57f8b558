using System.IO;
using iTextSharp.text;
using iTextSharp.text.pdf;

namespace GARTARO.PacketRequest.Core
{
    /// <summary>
    /// Обработка PDF-файлов
    /// </summary>
    public static class PDFUtils
    {
        /// <summary>
        /// Масштабирует страницы в 4 раза, 4 таких страницы зместит на 1.
        /// </summary>
        /// <param name="sourcePdfPath">Исходный путь файла</param>
        /// <param name="outputPdfPath">Путь к новому файлу</param>
        public static void ScaleDown4XPages(string sourcePdfPath, string outputPdfPath)
        {
            // Tiles pages in reading order: source page p lands on sheet (p-1)/4 + 1 at slot
            // (p-1)%4. A 10-page source gives 3 A4 sheets, the last holding pages 9 and 10 in its
            // top half and an empty bottom half.
            using (var fs = new FileStream(sourcePdfPath, FileMode.Open))
            using (var newOutput = new FileStream(outputPdfPath, FileMode.Create))
            {   
                PdfReader reader = new PdfReader(fs);
                int n = reader.NumberOfPages;
                Document document = new Document(PageSize.A4);
                PdfWriter writer = PdfWriter.GetInstance(document, newOutput);
                document.Open();
                PdfContentByte cb = writer.DirectContent;
                Rectangle pageSize = document.PageSize;
                // Добавляем по 4 страницы в 1 и не больше, если нет то лишние будут все равно в конце
                int pageCounter = 0;
                for (int page = 1; page <= n; page++)
                {
                    // A new sheet starts at pages 1, 5, 9 and so on. The first sheet comes from
                    // document.Open, so NewPage is skipped for it; calling it anyway would not add
                    // a blank page because the first page is still empty.
                    if ((page - 1) % 4 == 0)
                    {
                        if (pageCounter > 0)
                        {
                            document.NewPage();
                        }

                        pageCounter++;
                    }

                    PdfImportedPage importedPage = writer.GetImportedPage(reader, page);
                    int pagePosition = (page - 1) % 4;
                    float x = 0;
                    float y = 0;
                    // Half scale on both axes makes each page a quarter of the area. This assumes
                    // A4-sized sources: a larger page spills past its quadrant and a smaller one
                    // leaves a gap, since offsets come from the target size.
                    float scale = 0.5f;

                    switch (pagePosition)
                    {
                        // Верхний левый
                        case 0:
                            x = 0;
                            // Offsets are the lower-left corner of the quadrant in PDF
                            // coordinates, where y grows upward. Half the height puts slots 0 and
                            // 1 in the top row.
                            y = pageSize.Height / 2;
                            break;
                        // Верхний правый
                        case 1:
                            x = pageSize.Width / 2;
                            y = pageSize.Height / 2;
                            break;
                        // Нижний левый
                        case 2:
                            x = 0;
                            y = 0;
                            break;
                        // Нижний правый 
                        case 3:
                            x = pageSize.Width / 2;
                            y = 0;
                            break;
                    }

                    // The matrix (scale, 0, 0, scale, x, y) scales and then translates with no
                    // rotation, so rotated source pages are placed as stored, not as displayed.
                    cb.AddTemplate(importedPage, scale, 0, 0, scale, x, y);
                }

                // The document must close before the reader, because the imported pages are
                // written out of the reader when the document closes.
                document.Close();
                reader.Close();
                writer.Close();
            }
        }

        /// <summary>
        /// Объединяет по очереди в один файл переданные пути к pdf-файамен.
        /// </summary>
        /// <param name="sourcePathArray">Массив путей к pdf файлам</param>
        /// <param name="outputPdfPath">Путь к файлу-результату</param>
        public static void MergeFromPDFToPDF(string[] sourcePathArray, string outputPdfPath)
        {
            using (var newOutput = new FileStream(outputPdfPath, FileMode.Create))
            {
                Document sourceDocument = new Document(PageSize.A4);
                // PdfCopy keeps each source page's own size and content, so the A4 size given here
                // does not resize copied pages.
                PdfCopy pdfCopyProvider = new PdfCopy(sourceDocument, newOutput);
                {
                    sourceDocument.Open();
                    foreach (string sourcePath in sourcePathArray)
                    {
                        // Sources are read by path one at a time, and each reader closes before
                        // the next file opens. Pages come out in array order, then page order
                        // within each file.
                        PdfReader pdfReader = new PdfReader(sourcePath);
                        // Добавляем все страниицы документа к тому, что уже есть в resultPDF
                        for (int i = 1; i <= pdfReader.NumberOfPages; i++)
                        {
                            PdfImportedPage page = pdfCopyProvider.GetImportedPage(pdfReader, i);
                            pdfCopyProvider.AddPage(page);
                        }

                        pdfReader.Close();
                    }
                    // This writes the result file. If the array is empty there are no pages, and
                    // closing a document with no pages fails in iTextSharp.
                    sourceDocument.Close();
                }
            }
        }

        /// <summary>
        /// Объединяет по очереди в один файл переданные пути к картинкам.
        /// Размещает на отдельных страницах.
        /// </summary>
        /// <param name="sourcePathArray">Массив путей к pdf файлам</param>
        /// <param name="outputPdfPath">Путь к файлу-результату</param>
        public static void CreatePdfFromImages(string[] sourcePathArray, string outputPdfPath)
        {
            using (FileStream outputStream = new FileStream(outputPdfPath, FileMode.Create))
            {
                Document document = new Document(PageSize.A4);
                PdfWriter writer = PdfWriter.GetInstance(document, outputStream);
                document.Open();
                foreach (string imgFileName in sourcePathArray)
                {
                    // Картинку в объект класса Image в iTextSharp
                    Image image = Image.GetInstance(imgFileName);
                    // Контроль размеров картинки, чтобы установилась определённой ширины
                    image.ScaleToFit(document.PageSize.Width - document.LeftMargin - document.RightMargin,
                        document.PageSize.Height - document.TopMargin - document.BottomMargin);
                    // Настраиваем позиционирование по центру
                    image.Alignment = Image.ALIGN_CENTER;
                    // Добавляем новую страницу перед добавлением текста
                    document.NewPage();
                    // Пишем в документ
                    document.Add(image);
                }

                // An empty array leaves a document with no pages, so Close fails just as in the
                // merge method.
                document.Close();
            }
        }
    }
}
