/*
 * Builds the HTML table for the property appraisal decision document: a header row, one numbered
 * row per item and a closing total row. Each item row holds the item's report text followed by its
 * photos, which are read from the item's storage folder, scaled down to fit 500×500 and embedded
 * inline as base64. Prices are optionally shown in thousands. For the accounts group, the row adds
 * a currency note, and the total counts only rouble accounts. Failures inside a single photo, row
 * or total are logged and skipped, so one bad item does not stop the document.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Data.BO;
using OBVEVO.Domain.PersonalProperty;

namespace GARTARO.PersonalProperty.Core.PersonalPropertyDocTables
{
    public class AppraisalDecisionTableGeneration
    {
        private static readonly ILog _log = LogManager.GetLogger(typeof(AppraisalDecisionTableGeneration));

        /// <summary>
        /// Shown under the price of every accounts-group row, after any currency suffix, to mark
        /// that the amount is a nominal-value assessment.
        /// </summary>
        private const string CASH_REPORT_TEXT = "(оценка проведена по номинальной стоимости)";
        /// <summary>
        /// Photos taller or wider than these bounds are scaled down proportionally. Smaller ones
        /// are embedded unchanged.
        /// </summary>
        private const int MAX_IMAGE_HEIGHT_DOC = 500;
        private const int MAX_IMAGE_WIDTH_DOC = 500;

        /// <summary>
        /// Key in an item's ItemInfo JSON that holds the currency name. Both the item rows and the
        /// total row read it.
        /// </summary>
        private const string CURRENCY_JSON_FIELD = "valuta";

        /// <summary>
        /// The items sequence is enumerated twice, once for the rows and once inside
        /// CreateTotalTableRow, so it must yield the same items both times. Row and total builders
        /// catch their own errors, so the outer catch mostly sees failures from enumerating items,
        /// which are logged and rethrown wrapped.
        /// </summary>
        internal static string GenerateTable(IEnumerable<PersonalPropertyItem> items, bool useThousands)
        {
            StringBuilder result = new StringBuilder();

            // Создание таблицы
            result.Append("<table border=\"1\" width=\"100 %\" cellpadding=\"3\" cellspacing=\"0\">");

            // Создание строки с заголовками столбцов
            result.Append("<tr>");
            result.Append("<td width=\"5%\" align=\"center\">").Append("№ п/п").Append("</td>");
            result.Append("<td width=\"60%\" align=\"center\">").Append("Наименование, характеристика объекта").Append("</td>");
            result.Append("<td width=\"35%\" align=\"center\">").Append("Рыночная стоимость,")
                .Append(useThousands ? "тыс.руб" : "руб.")
                .Append("</td>");
            result.Append("</tr>");

            // Divides every price shown, including the total. With useThousands, the header unit
            // becomes thousands of roubles.
            int division = useThousands ? 1000 : 1;

            try
            {
                // Numbering starts at 1 because it is incremented before the first row is built.
                int itemNum = 0;

                // Создание ячеек, содержащих информацию
                // о конкретном объекте имущества гражданина
                foreach (var item in items)
                {
                    itemNum++;
                    result.Append(CreateTableRow(item, itemNum, division));
                }

                // Создание строки с общей суммой
                result.Append(CreateTotalTableRow(items, division));
            }
            catch (Exception exception)
            {
                _log.ErrorFormat("Ошибка при формировании таблицы для документа \"Решение об оценке имущества\": {0}", exception);
                throw new Exception("Ошибка при формировании таблицы для документа \"Решение об оценке имущества\"", exception);
            }

            result.Append("</table>");

            return result.ToString();
        }

        /// <summary>
        /// Produces three cells: the sequence number, the description with photos, and the
        /// right-aligned price. If an exception occurs, it is logged and the partly built string is
        /// returned as it stands.
        /// </summary>
        private static string CreateTableRow(PersonalPropertyItem item, int itemNum, int division = 1)
        {
            StringBuilder result = new StringBuilder();

            try
            {
                result.Append("<tr>");
                result.Append("<td align=\"center\">").Append(itemNum.ToString()).Append("</td>");

                StringBuilder reportString = new StringBuilder(item.ReportString);
                // Photos for an item are looked up in a subfolder named after ItemId, inside the
                // folder returned for the item's ManProcId. A missing subfolder yields no photos.
                string itemFolder = FileStorageBO.GetPersonalPropertyFolderPath(item.ManProcId).ToString();
                int photoNum = 0;
                foreach (var i in GetFiles(Path.Combine(itemFolder, item.ItemId.ToString())))
                {
                    // Each photo has its own try, so an unreadable or undecodable image is logged
                    // and the loop goes on with the next file.
                    try
                    {
                        // Получим массив байтов
                        // изображения объекта
                        byte[] imageBytes = File.ReadAllBytes(i);
                        ImageFormat imageFormat = GetImageFormat(i);

                        // Files with an unrecognised extension are skipped before photoNum is
                        // incremented, so the photo captions stay consecutive.
                        if (imageFormat == null)
                            continue;

                        // Изменим размер
                        // изображения
                        var readySrc = Convert.ToBase64String(ResizeImage(imageBytes, MAX_IMAGE_WIDTH_DOC, MAX_IMAGE_HEIGHT_DOC, imageFormat));

                        // The prefix increment makes the first embedded photo "Фото объекта 1".
                        reportString.AppendLine(string.Format("<div>Фото объекта {0}</div>", ++photoNum));
                        reportString.AppendLine("<img src=\"data:image/png;base64," + readySrc + "\" />");
                    }
                    catch (Exception ex)
                    {
                        _log.Warn(string.Format("Ошибка при добавлении фотографии объекта по пути '{0}' в \"Решение об оценке имущества\": {1}", i, 0), ex);
                    }
                }


                result.Append("<td>").Append(reportString.ToString()).Append("</td>");

                // The division is applied before any currency text is appended, so a
                // foreign-currency amount is also shown in thousands when division is 1000.
                var price = FormatPrice(item.PriceByManager / division);
                if (item.GroupId == PersonalPropertyGroupsHelper.ACCOUNTS_GROUP)
                {
                    var jsonObj = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);

                    object currency;
                    string toAppend = string.Empty;

                    // If the currency key is missing or its value is empty, no suffix is added,
                    // but the nominal-value note is still appended below.
                    if (jsonObj.ContainsKey(CURRENCY_JSON_FIELD) && jsonObj.TryGetValue(CURRENCY_JSON_FIELD, out currency) &&
                        !string.IsNullOrEmpty(currency.ToString()))
                    {
                        toAppend = currency.ToString().ToLower();
                        // Roubles get no suffix because the column header already names the unit.
                        // Any other currency is lowercased and encoded, e.g. "Доллар США" with
                        // division 1000 becomes " (валюта: тыс. доллар сша)".
                        if (toAppend == "рубль") toAppend = string.Empty;
                        else
                        {
                            toAppend = WebUtility.HtmlEncode(toAppend);
                            if (division == 1000) toAppend = $"тыс. {toAppend}";
                            toAppend = $" (валюта: {toAppend})";
                        }
                    }

                    price = price + toAppend;
                    price = $"{price}<br/>{CASH_REPORT_TEXT}";
                }
                result.Append("<td align=\"right\">").Append(price).Append("</td>");


                result.Append("</tr>");
            }
            catch (Exception exception)
            {
                _log.ErrorFormat(
                    "Ошибка при добавлении записи о объекте имущества гражданина в документ 'Решение об оценке...', \r\n" +
                    "Объект: {0}, \r\nОшибка: {1}",
                    item, exception);
            }

            return result.ToString();
        }

        /// <summary>
        /// The extension is matched case-insensitively, so "PHOTO.JPG" maps to Jpeg. Any other
        /// extension returns null, which the caller treats as "skip this file".
        /// </summary>
        private static ImageFormat GetImageFormat(string filePath)
        {
            var extension = Path.GetExtension(filePath).ToLower();
            var extensionWithoutDot = extension.TrimStart('.');

            if (extensionWithoutDot == "jpg" || extensionWithoutDot == "jpeg")
            {
                return ImageFormat.Jpeg;
            }
            else if (extensionWithoutDot == "png")
            {
                return ImageFormat.Png;
            }
            else if (extensionWithoutDot == "tif" || extensionWithoutDot == "tiff")
            {
                return ImageFormat.Tiff;
            }

            return null;
        }

        /// <summary>
        /// A missing folder gives an empty array, so the caller's loop runs zero times. Only files
        /// directly in the folder are listed, not subfolders.
        /// </summary>
        private static string[] GetFiles(string folder)
        {
            if (!Directory.Exists(folder))
                return new string[] { };

            return Directory.GetFiles(folder);
        }

        /// <summary>
        /// Example: a 2000×1000 image with limits 500×500 gives ratio min(0.25, 0.5) = 0.25, so it
        /// becomes 500×250. The result is encoded in the format passed in, falling back to Jpeg
        /// when none is given.
        /// </summary>
        private static byte[] ResizeImage(byte[] imageBytes, int maxWidth, int maxHeight, ImageFormat format = null, long quality = 80L)
        {
            if (format == null) format = ImageFormat.Jpeg;

            using (var ms = new MemoryStream(imageBytes))
            {
                using (var originalImage = Image.FromStream(ms))
                {
                    // An image already within both limits is returned as the original bytes,
                    // without decoding to a new bitmap or re-encoding.
                    if (originalImage.Width <= maxWidth && originalImage.Height <= maxHeight) return imageBytes;

                    // Taking the smaller of the two ratios keeps the aspect ratio and guarantees
                    // both sides fit. The int casts truncate, so sides can come out one pixel
                    // under the exact product.
                    double ratio = Math.Min((double)maxWidth / originalImage.Width, (double)maxHeight / originalImage.Height);
                    int newWidth = (int)(originalImage.Width * ratio);
                    int newHeight = (int)(originalImage.Height * ratio);

                    using (var newImage = new Bitmap(newWidth, newHeight))
                    {
                        using (var graphics = Graphics.FromImage(newImage))
                        {
                            graphics.CompositingQuality = CompositingQuality.HighQuality;
                            graphics.InterpolationMode = InterpolationMode.HighQualityBicubic;
                            graphics.SmoothingMode = SmoothingMode.HighQuality;
                            graphics.PixelOffsetMode = PixelOffsetMode.HighQuality;

                            graphics.DrawImage(originalImage, 0, 0, newWidth, newHeight);
                        }

                        using (MemoryStream mstream = new MemoryStream())
                        {
                            // Save the resized image to a memory stream with the same format as the original image
                            newImage.Save(mstream, format);
                            return mstream.ToArray();
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Linear search over the installed GDI+ encoders for an exact MIME type match, such as
        /// "image/jpeg". It returns null when none matches.
        /// </summary>
        private static ImageCodecInfo GetEncoderInfo(string mimeType)
        {
            ImageCodecInfo[] encoders = ImageCodecInfo.GetImageEncoders();
            foreach (ImageCodecInfo encoder in encoders)
            {
                if (encoder.MimeType == mimeType) return encoder;
            }
            return null;
        }

        /// <summary>
        /// Sums PriceByManager over all items, but an accounts-group item counts only when its
        /// currency is "рубль" (case-insensitive). Items in other currencies or with no currency
        /// are left out, so the total stays in roubles. On an error, the exception is logged and
        /// the sum reached so far is printed.
        /// </summary>
        private static string CreateTotalTableRow(IEnumerable<PersonalPropertyItem> items, int division = 1)
        {
            double totalSum = 0;

            try
            {
                foreach (var item in items)
                {
                    // Для объектов группы "Денежные средства на расчётных счетах"
                    // попробуем получить информацию о валюте
                    if (item.GroupId == PersonalPropertyGroupsHelper.ACCOUNTS_GROUP)
                    {
                        var jsonObj = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);

                        object currency;

                        if (jsonObj.ContainsKey(CURRENCY_JSON_FIELD) && jsonObj.TryGetValue(CURRENCY_JSON_FIELD, out currency) &&
                            !string.IsNullOrEmpty(currency.ToString()) && currency.ToString().ToLower() == "рубль")
                        {
                            totalSum += item.PriceByManager;
                        }
                    }
                    else
                    {
                        totalSum += item.PriceByManager;
                    }
                }
            }
            catch (Exception exception)
            {
                _log.ErrorFormat("Ошибка при подсчете суммы объектов имущества гражданина: {0}", exception);
            }

            StringBuilder result = new StringBuilder();
            result.Append("<tr>");
            result.Append("<td colspan=\"2\">").Append("<b>Итого:</b>").Append("</td>");
            // Example: a total of 2,500,000 with division 1000 is printed in bold as 2500.00 with
            // group separators.
            result.Append("<td align=\"right\">").Append("<b>").Append(FormatPrice(totalSum / division)).Append("</b>").Append("</td>");
            result.Append("</tr>");

            return result.ToString();
        }

        /// <summary>
        /// The pattern inserts group separators every three digits and always shows two decimals,
        /// so zero prints as "0.00". The separator characters come from the current culture.
        /// </summary>
        private static string FormatPrice(double price)
        {
            return string.Format("{0:#,###,###,###,##0.00}", price);
        }
    }
}
