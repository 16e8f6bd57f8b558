using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using GARTARO.Data.CS.Documents.HtmlToDocument;
using GARTARO.Data.CS.Documents.HtmlToDocument.Base;
using Xunit;

/// <summary>
/// A document for Word with a signature image: the image tag becomes a Word shape and the text
/// after it on the same line stays.
/// </summary>
public class PrintHtmlDocumentTests
{
    [Fact]
    public void Text_after_an_image_on_the_same_line_is_kept()
    {
        var folder = Path.Combine(Path.GetTempPath(), "print_html_" + Guid.NewGuid().ToString("N"));
        try
        {
            var images = new Dictionary<string, ImageWithSizeInfo>
            {
                { "sign.png", new ImageWithSizeInfo { Image = new Bitmap(4, 4), ProportionalSize = new Size(40, 20) } }
            };
            var path = new PrintHtmlDocument().WriteDocument(
                "<html><body><p><img data-src='sign.png' src=''/> Арбитражный управляющий<br/>Иванов И.И.</p></body></html>",
                folder, "letter.html", images);

            var html = File.ReadAllText(path);
            Assert.Contains("<v:image", html);
            Assert.Contains("Арбитражный управляющий<br/>Иванов И.И.", html);
        }
        finally
        {
            if (Directory.Exists(folder)) Directory.Delete(folder, true);
        }
    }
}
