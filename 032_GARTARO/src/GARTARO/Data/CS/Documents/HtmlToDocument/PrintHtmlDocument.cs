/*
 * Rewrites HTML so that Word can display embedded images, then hands it to the base writer. Office
 * and VML namespaces are added to the html tag, and links to a file list are added before the
 * style tag, unless these are already present. Each image is saved as a PNG into the images folder
 * and listed in filelist.xml. Every img tag carrying a matching data-src is replaced by a VML
 * image element that points at the saved file.
 */
using GARTARO.Data.CS.Documents.HtmlToDocument.Base;
using System;
using System.Collections.Generic;
using System.Drawing.Imaging;
using System.IO;
using System.Text.RegularExpressions;

namespace GARTARO.Data.CS.Documents.HtmlToDocument
{
    public class PrintHtmlDocument : BaseHtmlToDocumentWritter
    {
        protected override void PrepareImages(ref string content, IDictionary<string, ImageWithSizeInfo> images, string imagesDirectory, string fileName)
        {
            Directory.CreateDirectory(imagesDirectory);

            if (!content.Contains("<html xmlns:v=\"urn:schemas-microsoft-com:vml\" xmlns:o=\"urn:schemas-microsoft-com:office:office\""))
            {
                // Regex.Replace changes every "<html" occurrence in the content, not only the
                // first.
                content = Regex.Replace(content, "<html", "<html xmlns:v=\"urn:schemas-microsoft-com:vml\" xmlns:o=\"urn:schemas-microsoft-com:office:office\"");
            }

            // The links are added only when a plain "<style>" tag exists, and they are inserted
            // before each such tag.
            if (!content.Contains("filelist.xml") && content.Contains("<style>"))
            {
                var addedContentStyles = $"<link rel=\"File-List\" href=\"{imagesDirectory}\\filelist.xml\">" +
                    $"<link rel=\"Edit-Time-Data\" href=\"{imagesDirectory}\\editdata.mso\">" +
                    $"<!--[if !mso]><style>v\\:* {{behavior:url(#default#VML);}}</style><![endif]-->";
                content = Regex.Replace(content, "<style>", $"{addedContentStyles}<style>");
            }

            //Добавление изображений
            using (var fileListFile = File.CreateText(Path.Combine(imagesDirectory, "filelist.xml")))
            {
                fileListFile.WriteLine("<xml xmlns:o=\"urn:schemas-microsoft-com:office:office\">");
                // The list sits inside the "_files" folder, so the main file is referenced one
                // level up.
                fileListFile.WriteLine("<o:MainFile HRef=\"../" + Path.GetFileName(fileName) + "\"/>");

                int imageIndex = 0;
                foreach (var item in images)
                {
                    var imageName = item.Key;

                    var imagePath = Path.Combine(imagesDirectory, imageName);
                    // Saved as PNG whatever extension the key carries; the key is used as the file
                    // name unchanged.
                    item.Value.Image.Save(imagePath, ImageFormat.Png);

                    // The index is passed and then increased, so the first image gets id 0.
                    ReplaceImgTag(imageName, imagePath, ref content, item.Value.ProportionalSize, imageIndex++);

                    fileListFile.WriteLine($"<o:File HRef=\"{imageName}\"/>");
                }

                fileListFile.WriteLine("<o:File HRef=\"filelist.xml\"/>");
                fileListFile.WriteLine("</xml>");
            }
        }

        /// <summary>
        /// Замена тэга img на что-то понятное word-у
        /// </summary>
        protected virtual void ReplaceImgTag(string imageName, string imagePath, ref string content, System.Drawing.Size propSize, int id)
        {
            // Matches from the img tag with this data-src up to the first /> that follows it.
            var imgInsertMatchPattern = new Regex($"(?=<img data-src='{imageName}').*?(?<=/>)");
            // When no tag matches, the image is still saved and listed, but nothing in the content
            // refers to it.
            if (imgInsertMatchPattern.IsMatch(content))
            {
                // Every matching tag is replaced with a line break plus the same VML element, so
                // repeated tags share one id.
                var imgTagReplace = $"<br/>{InsertImage(imagePath, propSize.Width, propSize.Height, id.ToString())}";
                content = imgInsertMatchPattern.Replace(content, imgTagReplace);
            }
        }

        private string InsertImage(string path, int width, int height, string id)
        {
            // Pads the id to four digits, for example 7 becomes "0007", giving "_x0000_i0007".
            id = string.Format("{0:0000}", id);
            // Integer division, so a height of 121 gives a top of -60; the value is written
            // without a unit.
            int marginTop = -(height / 2);

            return "<v:image id=\"_x0000_i" + id + "\" type=\"#_x0000_t75\" o:title=\"img" + id + "\" src=\"" + path + "\" "
                + $"style=\"width:{width}px; "
                + $"height:{height}px; "
                + "position: absolute; "
                + $"top:{marginTop}; "
                + "mso-position-vertical-relative:line; mso-position-horizontal:center; mso-position-horizontal-relative:char;\"/>";
        }
    }
}
