/*
 * Pairs an image with the size used when placing it.
 */
using System.Drawing;

namespace GARTARO.Data.CS.Documents.HtmlToDocument.Base
{
    public sealed class ImageWithSizeInfo
    {
        public Image Image { get; set; }
        public Size ProportionalSize { get; set; }
    }
}
