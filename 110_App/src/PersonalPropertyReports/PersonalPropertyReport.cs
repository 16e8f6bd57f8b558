/*
 * Builds the main personal property table. It writes a header row whose last caption depends on
 * inThousands, then one numbered row per item, then a total row. Each item row holds the item's
 * ReportString followed by every recognised image file in the item's document subfolder. Those
 * images are downscaled to fit 500×500 and embedded as Base64. Prices are divided by 1 or by 1000.
 * Items in the account group get a currency suffix from ItemInfo, and they count toward the total
 * only when that currency equals CachedString993. All other items always count. BuildReport
 * rethrows failures wrapped in a new Exception, while the row helpers log errors and return
 * partial markup.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.Drawing;
using System.Drawing.Imaging;
using System.Linq;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty;
using App.Resources;
using DataAccess;
using Dialogs2;


namespace PersonalPropertyReports
{
    public class PersonalPropertyReport
    {
        #region static members
        /// <summary>
        /// Объявление логгера
        /// </summary>
        static readonly ILog log = LogManager.GetLogger(typeof(PersonalPropertyReport)); 
        
        private const string NO_INFORMATION = "(оценка проведена по номинальной стоимости)";

        /// <summary>
        /// MAX_WIDTH and MAX_HEIGHT form the bounding box that embedded images are scaled down to
        /// fit.
        /// </summary>
        private const int MAX_WIDTH = 500;

        private const int MAX_HEIGHT = 500;
        #endregion

        private const string VALUTA = "valuta";
        /// <summary>
        /// The items are enumerated twice: once for the item rows and once more inside
        /// BuildTotalRow.
        /// </summary>
        internal static string BuildReport(IEnumerable<PersonalPropertyItem> items, bool inThousands)
        {
            StringBuilder html = new StringBuilder();
            html.Append(StringTable.Bot());
            html.Append(StringTable.BoU());
            html.Append(StringTable.Bou()).Append(StringTable.Bcm()).Append(StringTable.BoV());
            html.Append(StringTable.Bov()).Append(StringTable.BoW()).Append(StringTable.BoV());
            html.Append(StringTable.Bow()).Append(StringTable.BoX()).Append(inThousands ? StringTable.Box() : StringTable.nH()).Append(StringTable.BoV());
            html.Append(StringTable.BoY());
            // The same divisor is applied to every item price and to the total, so the whole table
            // uses one unit.
            int divisor = inThousands ? 1000 : 1;
            try
            {
                int number = 0;
                foreach (PersonalPropertyItem PersonalPropertyItem in items)
                {
                    // Numbering starts at 1 and advances for every item, even if that item's row
                    // came back partial after a logged error.
                    number++;
                    html.Append(BuildItemRow(PersonalPropertyItem, number, divisor));
                }
                html.Append(BuildTotalRow(items, divisor));
            }
            catch (Exception ex)
            {
                log.ErrorFormat(StringTable.Boj(), ex);
                // BuildItemRow and BuildTotalRow catch their own exceptions, so this catch sees
                // failures outside them, such as those raised while enumerating items. The error
                // is logged and then rethrown wrapped with the Boy message.
                throw new Exception(StringTable.Boy(), ex);
            }
            html.Append(StringTable.BoZ());
            return html.ToString();
        }

        private static string BuildItemRow(PersonalPropertyItem item, int number, int divisor = 1)
        {
            // Используем StringBuilder для сборки строки
            StringBuilder row = new StringBuilder();

            try
            {
                // Добавляем открывающий тег строки таблицы
                row.Append(StringTable.BoU());

                // Добавляем порядковый номер объекта
                row.Append(StringTable.Boz()).Append(number.ToString()).Append(StringTable.BoV());

                // Создаем строку для имени объекта и добавляем изображения
                StringBuilder nameBuilder = new StringBuilder(item.ReportString);
                // Photos are looked for in a subfolder named after ItemId, inside the document
                // folder for the item's ManProcId.
                string folderPath = DocumentPaths.GetDocumentFolderObject(item.ManProcId, null).ToString();
                Guid itemId = item.ItemId;
                // When the folder does not exist, an empty array comes back and the item simply
                // has no photos.
                string[] filePaths = GetFilePaths(Path.Combine(folderPath, itemId.ToString()));

                int photoNumber = 0;
                foreach (string filePath in filePaths)
                {
                    try
                    {
                        // Читаем исходное изображение по пути filePath
                        byte[] imageBytes = File.ReadAllBytes(filePath);
                        // Files whose extension GetImageFormat does not recognise are skipped
                        // before resizing. They do not use up a photo number.
                        var format = GetImageFormat(filePath);
                        if(format == null)
                        {
                            continue;
                        }
                        // Пережимаем изображение
                        string base64 = Convert.ToBase64String(ResizeImage(imageBytes, MAX_WIDTH, MAX_HEIGHT, format));

                        // Добавляем подпись к изображению
                        nameBuilder.AppendLine(String.Format(StringTable.BPA(), ++photoNumber));
                        // Добавляем само изображение
                        nameBuilder.AppendLine(StringTable.BPa() + base64 + StringTable.BPB());
                    }
                    catch (Exception ex)
                    {
                        // A failure on one file is logged as a warning, and the loop moves on to
                        // the remaining files.
                        log.Warn(String.Format(StringTable.BPb(), filePath, 0), ex);
                    }
                }

                // Добавляем имя объекта (с фотографиями) в строку таблицы
                row.Append(StringTable.BPC()).Append(nameBuilder.ToString()).Append(StringTable.BoV());

                // Получаем цену и добавляем в строку таблицы
                string price = FormatPrice(item.PriceByManager / divisor);

                // Проверяем, относится ли объект к группе счетов
                if (item.GroupId == GroupIds.AccountGroupId)
                {
                    Dictionary<string, object> info = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);

                    // Проверяем значение ключа валюты
                    string currency = string.Empty;
                    object value;
                    // A currency is taken only when the aky key is present and its value is
                    // non-null and non-empty. Otherwise price gets no suffix.
                    if (info.ContainsKey(StringTable.aky()) && info.TryGetValue(StringTable.aky(), out value) && value != null && !string.IsNullOrEmpty(value.ToString()))
                    {
                        // The comparison is made on the lower-cased value. A match with
                        // CachedString993 means no suffix, and these are the same account items
                        // that BuildTotalRow counts.
                        currency = value.ToString().ToLower();
                        if (currency == StringTable.CachedString993())
                        {
                            currency = string.Empty;
                        }
                        else
                        {
                            // In thousands mode BPc is placed in front of the code. For example,
                            // "usd" with divisor 1000 becomes BPD + BPc + "usd" + aB.
                            if (divisor == 1000)
                            {
                                currency = StringTable.BPc() + currency;
                            }
                            currency = StringTable.BPD() + currency + StringTable.aB();
                        }
                    }

                    price += currency;
                    // The price with its suffix becomes the first argument of the BPd template,
                    // and BPE is the second argument.
                    price = string.Format(StringTable.BPd(), price, StringTable.BPE());
                }

                // Добавляем цену в строку таблицы
                row.Append(StringTable.BPe()).Append(price).Append(StringTable.BoV());
                row.Append(StringTable.BoY());
            }
            catch (Exception ex)
            {
                // The item is logged with the error, and whatever part of the row was built is
                // returned.
                log.ErrorFormat(StringTable.BPF(), item, ex);
            }

            // Возвращаем итоговую строку
            return row.ToString();
        }




        /// <summary>
        /// Lower-cases the extension and strips the leading dot. Two StringTable values map to
        /// Jpeg, one maps to Png and two map to Tiff. Any other extension, including none, gives
        /// null.
        /// </summary>
        private static ImageFormat GetImageFormat(string path)
        {
            var extension = Path.GetExtension(path).ToLower().TrimStart('.');
            if (extension == StringTable.aaL() || extension == StringTable.BPf()) return ImageFormat.Jpeg;
            if (extension == StringTable.BPG()) return ImageFormat.Png;
            if (extension == StringTable.BPg() || extension == StringTable.BPH()) return ImageFormat.Tiff;
            return null;
        }

        /// <summary>
        /// Lists the files directly inside path, not in its subfolders. A missing directory gives
        /// an empty array instead of an exception.
        /// </summary>
        private static string[] GetFilePaths(string path)
        {
            // Проверка существования директории
            if (!Directory.Exists(path))
            {
                // Возвращение пустого массива, если директория не найдена
                return Array.Empty<string>();
            }

            // Получение всех файлов из указанной директории
            return Directory.GetFiles(path);
        }

        /// <summary>
        /// A null format falls back to Jpeg.
        /// </summary>
        private static byte[] ResizeImage(byte[] imageBytes, int maxWidth, int maxHeight, ImageFormat format = null, long quality = 80L)
        {
            format = format == null ? ImageFormat.Jpeg : format;
            // Создаем поток из байтов
            using (MemoryStream input = new MemoryStream(imageBytes))
            using (System.Drawing.Image image = System.Drawing.Image.FromStream(input))
            {
                // Проверяем, нужно ли изменять размер изображения
                if (image.Width <= maxWidth && image.Height <= maxHeight)
                    return imageBytes; // Возвращаем исходные байты, если изменение не требуется

                // Рассчитываем коэффициент масштабирования
                double scale = Math.Min((double)maxWidth / image.Width, (double)maxHeight / image.Height);
                int width = (int)(image.Width * scale);
                int height = (int)(image.Height * scale);

                // Создаем новое изображение с новыми размерами
                using (System.Drawing.Bitmap bitmap = new System.Drawing.Bitmap(width, height))
                {
                    using (Graphics graphics = Graphics.FromImage(bitmap))
                    {
                        // Настройка качества рисования
                        graphics.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality;
                        graphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic;
                        graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality;
                        graphics.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.HighQuality;

                        // Рисуем изменённое изображение
                        graphics.DrawImage(image, 0, 0, width, height);
                    }

                    // Сохраняем изменённое изображение в поток
                    using (MemoryStream output = new MemoryStream())
                    {
                        // The bitmap is encoded in the requested format using the default encoder
                        // settings.
                        bitmap.Save(output, format);

                        // Возвращаем байты уменьшенного изображения
                        return output.ToArray();
                    }
                }
            }
        }

        /// <summary>
        /// Returns the first installed image encoder whose MimeType matches exactly, or null if
        /// none does.
        /// </summary>
        private static ImageCodecInfo GetEncoder(string mimeType)
        {
            ImageCodecInfo[] encoders = ImageCodecInfo.GetImageEncoders();
            foreach (var encoder in encoders)
            {
                if (encoder.MimeType == mimeType)
                {
                    return encoder;
                }
            }
            return null;
        }

        /// <summary>
        /// Генерация строки для итоговой суммы.
        /// </summary>
        /// <param name="personalPropertyItems">Элементы личного имущества.</param>
        /// <param name="divisor">Делитель суммы (опционально).</param>
        /// <returns>HTML-строка с итоговой суммой.</returns>
        private static string BuildTotalRow(IEnumerable<PersonalPropertyItem> personalPropertyItems, int divisor = 1)
        {
            double total = 0;
            try
            {
                // Вычисляем общую сумму
                foreach (PersonalPropertyItem item in personalPropertyItems)
                {
                    // Проверяем, относится ли объект к группе счетов
                    if (item.GroupId == GroupIds.AccountGroupId)
                    {
                        Dictionary<string, object> info = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);

                        // Проверяем значение ключа валюты
                        object value;
                        // An account item counts only when its currency equals CachedString993. An
                        // account item with a missing or empty currency adds nothing, even though
                        // its row still shows a price.
                        if (info.ContainsKey(StringTable.aky()) && info.TryGetValue(StringTable.aky(), out value) && value != null && !string.IsNullOrEmpty(value.ToString()) && value.ToString().ToLower() == StringTable.CachedString993())
                        {
                            total += item.PriceByManager; // Суммируем значение PriceByManager
                        }
                    }
                    else
                    {
                        total += item.PriceByManager; // Суммируем значение PriceByManager для всех остальных случаев
                    }
                }
            }
            catch (Exception ex)
            {
                // On failure the sum keeps the amounts added so far, and the total row is still
                // built from it.
                log.ErrorFormat(StringTable.BPh(), ex);
            }

            // Формируем HTML-строку с итоговой суммой
            StringBuilder html = new StringBuilder();
            html.Append(StringTable.BoU()); // Открывающий тег строки таблицы
            html.Append(StringTable.BPI()).Append(StringTable.BPi()).Append(StringTable.BoV()); // Добавляем ячейку с подписью и закрывающий тег ячейки
            // The total cell opens with BPe like the item price cells, and its formatted value is
            // wrapped in aCO/aCo.
            html.Append(StringTable.BPe()).Append(StringTable.aCO()).Append(FormatPrice(total / divisor)).Append(StringTable.aCo()).Append(StringTable.BoV());
            html.Append(StringTable.BoY());
            return html.ToString();
        }

        /// <summary>
        /// Both item prices and the total go through this one template, so they are formatted the
        /// same way.
        /// </summary>
        private static string FormatPrice(double value)
        {
            // Форматируем число
            return string.Format(StringTable.CachedString949(), value);
        }
    }
}
