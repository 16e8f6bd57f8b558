/*
 * Builds a 400×400 PNG preview of an EVRONO container XML. It reads the first отправитель,
 * получатель and должник elements found anywhere in the document, turns each into a label, and
 * draws the labels word by word under a logo and a title. Bad arguments and a missing file throw
 * before the try block. Any later failure makes the method return null instead of an image.
 */
using log4net;
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Xml;

namespace valvinia.evrono.Classes
{
    public static class Preview
    {
        static ILog _log = LogManager.GetLogger(typeof(Classes.Preview));

        /// <summary>
        /// Генерирует превью EVRONO контейнера в формате PNG-изображения
        /// </summary>
        /// <param name="fullFilePath">Полный путь к файлу EVRONO контейнера</param>
        /// <returns>Вектор данных PNG-файла</returns>
        public static byte[] XMLDataImage(string fullFilePath)
        {
            if (string.IsNullOrWhiteSpace(fullFilePath))
                throw new ArgumentException("Путь к файлу не может быть пустым");

            fullFilePath = Utils.NormalizePath(fullFilePath);

            if (!File.Exists(fullFilePath))
                throw new FileNotFoundException("Файл не найден: " + fullFilePath);

            _log.Debug("GetPreview");

            try
            {
                string sender = "";
                string receiver = "";
                string debtor = "";

                var xml = new XmlDocument();
                // A null XmlResolver stops the loader from fetching external DTDs or entities. The
                // file is opened read-only and shared for reading.
                xml.XmlResolver = null;
                using (var fileStream = new FileStream(fullFilePath,
                                  FileMode.Open,
                                  FileAccess.Read,
                                  FileShare.Read))
                {
                    xml.Load(fileStream);
                }

                var senderNode = xml.SelectSingleNode("//отправитель");
                var receiverNode = xml.SelectSingleNode("//получатель");
                var debtorNode = xml.SelectSingleNode("//должник");

                // An element with наименование gives "<наименование> ИНН:<ИНН>"; otherwise
                // фамилия, имя and отчество are joined with spaces. A missing attribute adds an
                // empty string, so an absent ИНН still leaves "ИНН:" at the end, and a missing
                // element leaves the label empty.
                if (senderNode != null)
                {
                    if (senderNode.Attributes?["наименование"] != null)
                    {
                        sender = senderNode.Attributes["наименование"]?.Value + " ИНН:" + senderNode.Attributes["ИНН"]?.Value;
                    }
                    else
                    {
                        sender = senderNode.Attributes?["фамилия"]?.Value + " " + senderNode.Attributes?["имя"]?.Value + " " + senderNode.Attributes?["отчество"]?.Value + " ИНН:" + senderNode.Attributes?["ИНН"]?.Value;
                    }
                }

                if (receiverNode != null)
                {
                    if (receiverNode.Attributes?["наименование"] != null)
                    {
                        receiver = receiverNode.Attributes["наименование"]?.Value + " ИНН:" + receiverNode.Attributes["ИНН"]?.Value;
                    }
                    else
                    {
                        receiver = receiverNode.Attributes?["фамилия"]?.Value + " " + receiverNode.Attributes?["имя"]?.Value + " " + receiverNode.Attributes?["отчество"]?.Value + " ИНН:" + receiverNode.Attributes?["ИНН"]?.Value;
                    }
                }

                if (debtorNode != null)
                {
                    if (debtorNode.Attributes?["наименование"] != null)
                    {
                        debtor = debtorNode.Attributes["наименование"]?.Value + " ИНН:" + debtorNode.Attributes["ИНН"]?.Value;
                    }
                    else
                    {
                        debtor = debtorNode.Attributes?["фамилия"]?.Value + " " + debtorNode.Attributes?["имя"]?.Value + " " + debtorNode.Attributes?["отчество"]?.Value + " ИНН:" + debtorNode.Attributes?["ИНН"]?.Value;
                    }
                }

                // 3.  Рисуем «почтовый конверт»
                int width = 400, height = 400;
                // The PNG is saved after the Graphics using block ends, so all drawing is finished
                // before encoding.
                Bitmap bmp = new Bitmap(width, height);

                using (Graphics g = Graphics.FromImage(bmp))
                {
                    g.Clear(Color.White);
                    // Вставляем логотип
                    g.DrawImage(Properties.Resource1.evrono_logo, 15, 15, 80, 80);

                    string title = "АБЭДО файл";
                    using var fontBigBold = new Font("Arial", 16, FontStyle.Bold);
                    using var fontSmall = new Font("Arial", 8, FontStyle.Regular);
                    using var fontSmallBold = new Font("Arial", 8, FontStyle.Bold);
                    using var brushRed = new SolidBrush(Color.DarkRed);
                    using var brushBlack = new SolidBrush(Color.Black);

                    // Текст справа от логотипа
                    g.DrawString(title, fontBigBold, brushRed, 160, 40);

                    // Layout starts at y 100: each heading and each word takes 15 px, with 10 px
                    // between blocks. A label "A B ИНН:1" splits into three lines, so its block
                    // uses 15 + 3*15 = 60 px; an empty label still draws one empty line.
                    int y = 100;
                    g.DrawString("Отправитель", fontSmallBold, brushBlack, 30, y); y += 15;
                    {
                        string[] lines = sender.Split(' ');
                        for (var i = 0; i < lines.Length; i++)
                        {
                            g.DrawString(lines[i], fontSmall, brushBlack, 30, y); y += 15;
                        }
                    }

                    y += 10;
                    g.DrawString("Получатель", fontSmallBold, brushBlack, 30, y); y += 15;
                    {
                        string[] lines = receiver.Split(' ');
                        for (var i = 0; i < lines.Length; i++)
                        {
                            g.DrawString(lines[i], fontSmall, brushBlack, 30, y); y += 15;
                        }
                    }


                    y += 10;
                    g.DrawString("Должник", fontSmallBold, brushBlack, 30, y); y += 15;
                    {
                        string[] lines = debtor.Split(' ');
                        for (var i = 0; i < lines.Length; i++)
                        {
                            g.DrawString(lines[i], fontSmall, brushBlack, 30, y); y += 15;
                        }
                    }

                }

                using var ms = new MemoryStream();
                bmp.Save(ms, ImageFormat.Png);
                return ms.ToArray();
            }
            catch
            {
                // Any exception, from XML parsing to drawing, reaches the caller only as a null
                // result.
                return null;
            }
        }
    }
}
